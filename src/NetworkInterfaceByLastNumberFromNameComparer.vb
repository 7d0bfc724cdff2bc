' Orders network interfaces by the single digit at the end of their names, so a sorted array runs
' e.g. 'LAN1' before 'LAN2'. Compare reduces each interface to that digit and compares the
' integers. A name that is empty or does not end in a digit maps to -1 and sorts before all
' numbered ones. Only the last character counts, so a name ending in '10' ranks as 0.
Imports OpenNETCF.Net
Imports System.Collections
Imports System.Linq.Enumerable
Imports OpenNETCF.Net.NetworkInformation

Public Class NetworkInterfaceByLastNumberFromNameComparer
    Implements IComparer(Of OpenNETCF.Net.NetworkInformation.NetworkInterface)

    Public Function Compare(ByVal x As NetworkInterface, ByVal y As NetworkInterface) As Integer Implements IComparer(Of NetworkInterface).Compare
        Dim x_number As Integer = GetLastNumberFromNetworkInterfaceName(x)
        Dim y_number As Integer = GetLastNumberFromNetworkInterfaceName(y)
        Return x_number.CompareTo(y_number)
    End Function

    Private Function GetLastNumberFromNetworkInterfaceName(ByVal netInterface As NetworkInterface) As Integer
        Dim nameLength As Integer = netInterface.Name.Length
        Dim num As Integer
        If nameLength > 0 Then
            Dim c As Char = ElementAt(netInterface.Name, nameLength - 1)
            If Char.IsNumber(c) Then
                num = CInt(Char.GetNumericValue(c))
            Else
                num = -1
            End If
        Else
            num = -1
        End If
        Return num
    End Function
End Class
