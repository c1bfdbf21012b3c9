' Reboots a Windows CE device by sending a HAL control code through KernelIoControl, and suspends
' it through OpenNETCF power management.
Imports OpenNETCF.WindowsCE

Module Module2

    Private Declare Function KernelIoControl Lib "CoreDll.dll" (ByVal dwIoControlCode As Int32, ByVal lpInBuf As IntPtr, ByVal nInBufSize As Int32, ByVal lpOutBuf As IntPtr, ByVal nOutBufSize As Int32, ByRef lpBytesReturned As Int32) As Int32

    Private Const FILE_DEVICE_HAL As Int32 = &H101
    Private Const METHOD_BUFFERED As Int32 = 0
    Private Const FILE_ANY_ACCESS As Int32 = 0

    Private Function CTL_CODE(ByVal DeviceType As Int32, ByVal Func As Int32, ByVal Method As Int32, ByVal Access As Int32) As Int32

        ' Packs the four fields into one code: for ReBootCE, &H101 << 16 combined with 15 << 2
        ' gives &H101003C, since the method and access values are zero.
        Return ((DeviceType << 16) Or (Access << 14) Or (Func << 2) Or Method)
    End Function

    Public Function ReBootCE() As Int32
        Dim bytesReturned As Int32 = 0
        Dim IOCTL_HAL_Reboot As Int32 = CTL_CODE(FILE_DEVICE_HAL, 15, METHOD_BUFFERED, FILE_ANY_ACCESS)
        Return KernelIoControl(IOCTL_HAL_Reboot, IntPtr.Zero, 0, IntPtr.Zero, 0, bytesReturned)
    End Function

    Public Sub Suspend()
        OpenNETCF.WindowsCE.PowerManagement.Suspend()

    End Sub
End Module
