' MyMessageBox, the reboot prompt, shown by ShowBox in this process as Module1.Startup shows it.
Imports System.Drawing
Imports Microsoft.Win32
Imports Tpwr.MessageBoxExample
Imports Xunit

Public Class RebootPromptTests

    Shared Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", IO.Path.Combine(IO.Path.GetTempPath(), "tpwr-prompt-" & Guid.NewGuid().ToString("N")))
        Environment.SetEnvironmentVariable("TPWR_WLAN", "lo")
    End Sub

    Private Shared Sub SetDevice(ByVal ssid As String, ByVal accessPoints As String, ByVal dhcp As Integer)
        Environment.SetEnvironmentVariable("TPWR_SSID", ssid)
        Environment.SetEnvironmentVariable("TPWR_APS", accessPoints)
        Using tcpip As RegistryKey = Registry.LocalMachine.CreateSubKey("Comm\GSPI86861\Parms\TcpIp")
            tcpip.SetValue("enabledhcp", dhcp)
        End Using
    End Sub

    ' Shows the prompt; once it has loaded, look gets it (and may answer it). Returns ShowBox's answer.
    Private Shared Function Show(ByVal look As Action(Of MyMessageBox)) As String
        ' A Windows Forms timer ticks only while a message loop runs on this thread, so its ticks
        ' come from the loop that keeps the prompt up while ShowBox blocks.
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim box As MyMessageBox = Windows.Forms.Application.OpenForms.OfType(Of MyMessageBox)().FirstOrDefault()
                                   ' Acting only once the box is visible means look sees the
                                   ' labels after the prompt has loaded and filled them. Stopping
                                   ' the timer first makes look run once.
                                   If box Is Nothing OrElse Not box.Visible Then Return
                                   timer.Stop()
                                   look(box)
                               End Sub
        timer.Start()
        Try
            Return MyMessageBox.ShowBox("Do you want to reboot?", "REBOOT   v0.9")
        Finally
            ' The timer is disposed even when ShowBox throws, so no leftover tick can reach a
            ' later test's prompt.
            timer.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub AssociatedAccessPointFillsTheLabelsAndYesAnswers1()
        ' "home" matches the second nearby entry: channel 6 at -58 dB, which is at least -60 but
        ' below -50, so it is VeryGood. The address is loopback's IPv4 address, and enabledhcp 1
        ' adds "DHCP".
        SetDevice("home", "cafe,11,-81;home,6,-58", 1)
        Dim seen As String() = Nothing
        Dim bar As Integer
        Dim answer As String = Show(Sub(box)
                                        seen = {box.Text, box.Label1.Text, box.Label6.Text, box.Label2.Text, box.Label3.Text, box.Label4.Text}
                                        bar = box.ProgressBar1.Value
                                        box.Button1.PerformClick()
                                    End Sub)
        Assert.Equal("1", answer)
        Assert.Equal({"REBOOT   v0.9", "Do you want to reboot?", "Connected to: home", "IPAddress: 127.0.0.1  DHCP", "Channel: 6", "VeryGood  -58 dbm"}, seen)
        Assert.Equal(80, bar)
    End Sub

    <Fact>
    Public Sub WithoutTheAssociatedAccessPointTheLabelsKeepTheirBaseTextAndNoAnswers2()
        ' "office" is not among the nearby access points, and enabledhcp is 0.
        SetDevice("office", "cafe,11,-81", 0)
        Dim seen As String() = Nothing
        Dim answer As String = Show(Sub(box)
                                        seen = {box.Label6.Text, box.Label2.Text, box.Label3.Text}
                                        box.Button2.PerformClick()
                                    End Sub)
        Assert.Equal("2", answer)
        Assert.Equal({"Connected to: ", "IPAddress: ", "Channel: "}, seen)
    End Sub

    <Fact>
    Public Sub NoSignalEmptiesTheBarAndTheCountdownAnswers2()
        ' -95 dB is below -90, so it is NoSignal. Because look clicks nothing, only the prompt's
        ' own countdown can close it, hence the 5 to 8 second window.
        SetDevice("home", "home,1,-95", 1)
        Dim signal As String = Nothing
        Dim bar As Integer = -1
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Dim answer As String = Show(Sub(box)
                                        signal = box.Label4.Text
                                        bar = box.ProgressBar1.Value
                                    End Sub)
        Assert.Equal("2", answer)
        Assert.InRange(watch.Elapsed.TotalSeconds, 5, 8)
        Assert.Equal("NoSignal  -95 dbm", signal)
        Assert.Equal(0, bar)
    End Sub

    <Fact>
    Public Sub TheBatteryBarIsColouredByPercent()
        ' An empty TPWR_APS gives an empty collection. Refresh paints at once, and paint handlers
        ' run before the bar is drawn, so the colour read after each Refresh belongs to that
        ' percent.
        SetDevice("home", "", 1)
        Dim colours As New List(Of Color)
        Show(Sub(box)
                 For Each percent As String In {"80", "50", "10", "2"}
                     Environment.SetEnvironmentVariable("TPWR_BATTERY", percent)
                     box.BatteryLife1.Refresh()
                     colours.Add(box.BatteryLife1.PercentageBarColor)
                 Next
                 box.Button2.PerformClick()
             End Sub)
        Assert.Equal({Color.Lime, Color.Yellow, Color.Red, Color.White}, colours)
    End Sub

End Class
