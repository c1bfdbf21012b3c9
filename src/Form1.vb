' Runs the background monitor's form: the first tick of Timer1 starts the blocking polling loop in
' Startup. Waking the device or pressing Button2 triggers Restart, which shuts the monitor down
' and starts \windows\Tpwr.exe before exiting. Button1 shuts down the same way but starts nothing.
Imports System.Threading
Imports Microsoft.Win32

Public Class Form1
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        NoTaskbarName()
        ' Every resume from sleep goes through Restart, so after a wake the monitor runs as a new
        ' process.
        AddHandler OpenNETCF.WindowsCE.DeviceManagement.DeviceWake, AddressOf DeviceManagement_DeviceWake
        Label1.Text = "started"
        Label1.Refresh()
    End Sub

    Private Sub DeviceManagement_DeviceWake()
        Restart()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabled before calling Startup, which blocks until LoopFlag clears, so the loop is
        ' entered only once.
        Timer1.Enabled = False
        Startup()
    End Sub
 
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Application.DoEvents()
        TimersOff()
        LoopFlag = False
        Me.Close()
        Application.Exit()
        End
    End Sub
  
    Sub Restart()
        Application.DoEvents()
        TimersOff()
        ' Clearing LoopFlag lets the While loop in Startup end.
        LoopFlag = False
        Label1.Text = "RESTART"
        Label1.Refresh()
        Thread.Sleep(1000)
        System.Diagnostics.Process.Start("\windows\Tpwr.exe", "")
        Me.Close()
        Application.Exit()
        End
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Restart()
    End Sub
End Class
