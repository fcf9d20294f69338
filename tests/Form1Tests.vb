' The jobs of NAS, driven through Form1 as a user does. Run by `stubs/with-stubs.sh test`, which joins
' them to the stand-ins: the login server (its output in LOGIN_SERVER_LOG), libmpr.so and NAS_ROOT.

Public Class Form1Tests
    Implements IDisposable
    Private Closer As Timer
    Private ReadOnly Closed As New List(Of String) ' titles of the message boxes the test closed
    ''' <summary>
    ''' Counts the log lines already written when the test object is built, so NewRequests returns
    ''' only the lines that the server appended during this test.
    ''' </summary>
    Private ReadOnly Requests As Integer = ServerLog().Length

    Public Sub New()
        ' Each test object gets its own new, randomly named temporary folder as the current
        ' directory, so relative paths that tests create and check, such as "Z:" and "nas", start
        ' empty and can't leak between tests.
        Directory.SetCurrentDirectory(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Closer?.Dispose()
        ' The open forms are copied to a list first because disposing a form removes it from
        ' Application.OpenForms while the loop runs; message boxes that are still open are
        ' disposed here too.
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
            form.Dispose()
        Next
        Application.DoEvents() ' takes the quit message of Application.Exit, which would end the next message box at once
    End Sub

    Private Function ServerLog() As String()
        Return File.ReadAllLines(Environment.GetEnvironmentVariable("LOGIN_SERVER_LOG"))
    End Function

    Private Function NewRequests() As String
        Return String.Join(vbLf, ServerLog().Skip(Requests))
    End Function

    Private Function Drives() As String
        ' Keeps the letters S to Z whose "letter:" path exists, in alphabetical order, so mapping
        ' only T and Y gives "TY", and nothing mapped gives "".
        Return String.Concat("STUVWXYZ".Where(Function(letter) Directory.Exists(letter & ":")))
    End Function

    ' Shows the login window, with a timer that closes each message box it opens.
    Private Function Open() As Form1
        ' Every 200 ms tick closes each open form that is not a Form1 and records its title in
        ' Closed, so modal message boxes shown during a click don't block the test, and the test
        ' can check which boxes appeared and in what order.
        Closer = New Timer With {.Interval = 200, .Enabled = True}
        AddHandler Closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) Not TypeOf f Is Form1).ToList()
                                        Closed.Add(box.Text)
                                        box.Close()
                                    Next
                                End Sub
        Dim form As New Form1
        form.Show()
        Return form
    End Function

    Private Function LogIn(loginName As String, password As String) As Form1
        Dim form As Form1 = Open()
        ' Fills the two text boxes and clicks Button1 synchronously; PerformClick returns only
        ' after the click handler finishes, with any message boxes already closed by the timer.
        form.TextBox1.Text = loginName
        form.TextBox2.Text = password
        form.Button1.PerformClick()
        Return form
    End Function

    <Fact>
    Public Sub StartShowsThePcAndUnmapsDrivesLeftFromBefore()
        ' T: is mapped before the form opens, so the result "Z" from Drives shows that startup
        ' removed T: but left the local Z: folder.
        Dim before As New Form1.NETRESOURCE With {.LocalName = "T:", .RemoteName = "\\nas\社内共有"}
        Assert.Equal(0, Form1.WNetAddConnection2(before, "", "user1", 0))
        Directory.CreateDirectory("Z:") ' a local disk, which stays
        Dim form As Form1 = Open()
        Assert.Contains("MACアドレス：", form.status.Text)
        Assert.Contains("PC名：" & Net.Dns.GetHostName(), form.status.Text)
        Assert.Contains("PCユーザー名：" & Environment.UserName, form.status.Text)
        Assert.Equal("Z", Drives())
        Assert.True(form.Button1.Visible)
        Assert.False(form.Button3.Visible)
        form.Close()
    End Sub

    <Theory>
    <InlineData("tenken", "pass2", "TUXY")>
    <InlineData("system", "pass6", "STUVWXY")>
    <InlineData("kigou", "p/ss#1", "TXY")>
    Public Sub LoginMapsTheGroupsDrives(loginName As String, password As String, expected As String)
        Dim form As Form1 = LogIn(loginName, password)
        Assert.Equal(expected, Drives())
        Assert.Contains("接続処理:正常終了。[社内共有]⇒T:", form.status.Text)
        ' The server splits the path on "/" before unescaping each segment, so a password such as
        ' p/ss#1 can match only if it is sent escaped; the trailing "/" in the check requires a
        ' segment after the password.
        Assert.Contains("login " & loginName & "/" & password & "/", NewRequests())
        Assert.False(form.Button1.Visible)
        Assert.True(form.Button3.Visible)
        form.Close()
        ' The timer has closed no box at all, so neither the login nor the logout on Close showed
        ' a message.
        Assert.Empty(Closed) ' no login error on the logout
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub EndOrClosingUnmapsLogsOutAndCloses(byEndButton As Boolean)
        Dim form As Form1 = LogIn("system", "pass6")
        If byEndButton Then form.Button3.PerformClick() Else form.Close()
        Assert.Equal("", Drives())
        ' "[6]" is the group that the server answers for system; the server answers with a group
        ' only when the password matches, on logout as well as on login.
        Assert.Contains("logout system/pass6/ -> [6]", NewRequests())
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub TimeLimitUnmapsLogsOutAndCloses()
        Dim form As Form1 = LogIn("ippan", "pass1")
        ' A zero time limit has already expired, and the loop pumps messages for up to 5 seconds
        ' so the form can act on it on the UI thread before the test checks the result.
        form.pTimeSpan = TimeSpan.Zero
        Dim deadline As Date = Now.AddSeconds(5)
        While Not form.IsDisposed AndAlso Now < deadline
            Application.DoEvents()
        End While
        Assert.True(form.IsDisposed)
        Assert.Equal("", Drives())
        Assert.Contains("logout ippan/pass1/ -> [1]", NewRequests())
    End Sub

    <Fact>
    Public Sub AdminPasswordOpensThePasswordChangeInsteadOfLoggingIn()
        Dim form As Form1 = Open()
        form.TextBox1.Text = "tenken"
        form.TextBox2.Text = "<ADMIN_PASSWORD>"
        ' The click must fail with a Win32Exception whose stack trace passes through a method
        ' named with ChangePassword, and the checks below show that no login request and no drive
        ' mapping happened first.
        Dim thrown As Win32Exception = Assert.Throws(Of Win32Exception)(Sub() form.Button1.PerformClick())
        Assert.Contains("ChangePassword", thrown.StackTrace)
        Assert.Equal("", NewRequests())
        Assert.Equal("", Drives())
        form.Close()
    End Sub

    <Fact>
    Public Sub EmptyPasswordIsRefusedBeforeAnyRequest()
        Dim form As Form1 = LogIn("tenken", "")
        ' Exactly one box was shown, and it was closed before any request reached the server.
        Assert.Equal({"ログイン"}, Closed)
        Assert.Equal("", NewRequests())
        Assert.True(form.Button1.Visible)
        form.Close()
    End Sub

    <Fact>
    Public Sub WrongPasswordIsALoginErrorAndEnds()
        Dim form As Form1 = LogIn("tenken", "wrong")
        Assert.Contains("ログインエラー", form.status.Text)
        Assert.Contains("login tenken/wrong/", NewRequests())
        Assert.Contains("ログイン", Closed)
        Assert.Equal("", Drives())
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub AnswerWithoutBodyIsALoginErrorAndEnds()
        ' Port 0 lets the system choose a free port, which is read back from LocalEndpoint to
        ' build the proxy address.
        Dim proxy As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0) ' answers each request with a page without <body>
        proxy.Start()
        Dim answer As New Threading.Thread(Sub()
                                              Do
                                                  Using client As Net.Sockets.TcpClient = proxy.AcceptTcpClient(), stream As Net.Sockets.NetworkStream = client.GetStream()
                                                      ' One read of up to 4096 bytes takes the request,
                                                      ' which is ignored; the HTTP/1.0 answer ends when
                                                      ' Using closes the connection.
                                                      stream.Read(New Byte(4095) {}, 0, 4096)
                                                      Dim page As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & vbCrLf & "<html>Service Unavailable</html>")
                                                      stream.Write(page, 0, page.Length)
                                                  End Using
                                              Loop
                                          End Sub) With {.IsBackground = True}
        answer.Start()
        Dim saved As Net.IWebProxy = Net.WebRequest.DefaultWebProxy
        ' Requests that use the default web proxy now go to this listener; the Finally block puts
        ' back the saved proxy so later tests reach the login server again.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & CType(proxy.LocalEndpoint, Net.IPEndPoint).Port)
        Try
            Dim form As Form1 = LogIn("tenken", "pass2")
            Assert.Contains("ログインエラー", form.status.Text)
            Assert.Contains("ログイン", Closed)
            Assert.True(form.IsDisposed)
        Finally
            Net.WebRequest.DefaultWebProxy = saved
        End Try
    End Sub

    <Fact>
    Public Sub MissingShareIsAConnectionErrorAndTheRestIsMapped()
        Dim nas As String = Directory.CreateDirectory("nas").FullName
        Directory.CreateDirectory(Path.Combine(nas, "社内共有"))
        ' NAS_ROOT points to a folder that holds only this one share, with a .users file naming
        ' user1, so every other share the login asks for is missing.
        File.WriteAllText(Path.Combine(nas, "社内共有", ".users"), "user1")
        Dim saved As String = Environment.GetEnvironmentVariable("NAS_ROOT")
        Environment.SetEnvironmentVariable("NAS_ROOT", nas)
        Try
            Dim form As Form1 = LogIn("ippan", "pass1")
            Assert.Contains("接続処理:パスが見つかりません。", form.status.Text)
            ' The titles are compared exactly and in order, so an extra, missing or reordered
            ' message box fails the test.
            Assert.Equal({"ドライブ選択", "接続", "ドライブ選択", "接続"}, Closed)
            Assert.Equal("T", Drives())
            Assert.True(form.Button3.Visible)
            form.Close()
        Finally
            Environment.SetEnvironmentVariable("NAS_ROOT", saved)
        End Try
    End Sub
End Class
