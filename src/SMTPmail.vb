'SmtpMailMessageクラス
'SMTPのメッセージ
Public Class SmtpMailMessage
    ''' <summary>
    ''' Holds one message for Send, which uses From and To in both the envelope and the headers,
    ''' Subject in an encoded header and Body as the text.
    ''' </summary>
    Private _from As String
    Private _to As String
    Private _subject As String
    Private _body As String

    Public Property From() As String
        Get
            Return Me._from
        End Get
        Set(ByVal Value As String)
            Me._from = Value
        End Set
    End Property
    Public Property [To]() As String
        Get
            Return Me._to
        End Get
        Set(ByVal Value As String)
            Me._to = Value
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return Me._subject
        End Get
        Set(ByVal Value As String)
            Me._subject = Value
        End Set
    End Property
    Public Property Body() As String
        Get
            Return Me._body
        End Get
        Set(ByVal Value As String)
            Me._body = Value
        End Set
    End Property
End Class

'Smtpクラス
'SMTPでメールを送信する
Public Class Smtp
    ''' <summary>
    ''' Builds a message and an Smtp object from plain arguments and sends it. Returns True on
    ''' success and False if Send throws for any reason, so the server's error text does not reach
    ''' the caller.
    ''' </summary>
    Public Shared Function smtpSend(ByVal fromStr As String, ByVal toStr As String, ByVal subjectStr As String, ByVal bodyStr As String, ByVal severName As String, ByVal portNum As Short, _
ByVal smtpAuth As String, ByVal userName As String, ByVal passStr As String) As Boolean
        Dim msg As New SmtpMailMessage
        Dim smtpObj As Smtp
        msg.From = fromStr
        msg.To = toStr
        msg.Subject = subjectStr
        msg.Body = bodyStr
        smtpObj = New Smtp()
        smtpObj.SmtpServer = severName    'サーバー名
        smtpObj.SmtpPort = portNum        'ポート番号
        ' Matching is exact and case-sensitive. Any other value, such as "PLAIN" or "", leaves
        ' AuthMethod at its initial None, and the mail is then sent without logging in.
        If smtpAuth = "plain" Then
            smtpObj.AuthMethod = SmtpAuthMethod.Plain   'AUTH PLAIN認証
        ElseIf smtpAuth = "login" Then
            smtpObj.AuthMethod = SmtpAuthMethod.Login    'AUTH LOGIN認証
        ElseIf smtpAuth = "none" Then
            smtpObj.AuthMethod = SmtpAuthMethod.None     '認証なし
        End If
        smtpObj.AuthUserName = userName   'ユーザー名
        smtpObj.AuthPassword = passStr    'パスワード
        Try
            smtpObj.Send(msg)     'メールの送信
            Return True    'メール送信
        Catch ex As Exception
            Return False   'メール送信失敗
        End Try
    End Function
    '----------------------------------------------------------
    '  プロパティ
    '----------------------------------------------------------
    'SMTPサーバー名
    Private _smtpServer As String
    Public Property SmtpServer() As String
        Get
            Return Me._smtpServer
        End Get
        Set(ByVal Value As String)
            Me._smtpServer = Value
        End Set
    End Property

    'SMTPサーバーのポート番号
    Private _smtpPort As Integer = 25 '初期値:25
    Public Property SmtpPort() As Integer
        Get
            Return Me._smtpPort
        End Get
        Set(ByVal Value As Integer)
            Me._smtpPort = Value
        End Set
    End Property

    'SMTP AUTH用のユーザー名
    Private _authUserName As String
    Public Property AuthUserName() As String
        Get
            Return Me._authUserName
        End Get
        Set(ByVal Value As String)
            Me._authUserName = Value
        End Set
    End Property

    'SMTP AUTH用のパスワード
    Private _authPassword As String
    Public Property AuthPassword() As String
        Get
            Return Me._authPassword
        End Get
        Set(ByVal Value As String)
            Me._authPassword = Value
        End Set
    End Property

    '使用するSMTP AUTH方法
    Private _authMethod As SmtpAuthMethod = SmtpAuthMethod.None '初期値: なし
    Public Property AuthMethod() As SmtpAuthMethod
        Get
            Return Me._authMethod
        End Get
        Set(ByVal Value As SmtpAuthMethod)
            Me._authMethod = Value
        End Set
    End Property

    'SMTPサーバーに接続するためのストリーム
    Private _stream As System.Net.Sockets.NetworkStream

    'SMTPからのメッセージ(複数行)
    Private _recMsg As String

    Private boundary As String

    '----------------------------------------------------------
    '  送信
    '----------------------------------------------------------
    '送信する
    Public Sub Send(ByVal mail As SmtpMailMessage)
        'SMTPサーバーに接続
        Dim cSMTPServer As New System.Net.Sockets.TcpClient()

        ' Runs one session in protocol order: greeting, EHLO, optional AUTH, MAIL FROM, RCPT TO,
        ' DATA, message, QUIT. Each step reads a full reply into _recMsg and checks its leading
        ' code. A wrong code throws with the server's reply as the message, and Finally closes the
        ' connection either way.
        Try
            cSMTPServer.Connect(Me.SmtpServer, Me.SmtpPort)
            Me._stream = cSMTPServer.GetStream()

            'minally挨拶
            Me.ReceiveData()
            ' 220 is the ready greeting; any other code ends the session here.
            If (Not Me._recMsg.StartsWith("220")) Then
                Throw New System.ApplicationException("接続に失敗しました。")
            End If

            '(3)クライアントEHLOコマンドを送信
            Me.SendData("EHLO " & System.Net.Dns.GetHostName() & vbCrLf)
            ' EHLO is answered with several "250-" lines. ReceiveData keeps reading until the last
            ' line, so _recMsg begins with the code of the first line.
            Me.ReceiveData()
            If (Not Me._recMsg.StartsWith("250")) Then
                Throw New System.ApplicationException(Me._recMsg)
            End If

            'SMTP AUTH認証があればログインする
            If (Me.AuthMethod <> SmtpAuthMethod.None) Then
                ' Authenticate has to run after EHLO and before MAIL FROM. It throws on a refused
                ' login, so no mail is offered after a failed login.
                Authenticate()
            End If

            '(4)クライアントMAILコマンドを送信
            Me.SendData("MAIL FROM:" & mail.From & vbCrLf)
            Me.ReceiveData()
            If (Not Me._recMsg.StartsWith("250")) Then
                Throw New System.ApplicationException(Me._recMsg)
            End If
            '(5)クライアントRCPTコマンドを送信
            Me.SendData("RCPT TO:" & mail.To & vbCrLf)
            ' Only one recipient is sent, and To is used as given in both RCPT TO and the To
            ' header.
            Me.ReceiveData()
            If (Not Me._recMsg.StartsWith("250")) Then
                Throw New System.ApplicationException(Me._recMsg)
            End If
            '(6)クライアントDATAコマンドを送信
            Me.SendData("DATA" & vbCrLf)
            Me.ReceiveData()
            ' 354 means the server now takes message text until it sees a line holding a single
            ' dot.
            If (Not Me._recMsg.StartsWith("354")) Then
                Throw New System.ApplicationException(Me._recMsg)
            End If
            '(7)メールヘッダーとメールボディ送信
            Dim data As String = ""
            data = data + "From: " + mail.From + vbCrLf
            data = data + "To: " + mail.To + vbCrLf
            ' The subject becomes an encoded word: ISO-2022-JP bytes, then Base64. "Hi" is bytes
            ' 48 69, which gives "=?ISO-2022-JP?B?SGk=?=".
            data = data + "Subject: =?ISO-2022-JP?B?" + Me.GetBase64String(mail.Subject) + "?=" + vbCrLf
            data = data + "MIME-Version: 1.0" + vbCrLf
            data = data + "Content-Transfer-Encoding: 7bit" + vbCrLf
            ' The CRLF put in front of the body below ends this header block with an empty line.
            ' It also lets the Replace double a dot at the start of the first body line.
            data = data + "Content-Type: text/plain; charset=ISO-2022-JP" + vbCrLf
            ' Every body line starting with "." gets one more ".", so the server neither reads a
            ' lone "." as the end of the data nor strips a leading dot. The added CRLF makes the
            ' terminator start on its own line.
            data = data + (vbCrLf + mail.Body).Replace(vbCrLf & ".", vbCrLf & "..") + vbCrLf
            data = data + "." + vbCrLf
            ' Headers, body and terminator go out in one write, encoded as ISO-2022-JP to match
            ' the declared charset.
            Me.SendData(data)
            ' The server accepts the mail only with code 250.
            Me.ReceiveData()
            If (Not Me._recMsg.StartsWith("250")) Then
                Throw New System.ApplicationException(Me._recMsg)
            End If
            '(8)クライアントQUITコマンドを送信
            Me.SendData("QUIT" & vbCrLf)
            ' The QUIT reply is read and logged, but its code is not checked; by this point the
            ' message has already been answered with 250.
            Me.ReceiveData()

        Finally
            '切断
            cSMTPServer.Close()
        End Try

    End Sub

    '----------------------------------------------------------
    '  受信
    '----------------------------------------------------------
    ' ここでは 1行までの受信だけを行う
    Private Sub ReceiveData()
        ' Uses the same code page 50220 as SendData and GetBase64String.
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(50220)
        ' New Byte(1024) makes 1025 bytes, because the bound is the last index.
        Dim buf As Byte() = New Byte(1024) {}
        Dim resSize As Integer
        Dim str As String = ""

        Dim ms As New System.IO.MemoryStream()
        Do
            resSize = Me._stream.Read(buf, 0, buf.Length)
            ' 0 bytes means the server closed the connection before the reply was complete.
            If resSize = 0 Then
                Throw New System.ApplicationException("サーバーとの接続が切れました。")
            End If
            ms.Write(buf, 0, resSize)
            ' The loop ends only when the text ends with CRLF and its last line is not a
            ' continuation line made of digits and a hyphen. For "250-mail\r\n" it reads again.
            ' For "250-mail\r\n250 OK\r\n" it stops, because the last line has a space after the
            ' code.
            str = enc.GetString(ms.ToArray())
            '行の終了子"\r\n"が見つかるか調べる
        Loop Until str.EndsWith(vbCrLf) AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(str, "(?:^|\n)\d+-[^\r\n]*\r\n$")  'ステータスコードの後ろが ? 行は継続行なので肯定
        ms.Close()
        System.Console.Write("S: " + str)
        ' Every caller tests this field with StartsWith, so only the code at the very start of the
        ' reply is checked.
        Me._recMsg = str
        Return
    End Sub

    '送信する(ISO-2022-JP)
    Private Sub SendData(ByVal str As String, Optional ByVal hideLog As Boolean = False)
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(50220)
        Dim sendByte As Byte() = enc.GetBytes(str)
        Me._stream.Write(sendByte, 0, sendByte.Length)
        ' hideLog masks only the console echo. Authenticate sets it for the Base64 lines that
        ' carry the password.
        If hideLog Then
            System.Console.Write("C: ****" & vbCrLf)
        Else
            System.Console.Write("C: " & str)
        End If
    End Sub

    '文字列を送信用にBASE64エンコードする(ISO-2022-JP)
    Private Function GetBase64String(ByVal str As String) As String
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(50220)
        ' Used for the subject and for the AUTH credentials, so non-ASCII user names and passwords
        ' are also sent as ISO-2022-JP bytes.
        Return System.Convert.ToBase64String(enc.GetBytes(str))
    End Function

    'ユーザー名とパスワードの認証をする
    Private Sub Authenticate()
        'ユーザー名とパスワードの送信に使う文字列
        Dim str As String

        'RFC2554AUTH PLAIN認証
        If (Me.AuthMethod = SmtpAuthMethod.Plain) Then
            '(2)-1クライアントAUTH PLAINをAUTHコマンドに送信
            Me.SendData("AUTH PLAIN" & vbCrLf)
            Me.ReceiveData()
            ' 334 invites the credentials. A 502 reply makes Authenticate return quietly, and Send
            ' then goes on to MAIL FROM without logging in. Any other code throws.
            If (Not Me._recMsg.StartsWith("334")) Then
                If (Me._recMsg.StartsWith("502")) Then
                    Exit Sub
                End If
                Throw New System.ApplicationException(Me._recMsg)
            End If
            '(2)-2ユーザー名とパスワードを送信
            str = Me.AuthUserName & Chr(0) & Me.AuthUserName & Chr(0) & Me.AuthPassword
            ' PLAIN joins the authorization id, the user name and the password with NUL
            ' characters, using the user name for both ids. User "a" and password "b" give a NUL a
            ' NUL b, which becomes "YQBhAGI=".
            Me.SendData(Me.GetBase64String(str) & vbCrLf, True)
            Me.ReceiveData()
            ' 235 is the only code accepted as a successful login.
            If (Not Me._recMsg.StartsWith("235")) Then
                Throw New System.ApplicationException(Me._recMsg)
            End If
        ElseIf (Me.AuthMethod = SmtpAuthMethod.Login) Then 'AUTH LOGIN認証
            '(2)-1クライアントAUTH LOGINをAUTHコマンドに送信

            Me.SendData("AUTH LOGIN" & vbCrLf)
            Me.ReceiveData()
            If (Not Me._recMsg.StartsWith("334")) Then
                If (Me._recMsg.StartsWith("502")) Then
                    Exit Sub
                End If
                Throw New System.ApplicationException(Me._recMsg)
            End If
            '(2)-2ユーザー名を送信
            Me.SendData(Me.GetBase64String(Me.AuthUserName) & vbCrLf)
            ' LOGIN sends the user name and the password as two separate Base64 lines, each after
            ' its own 334 prompt. Only the password line is hidden in the log.
            Me.ReceiveData()
            If (Not Me._recMsg.StartsWith("334")) Then
                Throw New System.ApplicationException(Me._recMsg)
            End If
            '(2)-2パスワードを送信
            Me.SendData(Me.GetBase64String(Me.AuthPassword) & vbCrLf, True)
            Me.ReceiveData()
            If (Not Me._recMsg.StartsWith("235")) Then
                Throw New System.ApplicationException(Me._recMsg)
            End If
        End If

    End Sub

End Class
