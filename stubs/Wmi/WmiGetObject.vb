' Stand-in for the part of Windows Management Instrumentation that this program reaches through
' GetObject("winmgmts:\\.\root\cimv2"): the Visual Basic runtime here cannot bind that moniker
' ("Cannot create ActiveX component"). The module sits in the global namespace, so an unqualified
' GetObject in a project that references this one binds to it before Microsoft.VisualBasic's
' Interaction.GetObject, to which every other path or class is handed on. ExecQuery answers
' Win32_NetworkAdapter from this machine's network interfaces.
Imports System.Net.NetworkInformation

Public Module WmiGetObject
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then
            Return New WmiServices
        End If
        Return Interaction.GetObject(PathName, [Class])
    End Function
End Module

''' <summary>
''' The services object that a winmgmts: moniker gives (SWbemServices).
''' </summary>
Public Class WmiServices
    ''' <summary>
    ''' Takes a WQL "Select * from Win32_NetworkAdapter" and returns one entry per interface.
    ''' </summary>
    Public Function ExecQuery(ByVal Query As String) As List(Of Win32_NetworkAdapter)
        If Not Query.Trim().EndsWith("from Win32_NetworkAdapter", StringComparison.OrdinalIgnoreCase) Then
            Throw New NotSupportedException("This stand-in answers only Win32_NetworkAdapter: " & Query)
        End If
        Dim adapters As New List(Of Win32_NetworkAdapter)
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            adapters.Add(New Win32_NetworkAdapter(nic))
        Next
        Return adapters
    End Function
End Class

Public Class Win32_NetworkAdapter
    ''' <summary>
    ''' "Ethernet 802.3" for wired and wireless interfaces, as Windows reports both; DBNull otherwise.
    ''' </summary>
    Public ReadOnly AdapterType As Object = DBNull.Value
    ''' <summary>
    ''' Six octets as upper-case hex pairs joined by colons, such as "02:FC:00:00:00:01".
    ''' </summary>
    Public ReadOnly MACAddress As Object = DBNull.Value

    Friend Sub New(ByVal nic As NetworkInterface)
        Select Case nic.NetworkInterfaceType
            Case NetworkInterfaceType.Ethernet, NetworkInterfaceType.Ethernet3Megabit, NetworkInterfaceType.FastEthernetFx,
                 NetworkInterfaceType.FastEthernetT, NetworkInterfaceType.GigabitEthernet, NetworkInterfaceType.Wireless80211
                AdapterType = "Ethernet 802.3"
        End Select
        Dim octets() As Byte = nic.GetPhysicalAddress().GetAddressBytes()
        If octets.Length = 6 Then
            MACAddress = String.Join(":", Array.ConvertAll(octets, Function(b) b.ToString("X2")))
        End If
    End Sub
End Class
