Imports OpenNETCF.Net
Imports OpenNETCF.Net.NetworkInformation

Public Class NetworkTools

    ''' <summary>
    ''' Appends three lines per adapter: name with operational status, IP address and subnet mask.
    ''' Nothing is appended when no adapter exists.
    ''' </summary>
    Public Shared Sub GetNetworkInfoString(ByRef infoText As System.Text.StringBuilder)
        GetNetworkInfoStringCF(infoText)
    End Sub

    ''' <summary>
    ''' Gathers all network adapters and adds information about them to the infoText.
    ''' </summary>
    ''' <param name="infoText">StringBuilder instance that shall be used to add the network information.</param>
    ''' <remarks></remarks>
    Private Shared Sub GetNetworkInfoStringCF(ByRef infoText As System.Text.StringBuilder)

        ' WARNING:
        ' To obtain complete and correct network information.
        ' The BelreDex.exe must be compiled against .NET 3.5 or greater!!
        ' To use .NET 3.5 under WEC open project options of BelreDex.vbproj and
        ' change the Target framework to .NET framework 3.5 and Target CPU to Intel CPU.
        ' That is necessary so BelreDex.exe_CE5.0_X86.exe is correct and 
        ' BelreDex.exe_CE5.0_ARMV4I.exe does not wrorks.
        ' Instructions for the workspace are placed there also.
        ' 
        ' .NET 2.0 does nit get CurrentIpAddresses and InterfaceOperationalStatus correctly,
        ' because OpenNETCF library are not used there and WEC for Visual Studio
        ' does not support OpenNETCF library. That means .NET 2.0 does not gather and get
        ' information about ClearPort2.

        Dim ifaces As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()

        ' change order of interfaces
        ' NetworkInterface.GetAllNetworkInterfaces is unsorted (OpenNETCF.DLL od version V 2.3.1)

        Array.Sort(ifaces, New NetworkInterfaceByLastNumberFromNameComparer())

        ' LAN1, LAN2 and so on follow the sorted position, not the number in the adapter name.
        For i = 0 To ifaces.Length - 1
            infoText.AppendLine("LAN" + CStr(i + 1) + ": " + ifaces(i).Name + " (" + ifaces(i).InterfaceOperationalStatus.ToString + ")")
            infoText.AppendLine("IpAddress: " + ifaces(i).CurrentIpAddress.ToString())
            infoText.AppendLine("Subnet: " + ifaces(i).CurrentSubnetMask.ToString())
        Next

    End Sub
End Class
