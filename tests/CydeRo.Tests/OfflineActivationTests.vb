Imports System.IO
Imports System.Xml

''' <summary>
''' Tests the offline page, which writes the request as XML to the path picked in the save dialog.
''' </summary>
Public Class OfflineActivationTests

    ''' <summary>
    ''' Four five-letter groups joined by three hyphens pass every key check; the online and
    ''' response tests reuse it.
    ''' </summary>
    Public Const Key As String = "ABCDE-FGHIJ-KLMNO-PQRST"
    ''' <summary>
    ''' xUnit makes a new instance per test, so each test gets its own random folder that does not
    ''' exist yet.
    ''' </summary>
    Private ReadOnly requestFile As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "Activation_Request.xml")

    Private Function Save(ByVal name As String, ByVal email As String, ByVal serialKey As String) As List(Of String)
        ' The save dialog is answered with a path inside the folder, so the folder must exist
        ' first.
        Directory.CreateDirectory(Path.GetDirectoryName(requestFile))
        Using wizard As New Wizard("DL")
            wizard.ClickLink("LinkLabel2")
            wizard.Fill("CNameTbox", name, "CEmailTbox", email, "SKeyTBox1", serialKey)
            ' The Wizard timer types this path into the save dialog while Button7 runs.
            wizard.FileAnswer = requestFile
            Return wizard.Click("Button7")
        End Using
    End Function

    <Fact>
    Public Sub SaveWritesTheRequestWithThisMachinesIds()
        Dim messages As List(Of String) = Save("Ann Lee", "ann@example.org", Key)

        ' Exactly one message box must appear, and it must have this text.
        Assert.Equal({"File Saved Successfully." & vbCrLf & "Please email this file to support@vendor.example to get activation code"}, messages)
        Dim request As New XmlDocument
        request.Load(requestFile)
        ' The expected ids come from MachineID itself, so the test holds on any machine.
        Dim machine As New CydeRo.MachineID
        Dim expected As New Dictionary(Of String, String) From {
            {"Name", "Ann Lee"}, {"Email", "ann@example.org"}, {"Key", Key},
            {"CpuID", machine.GetCPUID()}, {"MacID", machine.GetMacID()}, {"BiosID", machine.GetBiosID()}, {"DiskID", machine.GetDiskID()}}
        For Each field As KeyValuePair(Of String, String) In expected
            ' Each field is a child of the ActivationData root; a missing element makes
            ' SelectSingleNode return Nothing and the test fail.
            Assert.Equal(field.Value, request.SelectSingleNode("/ActivationData/" & field.Key).InnerText)
        Next
    End Sub

    ' One case of each check that the Save and Activate Now handlers make before they go on
    Public Shared ReadOnly KeyChecks As Object()() = {
        New Object() {"", "ann@example.org", Key, "Please Enter Name"},
        New Object() {"Ann Lee", "", Key, "Please Enter Email"},
        New Object() {"Ann Lee", "ann@example.org", "", "Please enter the Serial Key you have received in Order Confirmation page." & vbCrLf & vbCrLf & "Serial Key can also be found in the Order Confirmation email"},
        New Object() {"Ann Lee", "ann@example.org", "ABCDE-FGHIJ-KLMNO-PQRS", "Invalid Key"},
        New Object() {"Ann Lee", "ann@example.org", "ABCDEFGHIJKLMNOPQRSTUVW", "Please copy and paste the Serial Key as it is with hyphens"},
        New Object() {"Ann Lee", "ann@example.org", "ABCDE-FGHIJKLMNO-PQRSTU", "Invalid Key"}}

    ''' <summary>
    ''' Runs once per KeyChecks row: the fourth key has 22 characters, the fifth 23 with no hyphens,
    ''' the sixth 23 with only two hyphens.
    ''' </summary>
    <Theory>
    <MemberData(NameOf(KeyChecks))>
    Public Sub EachCheckShowsItsMessageAndWritesNoFile(ByVal name As String, ByVal email As String, ByVal serialKey As String, ByVal message As String)
        Assert.Equal({message}, Save(name, email, serialKey))
        ' Because the folder is never created before this point in a refused case, any file here
        ' could only come from the handler going on past its check.
        Assert.False(File.Exists(requestFile))
    End Sub

End Class
