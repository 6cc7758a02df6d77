' Stand-in for Windows' WMI scripting service (WbemScripting.SWbemLocator) off Windows.
' CydeRo.vbproj compiles it into CydeRo.exe where the OS is not Windows, so that MachineID's
' CreateObject finds it; on Windows the real WMI serves. It answers the four queries of
' MachineID from this machine: /proc/cpuinfo, the network interfaces, the machine-id or
' DMI id, and the root drive.

<System.Runtime.InteropServices.ProgId("WbemScripting.SWbemLocator")> _
Public Class SWbemLocator

    Public Function ConnectServer(ByVal server As String, ByVal namespacePath As String) As SWbemServices
        Return New SWbemServices
    End Function

End Class

Public Class SWbemServices

    Public Function ExecQuery(ByVal query As String) As List(Of SWbemObject)
        ' SELECT property FROM class [WHERE ...]
        Dim words() As String = Split(query, " ")
        Dim value As String
        Select Case words(3)
            Case "Win32_Processor"
                value = ProcessorId()
            Case "Win32_NetworkAdapterConfiguration"
                value = MacAddress()
            Case "Win32_BIOS"
                value = BiosSerialNumber()
            Case "Win32_LogicalDisk"
                value = New System.IO.DriveInfo("/").TotalSize.ToString("X")
            Case Else
                Throw New ArgumentException("Unknown WMI class " & words(3))
        End Select
        Dim found As New SWbemObject
        found.Properties_.Add(words(1), New SWbemProperty With {.Value = value})
        Return New List(Of SWbemObject) From {found}
    End Function

    ' The first processor's identity: on x86 vendor, family, model, stepping; on Arm implementer, architecture, variant, part, revision
    Private Shared Function ProcessorId() As String
        Dim keys() As String = {"vendor_id", "cpu family", "model", "stepping", "CPU implementer", "CPU architecture", "CPU variant", "CPU part", "CPU revision"}
        Dim firstBlock As String = Split(System.IO.File.ReadAllText("/proc/cpuinfo"), vbLf & vbLf)(0)
        Dim parts As New List(Of String)
        For Each line As String In Split(firstBlock, vbLf)
            Dim pair() As String = Split(line, ":", 2)
            If pair.Length = 2 AndAlso Array.IndexOf(keys, pair(0).Trim()) >= 0 Then parts.Add(pair(1).Trim())
        Next
        Return Join(parts.ToArray(), "-")
    End Function

    ' The physical address of the first interface that is up and not the loopback
    Private Shared Function MacAddress() As String
        For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            If nic.OperationalStatus = System.Net.NetworkInformation.OperationalStatus.Up AndAlso nic.NetworkInterfaceType <> System.Net.NetworkInformation.NetworkInterfaceType.Loopback Then
                Return BitConverter.ToString(nic.GetPhysicalAddress().GetAddressBytes()).Replace("-", ":")
            End If
        Next
        Return ""
    End Function

    ' /etc/machine-id is readable by every user; the DMI product UUID only by root
    Private Shared Function BiosSerialNumber() As String
        Try
            Return System.IO.File.ReadAllText("/etc/machine-id").Trim()
        Catch ex As Exception
            Return System.IO.File.ReadAllText("/sys/class/dmi/id/product_uuid").Trim()
        End Try
    End Function

End Class

Public Class SWbemObject
    Public ReadOnly Properties_ As New Dictionary(Of String, SWbemProperty)
End Class

Public Class SWbemProperty
    Public Value As String
End Class
