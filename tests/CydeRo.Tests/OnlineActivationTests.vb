Imports System.Diagnostics

' App.config points the setting at port 28461 on this machine
Public Class OnlineActivationTests

    ''' <summary>
    ''' Fills the online page, clicks Activate Now and returns the text of every message box shown
    ''' meanwhile.
    ''' </summary>
    Private Shared Function ActivateNow(ByVal name As String, ByVal email As String, ByVal serialKey As String) As List(Of String)
        Using wizard As New Wizard("DL")
            wizard.ClickLink("LinkLabel1")
            wizard.Fill("CustNameTbox", name, "CustEmailTbox", email, "SkeyTBox", serialKey)
            Return wizard.Click("Button1")
        End Using
    End Function

    <Fact>
    Public Sub TheServersRefusalIsShownAndNothingIsStored()
        ' Output is redirected so the test can read the server's first line.
        Dim server As Process = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenceServer.exe") & """ 28461") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            ' ReadLine blocks until that line appears, so the post cannot come before the listener
            ' has started.
            server.StandardOutput.ReadLine() ' it says when it listens
            ' The server echoes the posted skey and custemail fields, so this text shows that the
            ' wizard posted both values and put its own prefix before the reply.
            Assert.Equal({"Not able to Register Product:" & vbCrLf & "Serial Key " & OfflineActivationTests.Key & " is not registered for e-mail ann@example.org"},
                         ActivateNow("Ann Lee", "ann@example.org", OfflineActivationTests.Key))
        Finally
            ' This runs even when the assertion fails, so the port is free again for the next
            ' test.
            server.Kill()
            server.WaitForExit()
        End Try
        ' GetSetting gives an empty string when nothing is stored, so this shows the refusal
        ' stored no key.
        Assert.Equal("", GetSetting("LanroVex", "DL", "SKey"))
    End Sub

    ' Nothing listens on the port: a post would show its error beside the check's message
    <Theory>
    <MemberData(NameOf(OfflineActivationTests.KeyChecks), MemberType:=GetType(OfflineActivationTests))>
    Public Sub EachCheckShowsItsMessageAndPostsNothing(ByVal name As String, ByVal email As String, ByVal serialKey As String, ByVal message As String)
        Assert.Equal({message}, ActivateNow(name, email, serialKey))
    End Sub

    ''' <summary>
    ''' No server runs here, so the post to port 28461 fails.
    ''' </summary>
    <Fact>
    Public Sub WhenNothingListensTheErrorIsShownAndNothingIsStored()
        Dim messages As List(Of String) = ActivateNow("Ann Lee", "ann@example.org", OfflineActivationTests.Key)
        ' Only the second of the two message boxes is checked for the error text.
        Assert.Equal(2, messages.Count)
        Assert.Equal("Not able to Register Product:" & vbCrLf & "ERROR", messages(1))
        Assert.Equal("", GetSetting("LanroVex", "DL", "SKey"))
    End Sub

End Class
