Imports System.ComponentModel
Public Class Form1
    ''' <summary>
    ''' Win32 values passed to the mpr.dll calls below. They are used in ConnectNAS and
    ''' DisconnectNAS to fill NETRESOURCE, set the cancel flags and recognise a drive that is not a
    ''' network mapping.
    ''' </summary>
    Const RESOURCETYPE_ANY As Long = &H0
    Const RESOURCEDISPLAYTYPE_SHARE As Long = &H3
    Const CONNECT_UPDATE_PROFILE As Long = &H1
    Const ERROR_NOT_CONNECTED As Long = 2250
    ''' <summary>
    ''' Mirrors the Win32 NETRESOURCE layout field for field, so member order must not change.
    ''' ConnectNAS fills one and passes it by reference to WNetAddConnection2.
    ''' </summary>
    Public Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        Public LocalName As String
        Public RemoteName As String
        Public Comment As String
        Public Provider As String
    End Structure
    ''' <summary>
    ''' The "A" aliases are the ANSI entry points, which matches how Declare marshals String
    ''' arguments by default. Both functions return 0 on success or a Win32 error code, which
    ''' ConnectNAS and DisconnectNAS inspect.
    ''' </summary>
    Public Declare Function WNetAddConnection2 Lib "mpr.dll" Alias "WNetAddConnection2A" (ByRef netResource As NETRESOURCE, ByVal password As String, ByVal Username As String, ByVal Flag As Integer) As Integer
    Public Declare Function WNetCancelConnection2 Lib "mpr.dll" Alias "WNetCancelConnection2A" (ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Integer) As Integer
    ''' <summary>
    ''' Identity values gathered in Form1_Load and appended to the login request by CheckLoginURL,
    ''' so Load must have run before any login attempt.
    ''' </summary>
    Public pMacAddress As String
    Public pPCName As String
    Public pUserName As String
    ''' <summary>
    ''' Set in frmTimer_Load and read on every Timer1 tick to decide when to force the application
    ''' closed.
    ''' </summary>
    Public pStartTime As Date
    Public pTimeSpan As TimeSpan
    ''' <summary>
    ''' Collects the MAC address, host name and user name into fields and echoes them to status. It
    ''' then unmaps any drives S: through Z: left from earlier, using mode 0 so no logout request is
    ''' sent, and hides Button3 until a login succeeds.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '最初に、NICが複数あるかもしれないので、配列にして全部読み込む
        Dim adapters As System.Net.NetworkInformation.NetworkInterface() = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
        ' Takes the first interface GetAllNetworkInterfaces returns, whatever its kind; ToString
        ' gives the hex digits without separators.
        pMacAddress = adapters(0).GetPhysicalAddress.ToString()
        status.Text = status.Text.ToString & vbNewLine & "MACアドレス：" & pMacAddress

        '※PCのマシン名
        pPCName = System.Net.Dns.GetHostName()
        status.Text = status.Text.ToString & vbNewLine & "PC名：" & pPCName
        ' 取得したPCユーザー名を取得する
        pUserName = System.Environment.UserName
        status.Text = status.Text.ToString & vbNewLine & "PCユーザー名：" & pUserName
        ' ネットワークドライブを全切断
        DisconnectAllNAS(0)
        Button3.Visible = False
    End Sub
    ''' <summary>
    ''' Closing always unmaps drives and, through mode 1, sends the logout request when TextBox1
    ''' still holds a login ID. StopProcess relies on this path for logout.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' ネットワークドライブを全切断
        DisconnectAllNAS(1)
    End Sub
    ''' <summary>
    ''' Login flow: clear mapped drives, validate input, ask the web service for a number, then map
    ''' shares according to that number. Traces: result 1 maps T:, X:, Y:; 2 adds U:; 3 adds V:; 4
    ''' adds W:; 5 maps T: through Y:; 6 also maps S:. Each mapping is tried on its own, so one
    ''' failure shows a message and the rest still run.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' ログインボタンを押したときの処理
        Dim strLoginID As String = TextBox1.Text.ToString
        Dim strPassword As String = TextBox2.Text.ToString
        ' ネットワークドライブを全切断
        DisconnectAllNAS(0)
        ' 未入力チェック
        If strLoginID = "" Or strPassword = "" Then
            MsgBox("ログイン名／パスワードが空白です", MsgBoxStyle.Exclamation, "ログイン")
            Return
        End If
        ' A fixed password value diverts to the browser-based password change instead of logging
        ' in. No drives are mapped, and the user has to log in again.
        If strPassword = "<ADMIN_PASSWORD>" Then
            ' 管理者用パスワード変更
            ChangePassword(strLoginID, strPassword)
            status.Text = status.Text.ToString & vbNewLine & "再ログイン"
            Return
        End If
        ' ログイン認証
        Dim intResult As Integer = CheckLoginURL(strLoginID, strPassword)
        ' Webアプリからの認証
        If intResult = 0 Then
            status.Text = status.Text.ToString & vbNewLine & "ログインエラー"
            StopProcess(0) ' 強制終了
            Return
        End If
        ' Every nonzero result uses the same NAS password; only the account name varies, e.g.
        ' result 3 gives "user3".
        Dim strNASUserName As String = "user" & intResult
        Dim strNASPassword As String = "<NAS_USER_PASSWORD>"
        If intResult = 6 Then
            ' システム
            Dim Result As Integer = ConnectNAS(strNASUserName, strNASPassword, "システム", "S:")
            If Result <> 0 Then
                MsgBox("接続エラー：システム(S:)", MsgBoxStyle.Exclamation, "接続")
            End If
        End If
        ' Results below zero match none of these branches, so no share is mapped for them.
        If intResult > 0 Then
            ' 社内共有
            Dim Result As Integer = ConnectNAS(strNASUserName, strNASPassword, "社内共有", "T:")
            If Result <> 0 Then
                MsgBox("接続エラー：社内共有(T:)", MsgBoxStyle.Exclamation, "接続")
            End If
        End If
        If intResult = 2 Or intResult = 5 Or intResult = 6 Then
            ' 点検
            Dim Result As Integer = ConnectNAS(strNASUserName, strNASPassword, "点検", "U:")
            If Result <> 0 Then
                MsgBox("接続エラー：点検(U:)", MsgBoxStyle.Exclamation, "接続")
            End If
        End If
        If intResult = 3 Or intResult = 5 Or intResult = 6 Then
            ' 工事
            Dim Result As Integer = ConnectNAS(strNASUserName, strNASPassword, "工事", "V:")
            If Result <> 0 Then
                MsgBox("接続エラー：工事(V:)", MsgBoxStyle.Exclamation, "接続")
            End If
        End If
        If intResult = 4 Or intResult = 5 Or intResult = 6 Then
            ' 総務
            Dim Result As Integer = ConnectNAS(strNASUserName, strNASPassword, "総務", "W:")
            If Result <> 0 Then
                MsgBox("接続エラー：総務(W:)", MsgBoxStyle.Exclamation, "接続")
            End If
        End If
        If intResult > 0 Then
            ' 写真
            Dim ResultPhoto As Integer = ConnectNAS(strNASUserName, strNASPassword, "写真", "X:")
            If ResultPhoto <> 0 Then
                MsgBox("接続エラー：写真(X:)", MsgBoxStyle.Exclamation, "接続")
            End If
            Dim ResultDefectList As Integer = ConnectNAS(strNASUserName, strNASPassword, "不良一覧", "Y:")
            If ResultDefectList <> 0 Then
                MsgBox("接続エラー：不良一覧(Y:)", MsgBoxStyle.Exclamation, "接続")
            End If
        End If
        ' 画面表示をコントロールする
        Button1.Visible = False
        Button3.Visible = True
    End Sub
    ''' <summary>
    ''' Unmaps all drives and sends the logout request for the ID in TextBox1.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs)
        ' ログアウトボタンを押したときの処理
        ' ネットワークドライブを全切断
        DisconnectAllNAS(1)
    End Sub
    ''' <summary>
    ''' Opens the password-change page in the default browser, with both values escaped into the
    ''' path; no result is read back.
    ''' </summary>
    Private Sub ChangePassword(ByVal LoginID As String, ByVal Password As String)
        Process.Start("http://p7.dorlalio.example/bradavia/login/change_password/" & Uri.EscapeDataString(LoginID) & "/" & Uri.EscapeDataString(Password) & "/")
        Return
    End Sub
    ''' <summary>
    ''' Sends the credentials plus the identity fields as escaped path segments, reads the reply as
    ''' EUC-JP and returns the integer written between &lt;body&gt; and &lt;/body&gt;. Example:
    ''' "&lt;html&gt;&lt;body&gt;5&lt;/body&gt;&lt;/html&gt;" gives iStart 6 and iEnd 13, so
    ''' Substring(12, 1) is "5" and 5 is returned.
    ''' </summary>
    Private Function CheckLoginURL(ByVal loginid As String, ByVal password As String) As Integer
        Dim wCli As New System.Net.WebClient
        Dim url As String = "http://p7.dorlalio.example/bradavia/login/login/" & Uri.EscapeDataString(loginid) & "/" & Uri.EscapeDataString(password) & "/" & Uri.EscapeDataString(pMacAddress) & "/" & Uri.EscapeDataString(pPCName) & "/" & Uri.EscapeDataString(pUserName) & "/"
        Dim st As IO.Stream = wCli.OpenRead(url)
        Dim sr As New IO.StreamReader(st, System.Text.Encoding.GetEncoding("euc-jp"))
        Dim shtml As String = sr.ReadToEnd
        sr.Close()
        st.Close()
        Dim iStart As Integer = shtml.IndexOf("<body>")
        Dim iEnd As Integer = shtml.IndexOf("</body>")
        Dim str As String = ""
        ' Both tags must be present and in order; otherwise str stays empty and the method reports
        ' an error and returns 0.
        If iStart >= 0 And iEnd > iStart Then
            str = shtml.Substring(iStart + 6, iEnd - 6 - iStart)
        End If
        Dim result As String
        ' Any markup left inside the body counts as failure, so only bare text reaches
        ' Integer.Parse.
        If str.Contains("<") Then
            result = ""
        Else
            result = str
        End If
        Debug.WriteLine(result)
        ' An empty result shows both entered values and returns 0, which Button1_Click treats as a
        ' rejected login.
        If result = "" Then
            MsgBox("ログインエラー：ログイン名[" & loginid & "], パスワード[" & password & "]", MsgBoxStyle.Exclamation, "ログイン")
            Return 0
        End If
        Return Integer.Parse(result)
    End Function
    ''' <summary>
    ''' Maps \\server\Folder to the given drive letter with the given account. Returns 0 on success
    ''' or the Win32 error code on failure; unexpected exceptions close the application and
    ''' propagate wrapped in an ApplicationException.
    ''' </summary>
    Private Function ConnectNAS(ByVal strUserName As String, ByVal strPassword As String, ByVal Folder As String, ByVal Drive As String) As Integer
        ' ログオン認証行う
        ' ログイン認証
        ' 未入力チェック
        If strUserName = "" Or strPassword = "" Then
            MsgBox("ログイン名／パスワードが空白です", MsgBoxStyle.Exclamation, "ログイン")
            Return 0
        End If
        Dim strNASFolder As String = "\\192.168.1.18\" & Folder
        Dim strDrive As String = Drive
        Dim OrgUsername As String = "dorlalio"
        Dim OrgPassword As String = "<NAS_ADMIN_PASSWORD>"
        '****************************************************************************
        '　WNetAddConnection2 パラメータ詳細はこちらが詳しいです・・・
        '　http://codezine.jp/article/detail/2601
        '****************************************************************************
        Dim ResultNAS As Integer
        Dim nr As NETRESOURCE
        Try
            nr.dwScope = 2
            nr.dwType = 1
            nr.dwDisplayType = RESOURCEDISPLAYTYPE_SHARE
            nr.LocalName = strDrive
            nr.RemoteName = strNASFolder
            nr.dwUsage = RESOURCETYPE_ANY
            nr.Comment = Nothing
            nr.Provider = Nothing
            ' Flag 0 leaves out CONNECT_UPDATE_PROFILE, so the mapping is not remembered in the
            ' user profile and does not return at the next sign-in.
            ResultNAS = WNetAddConnection2(nr, strPassword, strUserName, 0) '0:既に同じものが登録済みもしくは接続済みの場合はエラー１１２排出

            If ResultNAS <> 0 Then '0:既に同じものが登録済みもしくは接続済みの場合はエラー１１２排出
                '接続失敗時に代わりの処理
                Select Case ResultNAS
                    Case 53
                        status.Text = status.Text.ToString & vbNewLine & "接続処理:PCが見つかりません。:" & ResultNAS
                        Debug.Print("接続処理:PCが見つかりません。:" & ResultNAS)
                    Case 67
                        status.Text = status.Text.ToString & vbNewLine & "接続処理:パスが見つかりません。"
                        Debug.Print("接続処理:パスが見つかりません。（共有になっていません）:" & ResultNAS)
                    Case 85
                        status.Text = status.Text.ToString & vbNewLine & "接続処理:既に接続済みです。"
                        Debug.Print("接続処理:既に接続済みです。:" & ResultNAS)
                    Case Else
                        status.Text = status.Text.ToString & vbNewLine & "接続処理:サーバーに接続できません。"
                        Debug.Print("接続処理:サーバーに接続できません。:" & ResultNAS)
                End Select
                MsgBox("ドライブ　" & Drive & "がサーバーに接続できません。", MsgBoxStyle.Exclamation, "ドライブ選択")
                ' Win32Exception turns the numeric code into the system's text for it.
                Dim Message As String = (New Win32Exception(ResultNAS)).Message
                Dim Msg As String = strNASFolder & "に接続できません。 エラーメッセージ: " & vbCrLf & vbCrLf
                Msg &= "(Error " & ResultNAS & ") " & Message
                ' The Catch just below catches this exception, so the failure ends as a return of
                ' the nonzero code rather than an exception reaching Button1_Click.
                Throw New ApplicationException(Msg)
            Else
                status.Text = status.Text.ToString & vbNewLine & "接続処理:正常終了。[" & Folder & "]⇒" & Drive
                Return ResultNAS
            End If
        Catch ep As ApplicationException
            Return ResultNAS
        Catch ex As Exception
            Dim Msg As String = strNASFolder & "に接続できません。 エラーメッセージ: " & vbCrLf & vbCrLf
            Msg &= ex.Message
            StopProcess(0) ' 強制終了
            Throw New ApplicationException(Msg, ex)
        End Try
    End Function
    ''' <summary>
    ''' Unmaps every letter from S: through Z: that currently exists as a directory. Local drives
    ''' there are passed too; DisconnectNAS accepts ERROR_NOT_CONNECTED for them. Mode 1 then
    ''' reports the logout to the web service. Credentials are read from the text boxes at call
    ''' time, so they must still hold the login values.
    ''' </summary>
    Private Sub DisconnectAllNAS(ByVal mode As Integer)
        ' ネットワークドライブ全学接続処理呼び出し
        ' ログイン情報の取得
        Dim strLoginID As String = TextBox1.Text.ToString
        Dim strPassword As String = TextBox2.Text.ToString
        Dim ResultNAS As Integer
        Dim DriveLetters() As String = {"S:", "T:", "U:", "V:", "W:", "X:", "Y:", "Z:"}
        For Each DriveLetter As String In DriveLetters
            ' A disconnect failure throws out of this loop, so later letters are not visited and
            ' no logout request follows.
            If System.IO.Directory.Exists(DriveLetter) Then
                ResultNAS = DisconnectNAS(DriveLetter)
            End If
        Next

        ' モードが「1」の時">ログアウトの処理をかける
        If mode = 1 Then
            ' An empty login ID skips the logout request; the number it returns is not used
            ' afterwards.
            If strLoginID <> "" Then
                Dim iResult As Integer = CheckLogoutURL(strLoginID, strPassword)
                status.Text = status.Text.ToString & vbNewLine & "切断処理:正常終了。"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same request-and-parse pattern as CheckLoginURL, against the logout path. Returns the number
    ''' in the body, or shows a message and returns 0.
    ''' </summary>
    Private Function CheckLogoutURL(ByVal loginid As String, ByVal password As String) As Integer
        Dim wCli As New System.Net.WebClient
        Dim url As String = "http://p7.dorlalio.example/bradavia/login/logout/" & Uri.EscapeDataString(loginid) & "/" & Uri.EscapeDataString(password) & "/"
        Dim st As IO.Stream = wCli.OpenRead(url)
        Dim sr As New IO.StreamReader(st, System.Text.Encoding.GetEncoding("euc-jp"))
        Dim shtml As String = sr.ReadToEnd
        sr.Close()
        st.Close()
        Dim iStart As Integer = shtml.IndexOf("<body>")
        Dim iEnd As Integer = shtml.IndexOf("</body>")
        Dim str As String = ""
        If shtml.Length > 6 Then
            If (iEnd - 6 - iStart) > 0 Then
                str = shtml.Substring(iStart + 6, iEnd - 6 - iStart)
            Else
                str = ""
            End If
        End If
        Dim result As String
        If str.Contains("<") Then
            result = ""
        Else
            result = str
        End If
        Debug.WriteLine(result)
        If result = "" Then
            MsgBox("ログインエラー：ログイン名[" & loginid & "], パスワード[" & password & "]", MsgBoxStyle.Exclamation, "ログイン")
            Return 0
        End If
        Return Integer.Parse(result)
    End Function
    ''' <summary>
    ''' Cancels the mapping with fForce set to a nonzero value, so it is forced, and removes it from
    ''' the profile via CONNECT_UPDATE_PROFILE. Returns 0 or ERROR_NOT_CONNECTED; any other code
    ''' becomes an ApplicationException carrying the system text.
    ''' </summary>
    Private Function DisconnectNAS(ByVal drive As String) As Integer
        ' ドライブの接続を切断する（コマンド処理）
        Dim driveletter As String = drive
        Try
            Dim rc As Integer = 0
            rc = WNetCancelConnection2(driveletter, CONNECT_UPDATE_PROFILE, -1)
            If rc <> 0 And rc <> ERROR_NOT_CONNECTED Then ' ERROR_NOT_CONNECTED:ネットワークドライブでない（ローカル・リムーバブル）ドライブ
                Dim Message As String = (New Win32Exception(rc)).Message
                Dim Msg As String = driveletter & " を切断できません。 エラーメッセージ: " & vbCrLf & vbCrLf
                Msg &= "(Error " & rc & ") " & Message
                Throw New ApplicationException(Msg)
            End If
            Return rc
        Catch ep As ApplicationException
            Throw
        Catch ex As Exception
            Dim Msg As String = driveletter & " を切断できません。 エラーメッセージ: " & vbCrLf & vbCrLf
            Msg &= ex.Message
            Throw New ApplicationException(Msg, ex)
        End Try
    End Function
    ''' <summary>
    ''' Uses mode 1, so drives are unmapped before the form closes, and FormClosing then sends the
    ''' logout request.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' End Button is clicked.
        ' 管理者用強制終了 ★(本運用時には掲示しない)
        ' ログインプロセスの終了
        StopProcess(1) ' 強制終了

    End Sub
    ''' <summary>
    ''' Second Load handler. It records the start time and the span until 23:55 that day; e.g. a
    ''' start at 09:00:00 gives 14:55:00. Timer1 then ticks every 1000 ms.
    ''' </summary>
    Private Sub frmTimer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Start the timer.
        ' 起動時間の処理
        pStartTime = DateTime.Now
        Label4.Text = Now.ToString("HH:mm:ss")
        Dim pLimitTime As DateTime = New DateTime(pStartTime.Year, pStartTime.Month, pStartTime.Day, 23, 55, 0) ' 23:55
        pTimeSpan = pLimitTime - pStartTime
        Timer1.Interval = 1000
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Two cutoffs close the application: time of day reaching 23:50, or elapsed time exceeding
    ''' pTimeSpan. The second also catches a run past midnight, when time of day starts again from
    ''' 00:00. A start after 23:55 gives a negative span, so the first tick closes the application.
    ''' Label4 is written several times per tick, and the elapsed text written last is what stays
    ''' shown.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        ' This timer happens once a second.
        Dim dtNow As Date = CDate(Now.ToString("HH:mm:ss"))
        Label4.Text = dtNow

        If TimeSpan.Compare(DateTime.Now.TimeOfDay, New TimeSpan(23, 50, 0)) = -1 Then
            ' Process the current time...
            Label4.Text = dtNow
        Else
            ' No items to process.
            Label4.Text = "過ぎました"
            StopProcess(1) ' 強制終了
        End If
        ' 現在日付を取得
        Dim datetimenow As DateTime = DateTime.Now
        Dim tsElapsed As TimeSpan = datetimenow - pStartTime
        Label4.Text = tsElapsed.ToString("hh\:mm\:ss")
        If TimeSpan.Compare(tsElapsed, pTimeSpan) = 1 Then
            ' 強制終了
            Label4.Text = "過ぎました" & tsElapsed.ToString("hh\:mm\:ss")
            StopProcess(1) ' 強制終了
        Else
            Label4.Text = tsElapsed.ToString("hh\:mm\:ss")
        End If
        Return
    End Sub
    ''' <summary>
    ''' Mode &gt; 0 unmaps drives first. Me.Close raises FormClosing, which unmaps again and sends
    ''' the logout request, so mode 0 still ends with both. Application.Exit then ends the message
    ''' loop.
    ''' </summary>
    Private Sub StopProcess(ByVal mode As Integer)
        If mode > 0 Then
            ' ネットワークドライブを全切断（ログアウトはMe.CloseのFormClosingで行う）
            DisconnectAllNAS(0)
        End If
        Me.Close()              ' ログインプロセスの終了
        Application.Exit()
    End Sub
End Class
