' Each job of Tpwr run as the start command runs it: Tpwr.exe from \windows under Mono and Xvfb.
Imports System.IO
Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class JobTests

    Private Shared Function Started(ByVal device As Device) As Device
        device.Start()
        Assert.True(device.WaitFor("SetWindowLong"), "Form1 did not load")
        ' Timer1 enters the watch loop half a second after Form1 loads.
        Thread.Sleep(1000)
        Return device
    End Function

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
            device.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 5)
            Started(device)
            ' NoTaskbarName: the captured window's extended style gains WS_EX_NOANIMATION.
            Assert.Equal(1, device.Count("SetWindowLong 0 -20 0x4000000"))
            Assert.True(device.WaitFor("wifi.exe 0 0"))
            Assert.NotNull(Device.Window("^Tpwr$"))
            Device.Press("F12")
            Assert.True(Device.Until(Function() Device.Window("REBOOT") IsNot Nothing, 10), "F12 was not noticed")
            Assert.Equal(1, device.Count("wifi.exe 0 0"))
        End Using
    End Sub

    <Fact>
    Public Sub WaitTimeZeroTurnsSwitchingOffWhileHighRepeatsEvery12Seconds()
        Using off As New Device, high As New Device
            off.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 0)
            high.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 60)
            Started(off)
            Started(high)
            Thread.Sleep(13000)
            Assert.Equal(0, off.Count("wifi.exe"))
            Assert.Equal(2, high.Count("wifi.exe 0 0"))
        End Using
    End Sub

    <Fact>
    Public Sub IdleWifiGoesLowAndASentByteBringsItHigh()
        Using device As New Device
            device.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 2)
            Started(device)
            Assert.True(device.WaitFor("wifi.exe 1 4", 1, 8))
            device.Send()
            Assert.True(device.WaitFor("wifi.exe 0 0", 2, 2))
        End Using
    End Sub

    <Fact>
    Public Sub TrafficInEachWindowKeepsWifiHigh()
        Using device As New Device
            device.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 2)
            Started(device)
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
            device.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 2)
            Started(device)
            Assert.True(device.WaitFor("wifi.exe 1 4", 1, 8))
            Assert.Equal("1", device.GetValue("LocalMachine", "Comm\GSPI86861\Parms", "PowerMode"))
            Device.Tap()
            Assert.True(device.WaitFor("wifi.exe 0 0", 2, 3))
            Assert.True(device.WaitFor("wifi.exe 1 4", 2, 8))
        End Using
    End Sub

    <Fact>
    Public Sub BacklightDimsAfterTimeoutAndATapPutsItBack()
        Using dimming As New Device, steady As New Device
            For Each device As Device In {dimming, steady}
                device.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 0)
                device.SetValue("LocalMachine", "software\norvora\backlight", "dimtimeout", 4)
                device.SetValue("LocalMachine", "software\norvora\backlight", "dimlevel", 3)
                device.SetValue("LocalMachine", "software\norvora\backlight", "batterybacklightlevel", 8)
            Next
            dimming.SetValue("LocalMachine", "software\norvora\backlight", "dimenable", 1)
            steady.SetValue("LocalMachine", "software\norvora\backlight", "dimenable", 0)
            Started(dimming)
            Started(steady)
            Dim level As Func(Of Device, String) = Function(d) d.GetValue("CurrentUser", "controlpanel\backlight", "batterybacklightlevel")
            Assert.Equal("8", level(dimming))
            Assert.True(Device.Until(Function() level(dimming) = "3", 5), "not dimmed")
            Device.Tap()
            Assert.True(Device.Until(Function() level(dimming) = "8", 2), "a tap did not put it back")
            Assert.Null(level(steady))
        End Using
    End Sub

    <Fact>
    Public Sub BatterySuspendPutsTheLevelBackSleepsAndTheWakeRestartsTpwr()
        Using device As New Device
            device.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 0)
            device.SetValue("LocalMachine", "software\norvora\backlight", "dimenable", 1)
            device.SetValue("LocalMachine", "software\norvora\backlight", "dimtimeout", 7)
            device.SetValue("LocalMachine", "software\norvora\backlight", "dimlevel", 3)
            device.SetValue("LocalMachine", "software\norvora\backlight", "batterybacklightlevel", 8)
            device.SetValue("LocalMachine", "software\norvora\backlight", "battsuspend", 1)
            Started(device)
            Assert.True(device.WaitFor("the device sleeps", 1, 70))
            Assert.Equal("8", device.GetValue("CurrentUser", "controlpanel\backlight", "batterybacklightlevel"))
            Assert.True(device.WaitFor("SetWindowLong", 2), "Tpwr did not start again")
            Assert.True(device.Process.WaitForExit(5000), "the first Tpwr did not exit")
        End Using
    End Sub

    <Fact>
    Public Sub AnExceptionInTheWatchLoopRestartsTpwr()
        Using device As New Device
            device.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 0)
            ' Without the TcpIp key, the reboot prompt throws as it loads.
            Directory.Delete(device.KeyFolder("LocalMachine", "Comm\GSPI86861\Parms\TcpIp"), True)
            Started(device)
            Device.Press("F12")
            Assert.True(device.WaitFor("SetWindowLong", 2), "Tpwr did not start again")
            Assert.True(device.Process.WaitForExit(5000), "the first Tpwr did not exit")
        End Using
    End Sub

    <Fact>
    Public Sub CloseEndsTheProgram()
        Using device As New Device
            device.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 30)
            Started(device)
            Device.Click(Device.Window("^Tpwr$"), 16, 18)
            Assert.True(device.Process.WaitForExit(5000), "Tpwr did not exit")
            Assert.Equal(1, device.Count("wifi.exe"))
        End Using
    End Sub

    <Fact>
    Public Sub RebootPromptRebootsOnYesOnly()
        Using device As New Device
            device.SetValue("LocalMachine", "software\norvora\wifi", "WaitTime", 0)
            Started(device)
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
