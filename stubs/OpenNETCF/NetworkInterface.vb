' Stand-in for OpenNETCF.Net.NetworkInformation.NetworkInterface, read from
' System.Net.NetworkInformation.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Namespace Net.NetworkInformation

    Public Class NetworkInterface
        Private ReadOnly adapter As System.Net.NetworkInformation.NetworkInterface

        Private Sub New(ByVal adapter As System.Net.NetworkInformation.NetworkInterface)
            Me.adapter = adapter
        End Sub

        Public Shared Function GetAllNetworkInterfaces() As NetworkInterface()
            Dim adapters As System.Net.NetworkInformation.NetworkInterface() = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            Return Array.ConvertAll(adapters, Function(a) New NetworkInterface(a))
        End Function

        Public ReadOnly Property Name As String
            Get
                Return adapter.Name
            End Get
        End Property

        Public ReadOnly Property InterfaceOperationalStatus As OperationalStatus
            Get
                Return adapter.OperationalStatus
            End Get
        End Property

        ''' <summary>The first IPv4 address, 0.0.0.0 where the adapter has none.</summary>
        Public ReadOnly Property CurrentIpAddress As IPAddress
            Get
                Dim address As UnicastIPAddressInformation = FirstIPv4Address()
                Return If(address Is Nothing, IPAddress.Any, address.Address)
            End Get
        End Property

        ''' <summary>The mask of the first IPv4 address, 0.0.0.0 where the adapter has none.</summary>
        Public ReadOnly Property CurrentSubnetMask As IPAddress
            Get
                Dim address As UnicastIPAddressInformation = FirstIPv4Address()
                Return If(address Is Nothing OrElse address.IPv4Mask Is Nothing, IPAddress.Any, address.IPv4Mask)
            End Get
        End Property

        Private Function FirstIPv4Address() As UnicastIPAddressInformation
            For Each address As UnicastIPAddressInformation In adapter.GetIPProperties().UnicastAddresses
                If address.Address.AddressFamily = AddressFamily.InterNetwork Then
                    Return address
                End If
            Next
            Return Nothing
        End Function
    End Class

End Namespace
