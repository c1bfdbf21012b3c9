' Stand-in for the device's OpenNETCF library (OpenNETCF.Net.NetworkInformation): the interfaces
' are this machine's. The one named by TPWR_WLAN plays the wireless adapter; its associated access
' point is TPWR_SSID and the nearby ones are read from TPWR_APS ("name,channel,decibels;...").
Imports System.Net

Namespace OpenNETCF.Net.NetworkInformation

    Public Class NetworkInterface
        Private ReadOnly real As System.Net.NetworkInformation.NetworkInterface

        Protected Sub New(ByVal real As System.Net.NetworkInformation.NetworkInterface)
            Me.real = real
        End Sub

        Public Shared Function GetAllNetworkInterfaces() As NetworkInterface()
            Dim wlan As String = Environment.GetEnvironmentVariable("TPWR_WLAN")
            Dim list As New List(Of NetworkInterface)
            For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                If nic.Name = wlan Then
                    list.Add(New WirelessZeroConfigNetworkInterface(nic))
                Else
                    list.Add(New NetworkInterface(nic))
                End If
            Next
            Return list.ToArray()
        End Function

        Public Function GetIPv4Statistics() As System.Net.NetworkInformation.IPv4InterfaceStatistics
            Return real.GetIPv4Statistics()
        End Function

        Public ReadOnly Property CurrentIpAddress() As IPAddress
            Get
                For Each address As System.Net.NetworkInformation.UnicastIPAddressInformation In real.GetIPProperties().UnicastAddresses
                    If address.Address.AddressFamily = Sockets.AddressFamily.InterNetwork Then Return address.Address
                Next
                Return IPAddress.None
            End Get
        End Property
    End Class

    Public Class WirelessZeroConfigNetworkInterface
        Inherits NetworkInterface

        Friend Sub New(ByVal real As System.Net.NetworkInformation.NetworkInterface)
            MyBase.New(real)
        End Sub

        Public ReadOnly Property AssociatedAccessPoint() As String
            Get
                Return Environment.GetEnvironmentVariable("TPWR_SSID")
            End Get
        End Property

        Public ReadOnly Property NearbyAccessPoints() As AccessPointCollection
            Get
                Dim aps As New AccessPointCollection
                Dim text As String = Environment.GetEnvironmentVariable("TPWR_APS")
                If text = "" Then Return aps
                For Each entry As String In text.Split(";"c)
                    Dim fields() As String = entry.Split(","c)
                    aps.Add(New AccessPoint(fields(0), CInt(fields(1)), New SignalStrength(CInt(fields(2)))))
                Next
                Return aps
            End Get
        End Property
    End Class

    Public Class AccessPointCollection
        Inherits List(Of AccessPoint)
    End Class

    Public Class AccessPoint
        Public ReadOnly Name As String
        Public ReadOnly Channel As Integer
        Public ReadOnly SignalStrength As SignalStrength

        Friend Sub New(ByVal name As String, ByVal channel As Integer, ByVal signalStrength As SignalStrength)
            Me.Name = name
            Me.Channel = channel
            Me.SignalStrength = signalStrength
        End Sub
    End Class

    Public Enum StrengthType
        NoSignal
        VeryLow
        Low
        Good
        VeryGood
        Excellent
    End Enum

    Public Class SignalStrength
        Public ReadOnly Decibels As Integer

        Friend Sub New(ByVal decibels As Integer)
            Me.Decibels = decibels
        End Sub

        ' The stand-in's own thresholds, ten decibels a step.
        Public ReadOnly Property Strength() As StrengthType
            Get
                If Decibels >= -50 Then Return StrengthType.Excellent
                If Decibels >= -60 Then Return StrengthType.VeryGood
                If Decibels >= -70 Then Return StrengthType.Good
                If Decibels >= -80 Then Return StrengthType.Low
                If Decibels >= -90 Then Return StrengthType.VeryLow
                Return StrengthType.NoSignal
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Strength.ToString()
        End Function
    End Class

End Namespace
