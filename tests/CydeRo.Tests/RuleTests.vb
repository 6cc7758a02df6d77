''' <summary>
''' Checks two form helpers and the machine ids. CountChars must give 3 hyphens for the test key and
''' 0 for empty or Nothing, GetExt must give xml despite a dotted folder and empty without an
''' extension, and two MachineID objects must read the same four non-empty ids.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub CountCharsAndGetExt()
        Using form As New CydeRo.SkeyValidation
            Assert.Equal(3, form.CountChars("ABCDE-FGHIJ-KLMNO-PQRST", "-"))
            Assert.Equal(0, form.CountChars("", "-"))
            Assert.Equal(0, form.CountChars(Nothing, "-"))
            Assert.Equal("xml", form.GetExt("/tmp/a.b/Activation_Response.xml"))
            Assert.Equal("", form.GetExt("/tmp/response"))
        End Using
    End Sub

    <Fact>
    Public Sub MachineIdsAreSetAndStable()
        Dim first As New CydeRo.MachineID, second As New CydeRo.MachineID
        Dim firstIds() As String = {first.GetCPUID(), first.GetMacID(), first.GetBiosID(), first.GetDiskID()}
        Assert.DoesNotContain("", firstIds)
        Assert.Equal(firstIds, {second.GetCPUID(), second.GetMacID(), second.GetBiosID(), second.GetDiskID()})
    End Sub

End Class
