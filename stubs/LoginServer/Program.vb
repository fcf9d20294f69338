' Stand-in for the company's login web application (http://p7.dorlalio.example/bradavia/login/...).
' Usage: LoginServer.exe PORT USERS_FILE. NAS reaches it through http_proxy=http://127.0.0.1:PORT.
' Users come from USERS_FILE (login name, password, group per line); changed passwords stay in memory.

Module Program
    ReadOnly Passwords As New Dictionary(Of String, String)
    ReadOnly Groups As New Dictionary(Of String, String)

    Sub Main(args As String())
        For Each line As String In IO.File.ReadAllLines(args(1))
            Dim fields As String() = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If fields.Length = 3 Then
                Passwords(fields(0)) = fields(1)
                Groups(fields(0)) = fields(2)
            End If
        Next
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("LoginServer listening on port " & args(0))
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Answer(context)
            context.Response.Close()
        Loop
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Dim path As String = context.Request.RawUrl
        Dim parts As String() = path.Substring(path.IndexOf("/bradavia/login/") + 16).Split("/"c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Uri.UnescapeDataString(parts(i))
        Next
        Dim action As String = parts(0)
        If (action = "login" OrElse action = "logout") AndAlso parts.Length > 2 Then
            Dim group As String = ""
            If Passwords.ContainsKey(parts(1)) AndAlso Passwords(parts(1)) = parts(2) Then group = Groups(parts(1))
            Console.WriteLine(action & " " & String.Join("/", parts, 1, parts.Length - 1) & " -> [" & group & "]")
            Send(context, 200, "<html><body>" & group & "</body></html>")
        ElseIf action = "change_password" AndAlso parts.Length > 1 AndAlso Passwords.ContainsKey(parts(1)) Then
            If context.Request.HttpMethod = "POST" Then
                Dim form As String = New IO.StreamReader(context.Request.InputStream).ReadToEnd()
                For Each pair As String In form.Split("&"c)
                    If pair.StartsWith("password=") Then Passwords(parts(1)) = Uri.UnescapeDataString(pair.Substring(9).Replace("+", " "))
                Next
                Console.WriteLine("change_password " & parts(1) & " -> changed")
                Send(context, 200, "<html><body>パスワードを変更しました</body></html>")
            Else
                Console.WriteLine("change_password " & parts(1) & " -> form")
                Send(context, 200, "<html><body><form method=""post"">新しいパスワード：<input type=""password"" name=""password""><input type=""submit"" value=""変更""></form></body></html>")
            End If
        Else
            Console.WriteLine(context.Request.HttpMethod & " " & path & " -> 404")
            Send(context, 404, "<html><body>Not Found</body></html>")
        End If
    End Sub

    Private Sub Send(context As HttpListenerContext, status As Integer, html As String)
        Dim bytes As Byte() = Encoding.GetEncoding("euc-jp").GetBytes(html)
        context.Response.StatusCode = status
        context.Response.ContentType = "text/html; charset=euc-jp"
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub
End Module
