' Stand-in for the device's wifi power tool: it prints its arguments and records the power mode
' ("0 0" full power, "1 4" power save) as PowerMode in the adapter's parameters.
Imports Microsoft.Win32

Module Wifi
    Sub Main(ByVal args() As String)
        Console.WriteLine("wifi.exe " & String.Join(" ", args))
        Dim parms As RegistryKey = Registry.LocalMachine.CreateSubKey("Comm\GSPI86861\Parms")
        parms.SetValue("PowerMode", CInt(args(0)))
        parms.Close()
    End Sub
End Module
