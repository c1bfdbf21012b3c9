' Shows a modal status box and reports which of two buttons closed it. ShowBox builds a new form,
' stores it in the shared newMessageBox field, lays it out for the screen width, clears Button_id
' and blocks in ShowDialog. On Load the form fills in Wi-Fi, DHCP and battery details and starts a
' one-second countdown. A button click, or the countdown running out, stops the timer, sets
' Button_id and closes the form, so ShowBox returns "1" or "2". Load and the button handlers reach
' the form through the shared field, not Me, so it must be set before ShowDialog.
Imports OpenNETCF.Net
Imports System.Runtime.InteropServices
Imports OpenNETCF.Net.NetworkInformation
Imports Microsoft.Win32


Namespace MessageBoxExample
Public Class MyMessageBox
    Private Shared newMessageBox As MyMessageBox
    Private apcollection As AccessPointCollection = Nothing
    ''' <summary>
    ''' The interface list is read once, when the form is constructed; GetConnected walks this
    ''' array, so adapters that appear later are not seen.
    ''' </summary>
    Public interfaces() As NetworkInterface = NetworkInterface.GetAllNetworkInterfaces
    Public wzc As WirelessZeroConfigNetworkInterface = Nothing
    Public ap As AccessPoint = Nothing
    Public CurrentSSID
    Public msgTimer As Timer
    Private pcmsUsage As Integer
    Private pcmsPreviousUsage As Integer
    Private RegKey As RegistryKey
    ''' <summary>
    ''' Receives the time output of BatteryGetLifeTimeInfo; only pcmsUsage is read after the call.
    ''' </summary>
    Dim time As SYSTEMTIME = New SYSTEMTIME

    ''' <summary>
    ''' All three arguments are ByRef, so the native call writes its results straight into the
    ''' form's fields.
    ''' </summary>
    <DllImport("CoreDll.dll", EntryPoint:="BatteryGetLifeTimeInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function BatteryGetLifeTimeInfo(ByRef lpSystemTime As SYSTEMTIME, ByRef pcmsusage As Int32, ByRef pcmsPreviousUsage As Int32) As Int32
    End Function


    'define the struct for the system time
    Public Structure SYSTEMTIME
        Public wYear As Short
        Public wMonth As Short
        Public wDayOfWeek As Short
        Public wDay As Short
        Public wHour As Short
        Public wMinute As Short
        Public wSecond As Short
        Public wMilliseconds As Short
    End Structure


    ''' <summary>
    ''' Shared so ShowBox can still read it after the handlers have disposed the instance.
    ''' </summary>
    Private Shared Button_id As String

    Public Sub New()

        Me.InitializeComponent()

    End Sub

#Region "  Public ShowBox method  "
    ' Defines the main method for showing the messageBox.
    Public Overloads Shared Function ShowBox(ByVal txtMessage As String, ByVal txtTitle As String) As String


        newMessageBox = New MyMessageBox()

        Dim ScreenWidth As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        ' A 272-pixel screen gets a narrow, tall layout with the three groups stacked at Top 112,
        ' 191 and 283; any other width gets a wide layout with GroupBox2 and GroupBox3 in a second
        ' column at Left 240.
        If ScreenWidth = 272 Then
            newMessageBox.Width = 238
            newMessageBox.Height = 420
            newMessageBox.GroupBox1.Left = 9
            newMessageBox.GroupBox1.Top = 112
            newMessageBox.GroupBox2.Left = 9
            newMessageBox.GroupBox2.Top = 191
            newMessageBox.GroupBox3.Left = 9
            newMessageBox.GroupBox3.Top = 283
        Else
            newMessageBox.Width = 465
            newMessageBox.Height = 235
            newMessageBox.GroupBox1.Left = 9
            newMessageBox.GroupBox1.Top = 112
            newMessageBox.GroupBox2.Left = 240
            newMessageBox.GroupBox2.Top = 10
            newMessageBox.GroupBox3.Left = 240
            newMessageBox.GroupBox3.Top = 105
        End If
        newMessageBox.Top = 5
        ' Centers the form: on a 640-pixel screen with the wide layout, 320 - 232.5 = 87.5, and
        ' CInt rounds to the even value 88.
        newMessageBox.Left = CInt((ScreenWidth / 2) - (newMessageBox.Width / 2))
        newMessageBox.Label1.Text = txtMessage
        newMessageBox.Text = txtTitle
        ' Cleared so the result reflects only this call.
        Button_id = Nothing

        ' Blocks until a button handler closes the form.
        newMessageBox.ShowDialog()
        Return Button_id
    End Function


#End Region

    Private Sub MyMessageBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' With a 1000 ms interval the label shows 5 down to 0; the sixth tick takes the count to
        ' -1 and closes the box, about six seconds after load.
        disposeFormTimer = 5
        newMessageBox.lblTimer.Text = disposeFormTimer.ToString
        msgTimer = New Timer()
        msgTimer.Interval = 1000
        msgTimer.Enabled = True
        AddHandler msgTimer.Tick, AddressOf timer_tick
        ' GetConnected resets Label2 to its IP text, so it must run before GetDHCP appends the
        ' DHCP suffix to that label.
        GetConnected()
        GetDHCP()
        GetBatteryTime()
    End Sub

    Private Sub GetBatteryTime()
        BatteryGetLifeTimeInfo(time, pcmsUsage, pcmsPreviousUsage)
        ' pcmsUsage is treated as milliseconds, and the first five characters of the TimeSpan text
        ' keep hours and minutes: 5,400,000 ms gives "01:30:00", shown as "01:30".
        Label5.Text = "On Battery - " & Mid(New TimeSpan(0, 0, 0, 0, pcmsUsage).ToString(), 1, 5)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The timer is stopped and disposed before the form so no tick reaches a disposed form.
        ' Button_id is set before Close ends ShowDialog.
        newMessageBox.msgTimer.Enabled = False
        newMessageBox.msgTimer.Dispose()
        Button_id = "1"
        newMessageBox.Close()
        newMessageBox.Dispose()
    End Sub

    ''' <summary>
    ''' Same shutdown order as Button1 but with "2"; the countdown also ends here.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        newMessageBox.msgTimer.Enabled = False
        newMessageBox.msgTimer.Dispose()
        Button_id = "2"
        newMessageBox.Close()
        newMessageBox.Dispose()
    End Sub

    Private disposeFormTimer As Integer
    Private Sub timer_tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        disposeFormTimer -= 1
        If disposeFormTimer >= 0 Then
            newMessageBox.lblTimer.Text = disposeFormTimer.ToString
        Else
            ' Sender and e are passed as Nothing; Button2_Click never reads them.
            Button2_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub BatteryLife1_Paint(ByVal sender As Object, ByVal e As System.EventArgs) Handles BatteryLife1.Paint
        Dim percent As Byte
        percent = BatteryLife1.PowerStatus.BatteryLifePercent

        ' A Byte can't be negative, and the four bands cover 0 to 100 without gaps; a value above
        ' 100 matches no branch and keeps the previous color.
        If percent >= 75 And percent <= 100 Then
            BatteryLife1.PercentageBarColor = Color.Lime
        ElseIf percent >= 30 And percent <= 74 Then
            BatteryLife1.PercentageBarColor = Color.Yellow
        ElseIf percent >= 5 And percent <= 29 Then
            BatteryLife1.PercentageBarColor = Color.Red
        ElseIf percent >= 0 And percent <= 4 Then
            BatteryLife1.PercentageBarColor = Color.White
        End If

    End Sub

    Sub GetConnected()
        Dim ap As AccessPoint
        ap = Nothing
        Dim channel As Integer
        Dim SSID As String

        Label6.Text = "Connected to: "
        Label2.Text = "IPAddress: "
        Label3.Text = "Channel: "

        ' For each wireless interface, every nearby access point whose name equals the associated
        ' SSID fills the labels, so a later match overwrites an earlier one. With no match the
        ' labels keep the bare prefixes set above.
        For Each nic As NetworkInterface In interfaces
            If TypeOf (nic) Is WirelessZeroConfigNetworkInterface Then
                wzc = DirectCast(nic, WirelessZeroConfigNetworkInterface)
                CurrentSSID = wzc.AssociatedAccessPoint

                If wzc.NearbyAccessPoints.Count > 0 Then
                    For Each ap In wzc.NearbyAccessPoints

                        SSID = ap.Name
                        channel = ap.Channel

                        If SSID = CurrentSSID Then

                            Label6.Text = "Connected to: " & CurrentSSID
                            Label2.Text = "IPAddress: " & wzc.CurrentIpAddress.ToString()
                            Label3.Text = "Channel: " & channel
                            Label4.Text = ap.SignalStrength.ToString & "  " & ap.SignalStrength.Decibels.ToString & " dbm"

                            ' Maps the six strength levels onto the bar in steps of 20; any other
                            ' value leaves the bar unchanged.
                            Select Case (ap.SignalStrength.Strength)
                                Case Is = StrengthType.Excellent
                                    ProgressBar1.Value = 100
                                Case Is = StrengthType.VeryGood
                                    ProgressBar1.Value = 80
                                Case Is = StrengthType.Good
                                    ProgressBar1.Value = 60
                                Case Is = StrengthType.Low
                                    ProgressBar1.Value = 40
                                Case Is = StrengthType.VeryLow
                                    ProgressBar1.Value = 20
                                Case Is = StrengthType.NoSignal
                                    ProgressBar1.Value = 0
                            End Select
                        End If
                    Next
                End If
            End If
        Next

       
    End Sub

    Sub GetDHCP()
        ' The key must exist, because OpenSubKey returns Nothing for a missing key and the next
        ' line reads from it.
        RegKey = Registry.LocalMachine.OpenSubKey("comm\gspi86861\parms\tcpip", True)

        If RegKey.GetValue("enabledhcp") = 1 Then
            Label2.Text &= "  DHCP"
        End If

        RegKey.Close()

    End Sub

    Private Sub BatteryLife1_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

End Class
End Namespace
