' Each job of Tpwr run as the start command runs it: Tpwr.exe from \windows under Mono and Xvfb.
Imports System.IO
Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class JobTests

    ' Sets WaitTime (Nothing leaves its key out), starts Tpwr and waits until its watch loop runs.
    Private Shared Sub Start(ByVal device As Device, ByVal waitTime As Integer?)
        If waitTime.HasValue Then device.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", waitTime.Value)
        device.Start()
        Assert.True(device.WaitFor("SetWindowLong"), "Form1 did not load")
        ' Timer1 enters the watch loop half a second after Form1 loads.
        Thread.Sleep(1000)
    End Sub

    Private Shared Sub SetBacklight(ByVal device As Device, ByVal dimenable As Integer, ByVal dimtimeout As Integer)
        device.SetValue("LocalMachine", "software\norvora\backlight", "dimenable", dimenable)
        device.SetValue("LocalMachine", "software\norvora\backlight", "dimtimeout", dimtimeout)
        device.SetValue("LocalMachine", "software\norvora\backlight", "dimlevel", 3)
        device.SetValue("LocalMachine", "software\norvora\backlight", "batterybacklightlevel", 8)
    End Sub

    Private Shared Function Level(ByVal device As Device) As String
        Return device.GetValue("CurrentUser", "controlpanel\backlight", "batterybacklightlevel")
    End Function

    Private Shared Sub AssertRestarted(ByVal device As Device)
        Assert.True(Device.Until(Function() Device.Window("^RESTART$") IsNot Nothing, 70), "no RESTART")
        Assert.True(device.WaitFor("SetWindowLong", 2), "Tpwr did not start again")
        Assert.True(device.Process.WaitForExit(5000), "the first Tpwr did not exit")
    End Sub

    <Fact>
    Public Sub HelperCheckEndsTheProgramWhenWifiExeIsMissing()
        Using device As New Device
            File.Move(Path.Combine(Device.Folder, "wifi.exe"), Path.Combine(Device.Folder, "wifi.exe.hidden"))
            Try
                device.Start()
                Assert.True(Device.Until(Function() Device.Window("^OK$") IsNot Nothing, 20), "no message box")
                Device.Click(Device.Window("^OK$"), 5, 5)
                Assert.True(device.Process.WaitForExit(10000), "the program did not end")
                Assert.Equal(0, device.Count("wifi.exe") + device.Count("SetWindowLong"))
            Finally
                File.Move(Path.Combine(Device.Folder, "wifi.exe.hidden"), Path.Combine(Device.Folder, "wifi.exe"))
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub StartRunsWifiHighShowsForm1AndEntersTheWatchLoop()
        Using device As New Device
            Start(device, 5)
            ' NoTaskbarName: the captured window's extended style gains WS_EX_NOANIMATION.
            Assert.Equal(1, device.Count("SetWindowLong 0 -20 0x4000000"))
            Assert.True(device.WaitFor("wifi.exe 0 0"))
            ' Mono names a label's window by its text.
            Assert.NotNull(Device.Window("^started$"))
            Device.Press("F12")
            Assert.True(Device.Until(Function() Device.Window("REBOOT") IsNot Nothing, 10), "F12 was not noticed")
            Assert.Equal(1, device.Count("wifi.exe 0 0"))
        End Using
    End Sub

    <Fact>
    Public Sub WaitTimeZeroTurnsSwitchingOffAMissingKeyGives10SecondsWhileHighRepeatsEvery12()
        Using off As New Device, high As New Device, unset As New Device
            Start(off, 0)
            Start(high, 60)
            Start(unset, Nothing)
            Thread.Sleep(13000)
            Assert.Equal(0, off.Count("wifi.exe"))
            Assert.Equal(2, high.Count("wifi.exe 0 0"))
            ' The first window also counts the traffic that brought the interface up, so low comes after two.
            Assert.Equal(0, unset.Count("wifi.exe 1 4"))
            Assert.True(unset.WaitFor("wifi.exe 1 4", 1, 10))
        End Using
    End Sub

    <Fact>
    Public Sub IdleWifiGoesLowAndASentByteBringsItHigh()
        Using device As New Device
            Start(device, 2)
            Assert.True(device.WaitFor("wifi.exe 1 4", 1, 8))
            device.Send()
            Assert.True(device.WaitFor("wifi.exe 0 0", 2, 2))
        End Using
    End Sub

    <Fact>
    Public Sub TrafficInEachWindowKeepsWifiHigh()
        Using device As New Device
            Start(device, 2)
            For i As Integer = 1 To 10
                device.Send()
                Thread.Sleep(500)
            Next
            Assert.Equal(0, device.Count("wifi.exe 1 4"))
            Assert.True(device.WaitFor("wifi.exe 1 4", 1, 8))
        End Using
    End Sub

    <Fact>
    Public Sub TapInPowerSaveRunsWifiHighAndRestartsTheIdleCountdown()
        Using device As New Device
            Start(device, 2)
            Assert.True(device.WaitFor("wifi.exe 1 4", 1, 8))
            ' wifi.exe prints before it records the mode.
            Assert.True(Device.Until(Function() device.GetValue("LocalMachine", "Comm\GSPI86861\Parms", "PowerMode") = "1", 5), "PowerMode is not 1")
            Device.Tap()
            Assert.True(device.WaitFor("wifi.exe 0 0", 2, 3))
            Assert.True(device.WaitFor("wifi.exe 1 4", 2, 8))
        End Using
    End Sub

    <Fact>
    Public Sub BacklightDimsAfterTimeoutAndATapPutsItBack()
        Using dimming As New Device, steady As New Device
            SetBacklight(dimming, 1, 4)
            SetBacklight(steady, 0, 4)
            Start(dimming, 0)
            Start(steady, 0)
            Assert.Equal("8", Level(dimming))
            Assert.True(Device.Until(Function() Level(dimming) = "3", 5), "not dimmed")
            Device.Tap()
            Assert.True(Device.Until(Function() Level(dimming) = "8", 2), "a tap did not put it back")
            Assert.Null(Level(steady))
        End Using
    End Sub

    <Fact>
    Public Sub BatterySuspendPutsTheLevelBackSleepsAndTheWakeRestartsTpwr()
        Using device As New Device
            ' Dimmed at 56 s, so only the suspend at 60 s puts the level back.
            SetBacklight(device, 1, 7)
            device.SetValue("LocalMachine", "software\norvora\backlight", "battsuspend", 1)
            Start(device, 0)
            Assert.True(device.WaitFor("the device sleeps", 1, 70))
            Assert.Equal("8", Level(device))
            AssertRestarted(device)
        End Using
    End Sub

    <Fact>
    Public Sub AnExceptionInTheWatchLoopRestartsTpwr()
        Using device As New Device
            ' Without the TcpIp key, the reboot prompt throws as it loads.
            Directory.Delete(device.KeyFolder("LocalMachine", "Comm\GSPI86861\Parms\TcpIp"), True)
            Start(device, 2)
            Assert.True(device.WaitFor("wifi.exe 1 4", 1, 8))
            ' The Tpwr that starts again switches nothing, so any later switch is the first one's.
            device.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 0)
            Device.Press("F12")
            Assert.True(Device.Until(Function() Device.Window("^RESTART$") IsNot Nothing, 10), "no RESTART")
            ' Traffic while the first Tpwr waits to restart: its stopped timers must not switch.
            For i As Integer = 1 To 3
                device.Send()
                Thread.Sleep(150)
            Next
            Assert.True(device.WaitFor("SetWindowLong", 2), "Tpwr did not start again")
            Assert.True(device.Process.WaitForExit(5000), "the first Tpwr did not exit")
            Assert.Equal(1, device.Count("wifi.exe 0 0"))
        End Using
    End Sub

    <Fact>
    Public Sub TheRestartButtonRestartsTpwr()
        Using device As New Device
            Start(device, 0)
            ' A reboot prompt answered No first must leave Form1's buttons working.
            Device.Press("F12")
            Assert.True(Device.Until(Function() Device.Window("REBOOT") IsNot Nothing, 10), "no prompt")
            Device.Click(Device.Window("REBOOT"), 170, 75)
            ' Form1 is sized 0 by 0, so it is widened to bring the button into view.
            Device.Run("xdotool", "search --onlyvisible --name ^Tpwr$ windowsize 200 150")
            Thread.Sleep(500)
            Device.Click(Device.Window("^Tpwr$"), 139, 31)
            AssertRestarted(device)
        End Using
    End Sub

    <Fact>
    Public Sub CloseEndsTheProgram()
        Using device As New Device
            Start(device, 30)
            Device.Click(Device.Window("^Tpwr$"), 16, 18)
            Assert.True(device.Process.WaitForExit(5000), "Tpwr did not exit")
            Assert.Equal(1, device.Count("wifi.exe"))
        End Using
    End Sub

    <Fact>
    Public Sub RebootPromptRebootsOnYesOnly()
        Using device As New Device
            Start(device, 0)
            ' No, then Yes, clicked where the buttons stand in the prompt.
            For Each answer As Integer In {170, 60}
                Device.Press("F12")
                Assert.True(Device.Until(Function() Device.Window("REBOOT") IsNot Nothing, 10), "no prompt")
                Device.Click(Device.Window("REBOOT"), answer, 75)
                Assert.True(Device.Until(Function() Device.Window("REBOOT") Is Nothing, 5), "the prompt stayed")
                Assert.Equal(If(answer = 60, 1, 0), device.Count("KernelIoControl 0x101003C"))
            Next
        End Using
    End Sub

End Class
