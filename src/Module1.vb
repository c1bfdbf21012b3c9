' Manages the backlight, battery suspend and wireless power on a Windows CE device by watching
' screen taps and Wi-Fi traffic. Main reads settings from the registry, finds the Wi-Fi interface,
' and creates five threading timers that start disarmed and are armed once the settings are known.
' It then runs Form1, whose timer enters Startup, a loop on the UI thread that polls the left
' button and F12. A tap restores the backlight and re-arms the dim, suspend and idle countdowns.
' Timers 1, 5 and 4 share powermode, pd and the byte baselines to switch the external program
' between its "0 0" mode ("high") and its "1 4" mode ("low").
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.IO
Imports OpenNETCF.Net.NetworkInformation

''' <summary>
''' Field order and sizes follow the native power-status structure that GetSystemPowerStatusEx2
''' fills, so moving or resizing a field shifts every field after it.
''' </summary>
Public Class SYSTEM_POWER_STATUS_EX2
    Public ACLineStatus As Byte
    Public BatteryFlag As Byte
    Public BatteryLifePercent As Byte
    Public Reserved1 As Byte
    Public BatteryLifeTime As Integer
    Public BatteryFullLifeTime As Integer
    Public Reserved2 As Byte
    Public BackupBatteryFlag As Byte
    Public BackupBatteryLifePercent As Byte
    Public Reserved3 As Byte
    Public BackupBatteryLifeTime As Integer
    Public BackupBatteryFullLifeTime As Integer
    Public BatteryVoltage As Integer
    Public BatteryCurrent As Integer
    Public BatteryAverageCurrent As Integer
    Public BatteryAverageInterval As Integer
    Public BatterymAHourConsumed As Integer
    Public BatteryTemperature As Integer
    Public BackupBatteryVoltage As Integer
    Public BatteryChemistry As Byte

End Class


''' <summary>
''' Shorter form of the same layout, filled by GetSystemPowerStatusEx.
''' </summary>
Public Class SYSTEM_POWER_STATUS_EX
    Public ACLineStatus As Byte
    Public BatteryFlag As Byte
    Public BatteryLifePercent As Byte
    Public Reserved1 As Byte
    Public BatteryLifeTime As Integer
    Public BatteryFullLifeTime As Integer
    Public Reserved2 As Byte
    Public BackupBatteryFlag As Byte
    Public BackupBatteryLifePercent As Byte
    Public Reserved3 As Byte
    Public BackupBatteryLifeTime As Integer
    Public BackupBatteryFullLifeTime As Integer
End Class


Module Module1

    Private regKey As RegistryKey
    Private regKey2 As RegistryKey
    Private regKey3 As RegistryKey
    ''' <summary>
    ''' Backlight settings: DimTimeout is in seconds, battsuspend in minutes (0 turns suspend off),
    ''' and BatteryBacklightLevel is the level restored on a tap, while DimLevel is the dimmed
    ''' level.
    ''' </summary>
    Private DimTimeout As Integer
    Private DimLevel As Integer
    Private battsuspend As Integer
    Private BatteryBacklightLevel As Integer

    Private revision As String = "v0.9"
    Public WM_CLOSE As Integer = 16
    ''' <summary>
    ''' Seconds left in the current idle window; KeepAliveTimerHandler5 lowers it once a second, and
    ''' traffic or a tap resets it to WaitTime.
    ''' </summary>
    Private pd As Integer
    Public program As String = "\windows\wifi.exe"
    ''' <summary>
    ''' Idle seconds before switching to low power; 0 turns all wireless power switching off.
    ''' </summary>
    Private WaitTime As Integer = 0
    Private Dimenable As Integer = 0
    ''' <summary>
    ''' Byte counts from the last sample, used as the baseline for traffic deltas.
    ''' </summary>
    Private BytesSent As Long = 0
    Private BytesRcvd As Long = 0
    ''' <summary>
    ''' "high" or "low", matching the command last sent to the program; it stays Nothing when
    ''' WaitTime is 0.
    ''' </summary>
    Private powermode As String
    Private EError As Integer = 0
  
    Private KeepAliveDelegate1 As TimerCallback
    Private KeepAliveTimer1 As System.Threading.Timer
    Private KeepAliveDelegate2 As TimerCallback
    Private KeepAliveTimer2 As System.Threading.Timer
    Private KeepAliveDelegate3 As TimerCallback
    Private KeepAliveTimer3 As System.Threading.Timer
    Private KeepAliveDelegate4 As TimerCallback
    Private KeepAliveTimer4 As System.Threading.Timer
    Private KeepAliveDelegate5 As TimerCallback
    Private KeepAliveTimer5 As System.Threading.Timer

    <DllImport("coredll")> _
    Private Function GetSystemPowerStatusEx(ByVal lpSystemPowerStatus As SYSTEM_POWER_STATUS_EX, ByVal fUpdate As Boolean) As UInteger
    End Function

    <DllImport("coredll")> _
    Private Function GetSystemPowerStatusEx2(ByVal lpSystemPowerStatus As SYSTEM_POWER_STATUS_EX2, ByVal dwLen As UInteger, ByVal fUpdate As Boolean) As UInteger
    End Function
    Private Declare Function GetAsyncKeyState Lib "Coredll.dll" (ByVal vKey As Integer) As Integer

    ''' <summary>
    ''' Cleared by Form1 to end the loop in Startup.
    ''' </summary>
    Public LoopFlag As Boolean = True
    ''' <summary>
    ''' Stays Nothing when no wireless zero-config interface exists; GetSent and GetRcvd then return
    ''' -1.
    ''' </summary>
    Dim wzc As WirelessZeroConfigNetworkInterface = Nothing
    Sub Main()
        Dim f As New System.Windows.Forms.Form
        f.Height = 0
        f.Width = 0
        f.Show()
        f.Hide()
        If File.Exists(program) = False Then
            ' Drops the 9 characters of "\wifi.exe", so "\windows\wifi.exe" (17 characters)
            ' becomes "\windows".
            MsgBox("The file wifi.exe is missing" & vbCrLf & "It should be in " & Mid(program, 1, program.Length - 9), MsgBoxStyle.Critical)
            Exit Sub
        End If

        Dim ni() As NetworkInterface = NetworkInterface.GetAllNetworkInterfaces()
        For Each i As NetworkInterface In ni
            If TypeOf (i) Is WirelessZeroConfigNetworkInterface Then
                wzc = i
                Exit For
            End If
        Next

        ' A missing key throws here and leaves every value at 0, so dimming is off; the GetValue
        ' defaults apply only when the key exists but a value is absent.
        Try
            regKey = Registry.LocalMachine.OpenSubKey("software\norvora\backlight")
            Dimenable = regKey.GetValue("dimenable", 1)
            DimTimeout = regKey.GetValue("dimtimeout", 30)
            DimLevel = regKey.GetValue("dimlevel", 0)
            battsuspend = regKey.GetValue("battsuspend", 0)
            BatteryBacklightLevel = regKey.GetValue("batterybacklightlevel")
            regKey.Close()
        Catch
        End Try

        Try
            ' A missing key gives 10 seconds, but a present key with no WaitTime value yields
            ' Nothing, which converts to 0 and turns switching off.
            regKey = Registry.LocalMachine.OpenSubKey("software\norvora\wifi\")
            WaitTime = regKey.GetValue("WaitTime")
            regKey.Close()
        Catch
            WaitTime = 10
        End Try
        ' Starts in high power, so the idle window begins counting down.
        If WaitTime <> 0 Then
            powermode = "high"
            System.Diagnostics.Process.Start(program, "0 0")
        End If

        KeepAliveDelegate1 = New TimerCallback(AddressOf KeepAliveTimerHandler1)
        KeepAliveDelegate2 = New TimerCallback(AddressOf KeepAliveTimerHandler2)
        KeepAliveDelegate3 = New TimerCallback(AddressOf KeepAliveTimerHandler3)
        KeepAliveDelegate4 = New TimerCallback(AddressOf KeepAliveTimerHandler4)
        KeepAliveDelegate5 = New TimerCallback(AddressOf KeepAliveTimerHandler5)
        ' Create timer objects
        KeepAliveTimer1 = New System.Threading.Timer(KeepAliveDelegate1, Nothing, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        KeepAliveTimer2 = New System.Threading.Timer(KeepAliveDelegate2, Nothing, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        KeepAliveTimer3 = New System.Threading.Timer(KeepAliveDelegate3, Nothing, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        KeepAliveTimer4 = New System.Threading.Timer(KeepAliveDelegate4, Nothing, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        KeepAliveTimer5 = New System.Threading.Timer(KeepAliveDelegate5, Nothing, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)

        ' Dimenable can be 1 only if the first block read this key, so opening it again here
        ' succeeds.
        If Dimenable = 1 Then
            regKey = Registry.LocalMachine.OpenSubKey("software\norvora\backlight")
            ' Unlike the earlier read, this one falls back to 10 when the value is absent.
            BatteryBacklightLevel = regKey.GetValue("batterybacklightlevel", 10)
            regKey.Close()
            regKey = Registry.CurrentUser.OpenSubKey("controlpanel\backlight", True)
            regKey.SetValue("batterybacklightlevel", BatteryBacklightLevel)
            regKey.Close()
            ' With the default 30, the backlight dims after 30000 ms and the dim level is
            ' rewritten each period until a tap re-arms the timer.
            KeepAliveTimer2.Change(DimTimeout * 1000, DimTimeout * 1000)
        Else
            KeepAliveTimer2.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        End If

        If battsuspend <> 0 Then
            ' Minutes become milliseconds, e.g. 5 gives 300000.
            KeepAliveTimer3.Change(battsuspend * 60000, battsuspend * 60000)
        End If

        pd = WaitTime

        ' Periods: 12 s for re-sending the high command, 1 s for the idle countdown, 100 ms for
        ' the send check.
        KeepAliveTimer4.Change(12000, 12000)

       
        KeepAliveTimer5.Change(1000, 1000)
        KeepAliveTimer1.Change(100, 100)

        Form1.Height = 0
        Form1.Width = 0
        ' Blocks until Form1 closes; Startup runs inside this message loop.
        System.Windows.Forms.Application.Run(Form1)
    End Sub

   
    Sub Startup()
        Try
            Dim wifiPowerMode As Integer
            ' Runs on the UI thread; DoEvents at the end of each pass keeps the form's messages
            ' moving.
            While LoopFlag
                ' Any activity on the left button, a tap, counts as user input and re-arms the dim,
                ' suspend and idle countdowns.
                If GetAsyncKeyState(Keys.LButton) = 0 Then
                    Thread.Sleep(100)
                Else
                    If battsuspend <> 0 Then
                        KeepAliveTimer3.Change(battsuspend * 60000, battsuspend * 60000)
                    End If
                    If Dimenable = 1 Then
                        regKey = Registry.CurrentUser.OpenSubKey("controlpanel\backlight", True)
                        regKey.SetValue("batterybacklightlevel", BatteryBacklightLevel)
                        regKey.Close()
                        KeepAliveTimer2.Change(DimTimeout * 1000, DimTimeout * 1000)
                    End If
                    If WaitTime <> 0 Then
                        regKey = Registry.LocalMachine.OpenSubKey("Comm\GSPI86861\Parms")
                        ' A missing value converts to 0, so no high command is sent.
                        wifiPowerMode = regKey.GetValue("PowerMode")
                        regKey.Close()
                        If wifiPowerMode <> 0 Then
                            powermode = "high"
                            System.Diagnostics.Process.Start(program, "0 0")
                            EError = 0
                        End If
                        ' Resetting pd and both baselines restarts the idle window from the moment
                        ' of the tap.
                        pd = WaitTime
                        BytesSent = GetSent()
                        BytesRcvd = GetRcvd()
                    End If
                End If
                ' The high bit of the key state is set while the key is down.
                If (GetAsyncKeyState(Keys.F12) And &H8000) <> 0 Then
                    Dim answer As String = Tpwr.MessageBoxExample.MyMessageBox.ShowBox("Do you want to reboot?", "REBOOT   " & revision)
                    ' Only an answer of "1" reboots; Nothing is checked first so Equals is never
                    ' called on it.
                    If Not answer = Nothing Then
                        If answer.Equals("1") Then
                            ReBootCE()
                        End If
                    End If
                End If
                Application.DoEvents()
            End While
        Catch
            ' Any exception in the loop, e.g. a missing registry key, leads to a full restart of
            ' the monitor.
            Form1.Restart()
        End Try
    End Sub


    ''' <summary>
    ''' Every 100 ms while not in high mode: any byte sent since the last sample switches to high
    ''' and restarts the idle window, while a -1 read leaves the baseline unchanged.
    ''' </summary>
    Private Sub KeepAliveTimerHandler1(ByVal state As Object)
        If powermode = "high" Then Exit Sub
        Dim ts As Long = GetSent()
        If ts = -1 Then
            Exit Sub
        End If
        Dim thisdelta As Long = ts - BytesSent
        BytesSent = ts
        If thisdelta <> 0 Then
            If WaitTime <> 0 Then
                powermode = "high"
                System.Diagnostics.Process.Start(program, "0 0")
                pd = WaitTime
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every second unless in low mode: when pd reaches 0, any bytes sent or more than 500 received
    ''' keep high mode for another window; otherwise low mode is chosen. With WaitTime 10, ten quiet
    ''' ticks with 300 bytes received switch to low. In low mode pd stays at 0 until
    ''' KeepAliveTimerHandler1 resets it.
    ''' </summary>
    Private Sub KeepAliveTimerHandler5(ByVal state As Object)
        If powermode = "low" Then Exit Sub
        pd = pd - 1
        If pd = 0 Then
            Dim ts As Long = GetSent()
            Dim tr As Long = GetRcvd()
            ' A failed read skips the comparison and starts a new window.
            If ts = -1 Or tr = -1 Then
                pd = WaitTime
                Exit Sub
            End If
            Dim thisdelta As Long = ts - BytesSent
            Dim thisdeltaR As Long = tr - BytesRcvd
            BytesSent = ts
            BytesRcvd = tr
            If thisdelta <> 0 Or thisdeltaR > 500 Then
                pd = WaitTime
            Else
                If WaitTime <> 0 Then
                    powermode = "low"
                    System.Diagnostics.Process.Start(program, "1 4")
                End If
            End If
        End If
    End Sub
  
    ''' <summary>
    ''' Every 12 s in high mode the high command is sent again; the process handle is released at
    ''' once and not waited on.
    ''' </summary>
    Private Sub KeepAliveTimerHandler4(ByVal state As Object)
        If powermode <> "high" Then Exit Sub
        Dim sProcess As Process = System.Diagnostics.Process.Start(program, "0 0")
        sProcess.Dispose()
    End Sub

    ''' <summary>
    ''' Returns -1 when wzc is Nothing or reading the statistics fails; callers treat -1 as "no
    ''' reading".
    ''' </summary>
    Private Function GetSent() As Long
        Dim ts As Long = -1
        Try
            ts = wzc.GetIPv4Statistics().BytesSent
        Catch
        End Try
        Return ts
    End Function

    Private Function GetRcvd() As Long
        Dim tr As Long = -1
        Try
            tr = wzc.GetIPv4Statistics().BytesReceived
        Catch
        End Try
        Return tr
    End Function


    ''' <summary>
    ''' Repeats each DimTimeout period, writing the dimmed level until a tap in Startup restores it.
    ''' </summary>
    Private Sub KeepAliveTimerHandler2(ByVal state As Object)
        If Dimenable = 1 Then
            regKey2 = Registry.CurrentUser.OpenSubKey("controlpanel\backlight", True)
            regKey2.SetValue("batterybacklightlevel", DimLevel)
            regKey2.Close()
        End If
    End Sub

    Private Sub KeepAliveTimerHandler3(ByVal state As Object)
        ' Puts the normal level back before Suspend, so the setting isn't left at DimLevel.
        regKey3 = Registry.CurrentUser.OpenSubKey("controlpanel\backlight", True)
        regKey3.SetValue("batterybacklightlevel", BatteryBacklightLevel)
        regKey3.Close()
        Suspend()
    End Sub

    <DllImport("coredll.dll", SetLastError:=True)> _
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal message As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As IntPtr
    End Function

    <DllImport("coredll.dll", SetLastError:=True)> _
    Public Function FindWindow(ByVal classname As IntPtr, ByVal name As String) As IntPtr
    End Function


    ''' <summary>
    ''' Stops further callbacks from all five timers and from Form1's Timer1, so Startup is not
    ''' entered again while Form1 shuts down.
    ''' </summary>
    Public Sub TimersOff()
        KeepAliveTimer1.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        KeepAliveTimer2.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        KeepAliveTimer3.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        KeepAliveTimer5.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        KeepAliveTimer1.Dispose()
        KeepAliveTimer2.Dispose()
        KeepAliveTimer3.Dispose()
        KeepAliveTimer4.Dispose()
        KeepAliveTimer5.Dispose()
        Form1.Timer1.Dispose()
    End Sub

End Module
