Imports System.Security.Cryptography
Imports System.IO

Public Class SkeyValidation
    Public CName, CEmail As String
    Private ColVar As Integer = 125

    Public AppName As String = ""

    Private Sub SkeyValidation_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Form can only stay open for the two accepted application codes; the check ignores case,
        ' so an empty AppName (no command-line argument and none set by the caller) closes the
        ' form as soon as it is activated.
        If UCase(AppName) <> "DL" And UCase(AppName) <> "FDL" Then
            Me.Close()
        End If
    End Sub

    Private Sub SkeyValidation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Moving the tab control up and left pushes its tab header strip outside the visible area,
        ' so pages are switched only by the links and back buttons below.
        TabControl1.Top = -23
        TabControl1.Left = -5
        ' Load runs before the first Activated event, so the command-line value is in place before
        ' the gate above checks it; with no arguments AppName keeps whatever the caller assigned.
        If My.Application.CommandLineArgs.Count > 0 Then
            AppName = My.Application.CommandLineArgs(0)
        End If
        TabControl1.TabPages("ActivationMainPage").Show()


    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If CustNameTbox.Text = Nothing Then
            MsgBox("Please Enter your name.")
            CustNameTbox.Focus()
            Exit Sub
        End If
        If CustEmailTbox.Text = Nothing Then
            MsgBox("Please Enter your Email.")
            CustEmailTbox.Focus()
            Exit Sub
        End If
        CName = CustNameTbox.Text
        CEmail = CustEmailTbox.Text
        Me.Close()

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        TabControl1.TabPages("ActivationMainPage").Hide()
        TabControl1.TabPages("OnlineActivationPage").Show()
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        TabControl1.TabPages("ActivationMainPage").Hide()
        TabControl1.TabPages("OfflineActivationPage").Show()
    End Sub

    Private Sub LinkLabel3_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
        TabControl1.TabPages("ActivationMainPage").Hide()
        TabControl1.TabPages("EnterActivationCodePage").Show()
    End Sub

    ''' <summary>
    ''' Resetting DialogResult to None keeps a modally shown form open when the button itself
    ''' carries a dialog result.
    ''' </summary>
    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        TabControl1.TabPages("OnlineActivationpage").Hide()
        TabControl1.TabPages("ActivationMainPage").Show()
        Me.DialogResult = Windows.Forms.DialogResult.None

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TabControl1.TabPages("OfflineActivationpage").Hide()
        TabControl1.TabPages("ActivationMainPage").Show()


    End Sub

    Private Sub Label21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label21.Click

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        TabControl1.TabPages("OfflineActivationpage").Hide()
        TabControl1.TabPages("ActivationMainPage").Show()
    End Sub

    Private Sub CNCLButt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CNCLButt.Click
        Me.Close()
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        TabControl1.TabPages("EnterActivationCodePage").Hide()
        TabControl1.TabPages("ActivationMainPage").Show()
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub

    ''' <summary>
    ''' Online activation: trim and validate the inputs, confirm connectivity, then post the key and
    ''' hardware identifiers to the server and store the key only when the server answers exactly
    ''' "Activate Key".
    ''' </summary>
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim s As String
        ' Trimming writes back into the textbox, so the later checks and the value sent to the
        ' server all use the trimmed key.
        If SkeyTBox.Text IsNot Nothing Then
            SkeyTBox.Text = Trim(SkeyTBox.Text)
        End If
        If CustNameTbox.Text = Nothing Then
            MsgBox("Please Enter Name")
            CustNameTbox.Focus()
            ' Each failed check resets DialogResult so a modally shown form stays open for
            ' correction.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        If CustEmailTbox.Text = Nothing Then
            MsgBox("Please Enter Email")
            CustEmailTbox.Focus()
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        If SkeyTBox.Text = Nothing Then

            MsgBox("Please enter the Serial Key you have received in Order Confirmation page." & vbCrLf & vbCrLf & "Serial Key can also be found in the Order Confirmation email", MsgBoxStyle.Exclamation)

            Me.DialogResult = Windows.Forms.DialogResult.None

            Exit Sub
        End If
        ' Key shape check, for example four five-character groups joined by three hyphens give 20
        ' + 3 = 23 characters; a 23-character key with no hyphen is reported separately so the
        ' user is asked to paste it unchanged.
        If Len(Trim(SkeyTBox.Text)) <> 23 Then
            MsgBox("Invalid Key")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        If InStr(SkeyTBox.Text, "-") = 0 Then
            MsgBox("Please copy and paste the Serial Key as it is with hyphens")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        ' Exactly three hyphens are required; "AAAAA-BBBBB-CCCCC-DDDDD" passes, while a
        ' 23-character key with two or four hyphens fails here.
        If CountChars(SkeyTBox.Text, "-") <> 3 Then
            MsgBox("Invalid Key")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        ' Two connectivity steps run in order: first whether any network adapter is up, then
        ' whether the configured validation host answers a ping.
        If My.Computer.Network.IsAvailable = False Then
            MsgBox("Unable to connect to Internet. Please check your internet connection")

            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        If Not HaveInternetConnection() Then
            MsgBox("Not able to connect to Online Server. Please check your Internet Connection or try after sometime")

            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        Try
            Me.Cursor = Cursors.WaitCursor
            s = DoOnlineValidation()
            ' Any reply other than the exact string "Activate Key", including the "ERROR" returned
            ' by PHP on failure, is shown to the user and nothing is saved.
            If s = "Activate Key" Then
                Me.Cursor = Cursors.Default
                ' SaveSetting stores the key in the per-user registry area Visual Basic keeps for
                ' program settings, using AppName as the section, so each accepted application
                ' code keeps its own key.
                SaveSetting("LanroVex", AppName, "SKey", SkeyTBox.Text)
            Else
                Me.Cursor = Cursors.Default
                MsgBox("Not able to Register Product:" & vbCrLf & s)
                Exit Sub
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox("Unable to register key." & ex.Message & vbCrLf & vbCrLf & "Please try registering the product by starting Data Loader with Administrative Privileges. Otherwise please contact Data Loader Support", MsgBoxStyle.Critical, "Error")
            Exit Sub
        End Try


        Me.Cursor = Cursors.Default
        MsgBox("Data Loader Successfully Registered." & vbCrLf & vbCrLf & "Please restart Data Loader")
        ' Restart relaunches the application so the newly saved key is read from the start.
        Application.Restart()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Sends data as a form-encoded request body with the given method and returns the whole
    ''' response body as text; callers must treat the literal "ERROR" as failure because every
    ''' exception is reported to the user and turned into that value.
    ''' </summary>
    Function PHP(ByVal url As String, ByVal method As String, ByVal data As String) As String
        ' Function is designed for communicating with PHP scripts in the background

        Try

            ' Preparing the variables
            Dim ws As System.Net.WebRequest = _
              System.Net.WebRequest.Create(url)
            ws.Method = method
            Dim d As String = data
            Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes(d)
            ws.ContentType = "application/x-www-form-urlencoded"
            ' ContentLength is the UTF-8 byte count, not the character count, so multi-byte
            ' characters in data are measured correctly.
            ws.ContentLength = b.Length

            ' Post the data
            Dim os As System.IO.Stream = ws.GetRequestStream()
            os.Write(b, 0, b.Length)
            os.Close()

            ' Collect the response
            Dim wr As System.Net.WebResponse = ws.GetResponse()
            os = wr.GetResponseStream()
            Dim sr As New System.IO.StreamReader(os)
            Dim res As String = sr.ReadToEnd
            sr.Close()
            os.Close()
            wr.Close()

            ' Delivers the variable res back to the parent script
            Return res


        Catch ex As Exception

            ' Alerts the user of an error
            Dim s As String = ErrorToString()
            ' ErrorToString returns the message of the error caught here; the invalid-URI message
            ' is matched exactly to give a friendlier hint, and every other message is shown as
            ' is.
            If s = "Invalid URI: The format of the URI could not be determined." Then
                MsgBox("ERROR! Must have HTTP:// before the URL.")
            Else
                MsgBox(s)

            End If
            PHP = "ERROR"
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Collects the four hardware identifiers for this machine, builds the request body and posts
    ''' it to the URL held in the KeyValidationUrl app setting, returning the server's raw reply.
    ''' </summary>
    Function DoOnlineValidation() As String
        Dim cpuidX As String
        Dim biosidX As String
        Dim diskidX As String
        Dim macidX As String
        Dim skey As String
        Dim connstr1, s As String
        Dim mchineX As MachineID = New MachineID
        cpuidX = mchineX.GetCPUID
        macidX = mchineX.GetMacID()
        biosidX = mchineX.GetBiosID()
        diskidX = mchineX.GetDiskID()
        skey = SkeyTBox.Text

        Dim usr, pwd As String
        usr = "YOUR_SERVICE_USER"
        pwd = "YOUR_SERVICE_PASSWORD"

        ' Only name and email are percent-escaped; the hardware identifiers, service credentials
        ' and key are appended as they are, so any "&" or "=" inside them would split the field.
        connstr1 = "custname=" & Uri.EscapeDataString(CustNameTbox.Text) & "&"
        connstr1 = connstr1 & "custemail=" & Uri.EscapeDataString(CustEmailTbox.Text) & "&"
        connstr1 = connstr1 & "cpuid=" & cpuidX & "&"
        connstr1 = connstr1 & "macid=" & macidX & "&"
        connstr1 = connstr1 & "biosid=" & biosidX & "&"
        connstr1 = connstr1 & "diskid=" & diskidX & "&"
        connstr1 = connstr1 & "UsrName=" & usr & "&"
        connstr1 = connstr1 & "UsrPwd=" & pwd & "&"
        connstr1 = connstr1 & "skey=" & skey
        ' A missing KeyValidationUrl setting yields Nothing, which makes the request creation
        ' throw inside PHP and comes back as "ERROR".
        s = PHP(System.Configuration.ConfigurationManager.AppSettings("KeyValidationUrl"), "POST", connstr1)
        ' Both branches return s, so the caller receives the server reply unchanged.
        If s = "Activate Key" Then
            Return "Activate Key"
        Else
            Return s
        End If

    End Function

    ''' <summary>
    ''' Counts occurrences of a one-character string by walking 1-based positions with Mid; for
    ''' example "AB-CD-EF-GH" with "-" gives 3, and Nothing or an empty string gives 0.
    ''' </summary>
    Function CountChars(ByVal Str As String, ByVal SeekChr As String) As Integer
        Dim n As Integer = 0
        If String.IsNullOrEmpty(Str) Or Len(Str) = 0 Then Return 0
        For i As Integer = 1 To Len(Str)
            If Mid(Str, i, 1) = SeekChr Then
                n = n + 1
            End If
        Next
        Return n
    End Function

    Private Sub OfflineActivationPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OfflineActivationPage.Click

    End Sub

    Private Sub OfflineActivationPage_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles OfflineActivationPage.Enter

    End Sub

    ''' <summary>
    ''' Offline request: runs the same name, email and key checks as online activation, then writes
    ''' an XML request file holding the user details, the key and this machine's identifiers for
    ''' sending to support.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click

        ' Any runtime error, such as an unwritable path, jumps to the err label; labels are not
        ' case-sensitive in Visual Basic, so Err here names the same label.
        On Error GoTo Err
        If SKeyTBox1.Text IsNot Nothing Then
            SKeyTBox1.Text = Trim(SKeyTBox1.Text)
        End If
        If CNameTbox.Text = Nothing Then
            MsgBox("Please Enter Name")
            CNameTbox.Focus()
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        If CEmailTbox.Text = Nothing Then
            MsgBox("Please Enter Email")
            CEmailTbox.Focus()
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        If SKeyTBox1.Text = Nothing Then

            MsgBox("Please enter the Serial Key you have received in Order Confirmation page." & vbCrLf & vbCrLf & "Serial Key can also be found in the Order Confirmation email", MsgBoxStyle.Exclamation)

            Me.DialogResult = Windows.Forms.DialogResult.None

            Exit Sub
        End If
        ' Same 23-character and three-hyphen rules as online activation, so a key accepted here
        ' would also pass there.
        If Len(Trim(SKeyTBox1.Text)) <> 23 Then
            MsgBox("Invalid Key")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        If InStr(SKeyTBox1.Text, "-") = 0 Then
            MsgBox("Please copy and paste the Serial Key as it is with hyphens")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        If CountChars(SKeyTBox1.Text, "-") <> 3 Then
            MsgBox("Invalid Key")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        SaveFileDialog1.FileName = "Activation_Request.xml"
        SaveFileDialog1.Filter = "XML File(*.xml)|*.xml"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then


            Dim cpuidX As String
            Dim biosidX As String
            Dim diskidX As String
            Dim macidX As String
            Dim mchineX As MachineID = New MachineID
            cpuidX = mchineX.GetCPUID
            macidX = mchineX.GetMacID()
            biosidX = mchineX.GetBiosID()
            diskidX = mchineX.GetDiskID()
            Dim fname As String = SaveFileDialog1.FileName
            ' Values are written as plain text; the response file read in Button3_Click_1 has the
            ' same element names, and a Key that still has three hyphens is how that handler
            ' recognises an unprocessed request file.
            Dim writer As New System.Xml.XmlTextWriter(fname, System.Text.Encoding.UTF8)

            ' Passing True writes standalone="yes" into the XML declaration.
            writer.WriteStartDocument(True)

            writer.Formatting = System.Xml.Formatting.Indented
            writer.Indentation = 2

            ' Write the root element.
            writer.WriteStartElement("ActivationData")

            writer.WriteStartElement("Name")
            writer.WriteString(Me.CNameTbox.Text)
            writer.WriteEndElement()

            writer.WriteStartElement("Email")
            writer.WriteString(Me.CEmailTbox.Text)
            writer.WriteEndElement()

            writer.WriteStartElement("Key")
            writer.WriteString(Me.SKeyTBox1.Text)
            writer.WriteEndElement()




            writer.WriteStartElement("CpuID")
            writer.WriteString(cpuidX)
            writer.WriteEndElement()

            writer.WriteStartElement("MacID")
            writer.WriteString(macidX)
            writer.WriteEndElement()

            writer.WriteStartElement("BiosID")
            writer.WriteString(biosidX)
            writer.WriteEndElement()

            writer.WriteStartElement("DiskID")
            writer.WriteString(diskidX)
            writer.WriteEndElement()


            ' Closes the ActivationData root opened above; the child elements are written strictly
            ' in the order Name, Email, Key, CpuID, MacID, BiosID, DiskID.
            writer.WriteEndElement()

            writer.WriteEndDocument()
            writer.Close()
            MsgBox("File Saved Successfully." & vbCrLf & "Please email this file to support@vendor.example to get activation code")

        End If

        ' Exit Sub stops normal completion from falling through into the error handler.
        Exit Sub
err:

        MsgBox("Error in Saving Activation Request File" & vbCrLf & Err.Description)

    End Sub

    ''' <summary>
    ''' Only fills the path textbox; the file is opened and checked later in Button3_Click_1.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        OpenFileDialog1.Filter = "Activation Response File *.xml|*.xml"
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ACResponseFileTbox.Text = OpenFileDialog1.FileName
        End If

    End Sub

    ''' <summary>
    ''' Reverses EncryptRJ256: Base64-decodes the text and runs it through Rijndael with 256-bit
    ''' blocks and key, CBC mode and zero padding, returning the result as ASCII text.
    ''' </summary>
    Function DecryptRJ256(ByVal prm_key As String, _
                               ByVal prm_iv As String, _
                               ByVal prm_text_to_decrypt As String)
        Dim myRijndael As New RijndaelManaged
        Dim plainText() As Byte
        Dim bytesRead As Int32
        Dim encryptedMsg() As Byte
        myRijndael.Padding = PaddingMode.Zeros
        myRijndael.Mode = CipherMode.CBC
        myRijndael.KeySize = 256
        myRijndael.BlockSize = 256

        Dim key() As Byte
        Dim IV() As Byte

        ' Key and IV come straight from the ASCII bytes of the strings, so each must be exactly 32
        ' ASCII characters to match the 256-bit sizes set above, otherwise creating the transform
        ' throws.
        key = System.Text.ASCIIEncoding.ASCII.GetBytes(prm_key)
        IV = System.Text.ASCIIEncoding.ASCII.GetBytes(prm_iv)
        Dim decryptor As ICryptoTransform = myRijndael.CreateDecryptor(key, IV)

        encryptedMsg = System.Convert.FromBase64String(prm_text_to_decrypt)
        ' ReDim takes an upper index, so the buffer holds one more byte than the ciphertext; a
        ' single Read call fills it.
        ReDim plainText(encryptedMsg.Length)
        Dim msDecrypt As New MemoryStream(encryptedMsg)

        Dim csDecrypt As New CryptoStream( _
                                msDecrypt, _
                                decryptor, _
                                CryptoStreamMode.Read)

        bytesRead = csDecrypt.Read(plainText, 0, plainText.Length)
        Return System.Text.ASCIIEncoding.ASCII.GetString(plainText)
    End Function

    ''' <summary>
    ''' Encrypts ASCII text with the same Rijndael settings as DecryptRJ256 and returns Base64; zero
    ''' padding extends the input to a multiple of 32 bytes, for example 40 bytes become 64 before
    ''' encoding.
    ''' </summary>
    Public Function EncryptRJ256(ByVal prm_key As String, ByVal prm_iv As String, ByVal prm_text_to_encrypt As String) As String
        Dim sToEncrypt As String = prm_text_to_encrypt

        Dim myRijndael As New RijndaelManaged()
        myRijndael.Padding = PaddingMode.Zeros
        myRijndael.Mode = CipherMode.CBC
        myRijndael.KeySize = 256
        myRijndael.BlockSize = 256

        Dim key() As Byte
        Dim IV() As Byte

        key = System.Text.ASCIIEncoding.ASCII.GetBytes(prm_key)
        IV = System.Text.ASCIIEncoding.ASCII.GetBytes(prm_iv)

        Dim encryptor As ICryptoTransform = myRijndael.CreateEncryptor(key, IV)

        Dim msEncrypt As New IO.MemoryStream()
        Dim csEncrypt As New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)

        Dim toEncrypt() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes(sToEncrypt)

        csEncrypt.Write(toEncrypt, 0, toEncrypt.Length)
        ' FlushFinalBlock writes the padded last block; reading the memory stream before it would
        ' leave the final block out.
        csEncrypt.FlushFinalBlock()

        Dim encrypted() As Byte = msEncrypt.ToArray()

        Return (System.Convert.ToBase64String(encrypted))
    End Function

    ''' <summary>
    ''' Offline completion: loads the response file, decrypts its hardware identifiers and key,
    ''' compares them with this machine and stores the key when enough identifiers match.
    ''' </summary>
    Private Sub Button3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        On Error GoTo err

        If ACResponseFileTbox.Text = Nothing Then
            MsgBox("Please Enter the path of Activation Response File. Or Click Browse button to locate it")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        ' GetExt returns the text after the last dot, so "reply.XML" passes and a name without a
        ' dot gives "" and is rejected.
        If UCase(Me.GetExt(ACResponseFileTbox.Text)) <> "XML" Then
            MsgBox("The Activation Response File should be an XML file. Please enter a valid FileName")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        ' InStr here is case-sensitive, so only the exact default request file name is caught; a
        ' renamed request file is caught later by the hyphen check on the Key field.
        If InStr(ACResponseFileTbox.Text, "Activation_Request.xml") > 0 Then
            MsgBox("Please open Activation Response File and not Activation Request File")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If


        Dim xmlCategories As New Xml.XmlDocument
        ' With XmlResolver set to Nothing, external DTDs and entities in the loaded file are not
        ' fetched.
        xmlCategories.XmlResolver = Nothing
        Dim path As String = ACResponseFileTbox.Text

        ' These locals share names with the form's public CName and CEmail fields and hide them
        ' inside this handler, so the fields are not changed here.
        Dim CName, CEmail, CpuId, MacId, BiosId, SKey, DiskId As String
        Dim CpuId1, MacId1, BiosId1, DiskId1, SKey1 As String
        Dim matching As Integer

        xmlCategories.Load(path)
        Dim nodes As Xml.XmlNodeList = xmlCategories.DocumentElement.SelectNodes("/ActivationData")
        Dim n As Xml.XmlNode
        CName = ""
        CEmail = ""
        SKey1 = ""
        CpuId = ""
        MacId = ""
        BiosId = ""
        DiskId = ""

        ' If several ActivationData nodes match, the values of the last one win; a missing child
        ' element makes SelectSingleNode return Nothing, and the resulting exception goes to the
        ' err handler.
        For Each n In nodes
            CName = n.SelectSingleNode("Name").InnerText
            CEmail = n.SelectSingleNode("Email").InnerText
            CpuId = n.SelectSingleNode("CpuID").InnerText
            MacId = n.SelectSingleNode("MacID").InnerText
            BiosId = n.SelectSingleNode("BiosID").InnerText
            DiskId = n.SelectSingleNode("DiskID").InnerText
            SKey1 = n.SelectSingleNode("Key").InnerText

        Next

        ' An encrypted Key does not keep the three-hyphen shape of a plain serial key, so finding
        ' it means the user picked a request file instead of a response.
        If CountChars(SKey1, "-") = 3 Then
            MsgBox("This does not seem to be an Activation Response File." & vbCrLf & "Please open Activation Response File and not Activation Request File")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        Dim myKey, myIV As String
        myKey = "REPLACE_WITH_32_CHAR_SECRET_KEY!"
        myIV = "REPLACE_WITH_32_CHAR_SECRET_IV!!"

        ' Every field is decrypted with the same fixed key and IV, so the file must have been
        ' produced with the matching EncryptRJ256 settings.
        CpuId1 = DecryptRJ256(myKey, myIV, CpuId)
        MacId1 = DecryptRJ256(myKey, myIV, MacId)
        BiosId1 = DecryptRJ256(myKey, myIV, BiosId)
        DiskId1 = DecryptRJ256(myKey, myIV, DiskId)
        SKey = DecryptRJ256(myKey, myIV, SKey1)

        Dim CpuIdX As String
        Dim MacIdX As String
        Dim BiosIdX As String
        Dim DiskIdX As String

        Dim mchine2 As MachineID = New MachineID
        CpuIdX = mchine2.GetCPUID
        MacIdX = mchine2.GetMacID()
        BiosIdX = mchine2.GetBiosID()
        DiskIdX = mchine2.GetDiskID()


        ' Counts exact, case-sensitive matches between decrypted and current identifiers; at least
        ' two of four are needed, so for example a replaced network card (MAC differs, CPU, BIOS
        ' and disk match) gives 3 and is accepted.
        matching = 0
        If String.Compare(CpuId1, CpuIdX) = 0 Then
            matching = matching + 1
        End If
        If String.Compare(MacId1, MacIdX) = 0 Then
            matching = matching + 1
        End If
        If String.Compare(BiosId1, BiosIdX) = 0 Then
            matching = matching + 1
        End If
        If String.Compare(DiskId1, DiskIdX) = 0 Then
            matching = matching + 1
        End If
        If matching >= 2 Then
            Me.Cursor = Cursors.Default
            ' The decrypted key, not the encrypted file value, is stored under the same section as
            ' online activation.
            SaveSetting("LanroVex", AppName, "SKey", SKey)
            MsgBox("Successfully Activated. Please Restart Data Loader")
            Application.Restart()
            Exit Sub

        Else

            MsgBox("This Serial Key is not valid for this system")
            Exit Sub
        End If
        Exit Sub
err:
        MsgBox("Error in Registering" & vbCrLf & Err.Description & vbCrLf & "Please Contact Data Loader Support")

    End Sub
    ''' <summary>
    ''' Shows the shared hint label just above the focused box; the matching LostFocus handler hides
    ''' it again.
    ''' </summary>
    Private Sub CustNameTbox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CustNameTbox.GotFocus
        DoLabelBlink("Please Enter Yourname or Company Name to register", CustNameTbox.Top - 2)
    End Sub

    Private Sub CustNameTbox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CustNameTbox.LostFocus
        Label27.Visible = False
    End Sub

    Private Sub SkeyTBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SkeyTBox.GotFocus
        DoLabelBlink("Enter the Product Key you have received in Order Confirmation Page / Email", SkeyTBox.Top - 2)
    End Sub

    Private Sub SkeyTBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SkeyTBox.LostFocus
        Label27.Visible = False
    End Sub

    Private Sub CustEmailTbox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CustEmailTbox.GotFocus
        DoLabelBlink("Enter the email to register", CustEmailTbox.Top - 2)
    End Sub

    Private Sub CustEmailTbox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CustEmailTbox.LostFocus

        Label27.Visible = False
    End Sub

    ''' <summary>
    ''' One label serves all hints; each call replaces its text and position, so only the latest
    ''' hint is visible.
    ''' </summary>
    Private Sub DoLabelBlink(ByVal LText As String, ByVal TopPos As Integer)

        Label27.Text = LText
        Label27.Top = TopPos
        Label27.Visible = True
    End Sub

    ''' <summary>
    ''' Pings the host part of the configured KeyValidationUrl; a missing or malformed setting, an
    ''' unknown host or a failed ping all return False, and hosts that ignore ping also count as
    ''' unreachable.
    ''' </summary>
    Function HaveInternetConnection() As Boolean
        Try
            Return My.Computer.Network.Ping(New Uri(System.Configuration.ConfigurationManager.AppSettings("KeyValidationUrl")).Host)
        Catch
            Return False
        End Try

    End Function

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        TabControl1.TabPages("OfflineActivationPage").Hide()
        TabControl1.TabPages("ActivationMainPage").Show()
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub

    ''' <summary>
    ''' Finds the position of the last dot and returns everything after it; for "report.v2.xml" the
    ''' last dot is at 10, so Mid takes 13 - 10 = 3 characters from 11 and returns "xml".
    ''' </summary>
    Function GetExt(ByVal FName As String) As String
        Dim i As Short, p As Short
        For i = 1 To Len(FName)
            If Mid(FName, i, 1) = "." Then
                p = i
            End If
        Next

        If p > 0 Then
            ' A trailing dot gives length 0 here, so "name." returns an empty extension.
            GetExt = Mid(FName, p + 1, Len(FName) - p)
        Else
            GetExt = ""
        End If
    End Function


End Class
