' Stand-in for the update server that the launcher asks (the real one is not part of this project).
' Usage: UpdateServer.exe <folder> <port> <user> <password>; listens on localhost only.
' POST action=version answers the number in <folder>/version.txt; GET /<path> answers <folder>/<path>.
' Every request needs Basic credentials; without them it answers 401 with a Basic challenge.

Module UpdateServer
    Sub Main(args As String())
        Dim folder As String = Path.GetFullPath(args(0))
        Dim expected As String = "Basic " & Convert.ToBase64String(Encoding.ASCII.GetBytes(args(2) & ":" & args(3)))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://localhost:" & args(1) & "/")
        listener.Start()
        Console.WriteLine("Update server stand-in on http://localhost:" & args(1) & " serving " & folder)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim request As HttpListenerRequest = context.Request
            Dim response As HttpListenerResponse = context.Response
            Dim body As Byte() = Nothing
            If request.Headers("Authorization") <> expected Then
                response.StatusCode = 401
                response.AddHeader("WWW-Authenticate", "Basic realm=""update""")
            ElseIf request.HttpMethod = "POST" Then
                Dim form As String = New StreamReader(request.InputStream).ReadToEnd()
                If Array.IndexOf(form.Split("&"c), "action=version") >= 0 Then
                    body = Encoding.UTF8.GetBytes(File.ReadAllText(Path.Combine(folder, "version.txt")).Trim())
                Else
                    response.StatusCode = 400
                End If
            Else
                Dim file As String = Path.Combine(folder, Uri.UnescapeDataString(request.Url.AbsolutePath).TrimStart("/"c))
                If IO.File.Exists(file) Then body = IO.File.ReadAllBytes(file) Else response.StatusCode = 404
            End If
            Console.WriteLine(request.HttpMethod & " " & request.Url.AbsolutePath & " -> " & response.StatusCode)
            If body IsNot Nothing Then response.OutputStream.Write(body, 0, body.Length)
            response.Close()
        Loop
    End Sub
End Module
