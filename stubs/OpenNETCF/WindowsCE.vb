' Stand-in for the device's OpenNETCF library (OpenNETCF.WindowsCE): there is no device to put to
' sleep here, so Suspend says so on standard output and the device wakes at once.
Namespace OpenNETCF.WindowsCE

    Public Class PowerManagement
        Public Shared Sub Suspend()
            Console.WriteLine("OpenNETCF stand-in: the device sleeps")
            Console.Out.Flush()
            DeviceManagement.Wake()
        End Sub
    End Class

    Public Class DeviceManagement
        Public Shared Event DeviceWake()

        Friend Shared Sub Wake()
            Console.WriteLine("OpenNETCF stand-in: the device wakes")
            Console.Out.Flush()
            RaiseEvent DeviceWake()
        End Sub
    End Class

End Namespace
