' Stand-in for the vendor's key validation server, which can't be had here. It listens on
' localhost at the port given as its argument, answers POST /key_validation.php, and always
' refuses: its answer is built from the posted form fields, and it never answers "Activate Key".
Module LicenceServer

    Sub Main(ByVal args() As String)
        Dim listener As New System.Net.HttpListener
        listener.Prefixes.Add("http://localhost:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Licence server stand-in listening on http://localhost:" & args(0) & "/key_validation.php")
        Do
            Dim context As System.Net.HttpListenerContext = listener.GetContext()
            Dim answer As String
            If context.Request.HttpMethod <> "POST" OrElse context.Request.Url.AbsolutePath <> "/key_validation.php" Then
                context.Response.StatusCode = 404
                answer = "Not found"
            Else
                Dim fields As System.Collections.Specialized.NameValueCollection
                Using body As New IO.StreamReader(context.Request.InputStream)
                    fields = System.Web.HttpUtility.ParseQueryString(body.ReadToEnd())
                End Using
                answer = Refusal(fields)
            End If
            Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(answer)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    Private Function Refusal(ByVal fields As System.Collections.Specialized.NameValueCollection) As String
        If String.IsNullOrEmpty(fields("skey")) Then Return "No serial key was posted"
        Return "Serial Key " & fields("skey") & " is not registered for e-mail " & fields("custemail")
    End Function

End Module
