' Test helper: installs Tpwr and its stand-ins into the device's \windows folder (/windows here),
' gives each run its own registry folders, and runs Tpwr.exe there as the start command does, in
' a network namespace of its own so that only the test makes traffic on its loopback interface.
Imports System.IO
Imports System.Threading
Imports System.Xml.Linq

Public Class Device
    Implements IDisposable

    Public Const Folder As String = "/windows"
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "tpwr-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly output As New List(Of String)
    Public Process As Process

    Public Sub New()
        Directory.CreateDirectory(Folder)
        For Each name As String In {"Tpwr.exe", "Tpwr.exe.config", "OpenNETCF.dll", "wifi.exe", "libcoredll.so"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(Folder, name), True)
        Next
        For Each name As String In {"libCoredll.so", "libCoreDll.so"}
            Run("ln", "-sf libcoredll.so " & Path.Combine(Folder, name))
        Next
        Directory.CreateDirectory(KeyFolder("CurrentUser", "controlpanel\backlight"))
        SetValue("LocalMachine", "Comm\GSPI86861\Parms", "PowerMode", 0)
        SetValue("LocalMachine", "Comm\GSPI86861\Parms\TcpIp", "enabledhcp", 1)
    End Sub

    ' Mono keeps HKCU under the home folder and HKLM where MONO_REGISTRY_PATH points, a folder a
    ' key (named in lower case) with its values in values.xml.
    Public Function KeyFolder(ByVal hive As String, ByVal key As String) As String
        Dim top As String = If(hive = "CurrentUser", Path.Combine(root, ".mono", "registry"), root)
        Return Path.Combine(top, hive, key.ToLowerInvariant().Replace("\", "/"))
    End Function

    Public Sub SetValue(ByVal hive As String, ByVal key As String, ByVal name As String, ByVal value As Integer)
        Dim file As String = Path.Combine(KeyFolder(hive, key), "values.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Dim values As XElement = If(IO.File.Exists(file), XElement.Load(file), New XElement("values"))
        values.Elements("value").Where(Function(v) v.Attribute("name").Value = name).Remove()
        values.Add(New XElement("value", New XAttribute("name", name), New XAttribute("type", "int"), value))
        values.Save(file)
    End Sub

    Public Function GetValue(ByVal hive As String, ByVal key As String, ByVal name As String) As String
        Dim file As String = Path.Combine(KeyFolder(hive, key), "values.xml")
        If Not IO.File.Exists(file) Then Return Nothing
        Return XElement.Load(file).Elements("value").Where(Function(v) v.Attribute("name").Value = name).Select(Function(v) v.Value).FirstOrDefault()
    End Function

    Public Sub Start()
        Dim info As New ProcessStartInfo("setsid", "unshare -nm sh -c ""mount -t sysfs none /sys && ip link set lo up && exec mono Tpwr.exe""")
        info.WorkingDirectory = Folder
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("HOME") = root
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = root
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("TPWR_WLAN") = "lo"
        Process = New Process With {.StartInfo = info}
        AddHandler Process.OutputDataReceived, Sub(sender, e)
                                                   If e.Data Is Nothing Then Return
                                                   SyncLock output
                                                       output.Add(e.Data)
                                                   End SyncLock
                                               End Sub
        Process.Start()
        Process.BeginOutputReadLine()
    End Sub

    ' How many lines of Tpwr's output (its own, wifi.exe's and the stand-ins') hold the text.
    Public Function Count(ByVal text As String) As Integer
        SyncLock output
            Return output.Where(Function(line) line.Contains(text)).Count()
        End SyncLock
    End Function

    ' Waits until the text has been printed the given number of times.
    Public Function WaitFor(ByVal text As String, Optional ByVal times As Integer = 1, Optional ByVal seconds As Integer = 20) As Boolean
        Return Until(Function() Count(text) >= times, seconds)
    End Function

    Public Shared Function Until(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        While Not condition()
            If Date.Now > deadline Then Return False
            Thread.Sleep(100)
        End While
        Return True
    End Function

    ' A datagram to the loopback interface of Tpwr's network namespace: bytes sent and received.
    Public Sub Send()
        Run("nsenter", "-t " & Process.Id & " -n bash -c ""echo traffic > /dev/udp/127.0.0.1/9""")
    End Sub

    Public Shared Function Run(ByVal command As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text.Trim()
        End Using
    End Function

    ' Pointer button 1 held a moment, away from any window.
    Public Shared Sub Tap()
        Run("xdotool", "mousemove 470 630 mousedown 1 sleep 0.4 mouseup 1")
    End Sub

    Public Shared Sub Press(ByVal key As String)
        Run("xdotool", "keydown " & key & " sleep 0.4 keyup " & key)
    End Sub

    ' The id of the first visible window whose title matches, or "" when there is none.
    Public Shared Function Window(ByVal title As String) As String
        Dim ids As String = Run("xdotool", "search --onlyvisible --name """ & title & """")
        Return ids.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
    End Function

    Public Shared Sub Click(ByVal id As String, ByVal x As Integer, ByVal y As Integer)
        Run("xdotool", "mousemove --window " & id & " " & x & " " & y & " click 1")
    End Sub

    ' Ends Tpwr and all it started (a restarted Tpwr among them): they share its process group.
    Public Sub Dispose() Implements IDisposable.Dispose
        If Process IsNot Nothing Then
            Run("kill", "-KILL -- -" & Process.Id)
            Process.WaitForExit(5000)
        End If
        Directory.Delete(root, True)
    End Sub
End Class
