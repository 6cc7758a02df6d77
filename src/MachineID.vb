''' <summary>
''' Reads four hardware ids of the local machine through WMI: the processor id, the MAC address of
''' an IP-enabled adapter, the BIOS serial number and the volume serial of the system drive. Each
''' getter hands a property, a class and an optional WHERE clause to QueryWmi, which joins them into
''' one query on root\cimv2 and returns the first result trimmed, or an empty string when nothing
''' matches.
''' </summary>
Public Class MachineID

    Public Function GetCPUID() As String
        Return QueryWmi("ProcessorId", "Win32_Processor", "")
    End Function

    Public Function GetMacID() As String
        Return QueryWmi("MACAddress", "Win32_NetworkAdapterConfiguration", " WHERE IPEnabled = True")
    End Function

    Public Function GetBiosID() As String
        Return QueryWmi("SerialNumber", "Win32_BIOS", "")
    End Function

    Public Function GetDiskID() As String
        ' The clause takes SystemDrive as it stands, so C: gives WHERE DeviceID = 'C:' and only
        ' that volume is matched.
        Return QueryWmi("VolumeSerialNumber", "Win32_LogicalDisk", " WHERE DeviceID = '" & Environment.GetEnvironmentVariable("SystemDrive") & "'")
    End Function

    ' Returns the first value of one WMI property, read late-bound through the scripting service
    Private Function QueryWmi(ByVal propertyName As String, ByVal className As String, ByVal condition As String) As String
        Dim locator As Object = CreateObject("WbemScripting.SWbemLocator")
        Dim service As Object = locator.ConnectServer(".", "root\cimv2")
        ' Each condition starts with its own space, so an empty one leaves a plain SELECT ... FROM
        ' query.
        For Each item As Object In service.ExecQuery("SELECT " & propertyName & " FROM " & className & condition)
            ' Returning inside the loop makes only the first instance count, and Convert.ToString
            ' turns a null value into an empty string.
            Return Convert.ToString(item.Properties_.Item(propertyName).Value).Trim()
        Next
        Return ""
    End Function

End Class
