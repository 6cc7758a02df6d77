Imports System.IO

Public Class ResponseFileTests

    ' The placeholders that Button3_Click_1 decrypts with
    Private Const SecretKey As String = "REPLACE_WITH_32_CHAR_SECRET_KEY!"
    Private Const SecretIV As String = "REPLACE_WITH_32_CHAR_SECRET_IV!!"
    ''' <summary>
    ''' Each test instance creates its own random folder, so the files of different tests do not
    ''' collide.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ''' <summary>
    ''' Values are read in the order key, CPU, MAC, BIOS, disk at indexes 0 to 4, so fewer than five
    ''' throw.
    ''' </summary>
    Private Function WriteActivationData(ByVal fileName As String, ByVal ParamArray keyCpuMacBiosDisk() As String) As String
        Dim file As String = Path.Combine(folder, fileName)
        Dim data As New XElement("ActivationData", New XElement("Name", "Ann Lee"), New XElement("Email", "ann@example.org"),
            New XElement("Key", keyCpuMacBiosDisk(0)), New XElement("CpuID", keyCpuMacBiosDisk(1)), New XElement("MacID", keyCpuMacBiosDisk(2)),
            New XElement("BiosID", keyCpuMacBiosDisk(3)), New XElement("DiskID", keyCpuMacBiosDisk(4)))
        data.Save(file)
        Return file
    End Function

    <Fact>
    Public Sub AResponseForAnotherMachineIsRefusedAndNothingIsStored()
        Using wizard As New Wizard("DL")
            ' Uses the wizard's own EncryptRJ256 with the same key and IV, so the values read back
            ' as written.
            Dim encrypt As Func(Of String, String) = Function(text) wizard.Window.EncryptRJ256(SecretKey, SecretIV, text)
            ' These ids are chosen not to match this machine, so the comparison of ids has to
            ' refuse.
            wizard.FileAnswer = WriteActivationData("Activation_Response.xml", encrypt("KEY01"), encrypt("other-cpu"), encrypt("00:11:22:33:44:55"), encrypt("other-bios"), encrypt("0"))
            wizard.ClickLink("LinkLabel3")
            ' Button9 opens the open dialog, which the timer answers with FileAnswer.
            wizard.Click("Button9")
            ' The chosen path must land in the response text box that Button3 then reads.
            Assert.Equal(wizard.FileAnswer, wizard.Find(Of TextBox)("ACResponseFileTbox").Text)

            ' Button3 must show this one message and nothing else.
            Assert.Equal({"This Serial Key is not valid for this system"}, wizard.Click("Button3"))
        End Using
        ' Checked after the window is disposed: an empty result means the refusal stored no serial
        ' key.
        Assert.Equal("", GetSetting("LanroVex", "DL", "SKey"))
    End Sub

    ''' <summary>
    ''' One row per check: an empty path, an extension other than xml, the request file's own name,
    ''' and an xml file with another name.
    ''' </summary>
    <Theory>
    <InlineData("", "Please Enter the path of Activation Response File. Or Click Browse button to locate it")>
    <InlineData("response.txt", "The Activation Response File should be an XML file. Please enter a valid FileName")>
    <InlineData("Activation_Request.xml", "Please open Activation Response File and not Activation Request File")>
    <InlineData("my_request.xml", "This does not seem to be an Activation Response File." & vbCrLf & "Please open Activation Response File and not Activation Request File")>
    Public Sub ActivateRefusesWhatIsNotAResponseFile(ByVal fileName As String, ByVal message As String)
        Dim file As String = ""
        ' An empty name leaves the path empty and writes nothing; other names get a file whose
        ' values are not encrypted.
        If fileName <> "" Then file = WriteActivationData(fileName, OfflineActivationTests.Key, "cpu", "mac", "bios", "disk")
        Using wizard As New Wizard("DL")
            wizard.ClickLink("LinkLabel3")
            ' The path is typed straight into the box, so no dialog has to be answered.
            wizard.Fill("ACResponseFileTbox", file)
            Assert.Equal({message}, wizard.Click("Button3"))
        End Using
    End Sub

End Class
