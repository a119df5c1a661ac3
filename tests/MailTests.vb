''' <summary>
''' Smtp.smtpSend を aiosmtpd に、pop3Mail.Receive を dovecot に対して試す（どちらも tests/run が起動）。
''' aiosmtpd は POP3 ユーザーの Maildir に配送する。
''' </summary>
<TestFixture>
Public Class MailTests

    ''' <summary>
    ''' Nothing listens on port 1, so the connection is refused at once instead of hanging.
    ''' </summary>
    Private Const FREE_PORT As Short = 1   '何も待ち受けていないポート
    ''' <summary>
    ''' The test opens this port itself with the TcpListener below.
    ''' </summary>
    Private Const CLOSING_PORT As Short = 2526   '途中で切るサーバのポート（tests/run は使わない）

    ''' <summary>本文に token を含む配送済みメールを返す（無ければ Nothing）。</summary>
    Private Shared Function Delivered(ByVal token As String) As String
        ' Every file under the Maildir tree, including its subfolders, is searched. Decoding uses
        ' code page 50220 so that Japanese text reads back correctly; the token is ASCII hex, so
        ' it matches under that decoding as well.
        Dim maildir As String = Path.Combine(TestDir, "home", User, "Maildir")
        For Each f As String In Directory.GetFiles(maildir, "*", SearchOption.AllDirectories)
            Dim mail As String = System.Text.Encoding.GetEncoding(50220).GetString(File.ReadAllBytes(f))
            If mail.Contains(token) Then Return mail
        Next
        Return Nothing
    End Function

    <TestCase("none")>
    <TestCase("plain")>
    <TestCase("login")>
    Public Sub SmtpSend_DeliversInEachAuthMode(ByVal auth As String)
        ' A unique token picks out this test's mail among those left by earlier runs and the other
        ' auth cases.
        Dim token As String = Guid.NewGuid().ToString("N")
        Dim subject As String = "図面の送付 " & auth

        Assert.IsTrue(Smtp.smtpSend("from@example.com", User & "@example.com", subject, _
                                    "." & vbCrLf & "本文です" & vbCrLf & "." & vbCrLf & ".dxf" & vbCrLf & token, "127.0.0.1", SmtpPort, auth, User, Pass))

        Dim mail As String = Delivered(token)
        Assert.IsNotNull(mail)
        Dim lines As String() = mail.Replace(vbCr, "").Split(vbLf(0))
        Dim subjectLine As String = lines.First(Function(l) l.StartsWith("Subject: "))
        StringAssert.StartsWith("Subject: =?ISO-2022-JP?B?", subjectLine)
        ' The Base64 text runs from after the "B?" prefix to the next "?": for "Subject:
        ' =?ISO-2022-JP?B?abc?=" it is "abc", which must decode back to the subject.
        Dim encoded As String = subjectLine.Substring("Subject: =?ISO-2022-JP?B?".Length).Split("?"c)(0)
        Assert.AreEqual(subject, System.Text.Encoding.GetEncoding(50220).GetString(Convert.FromBase64String(encoded)))
        ' The leading blank line is the gap between the headers and the body, so this also checks
        ' that the body starts with the "." line.
        StringAssert.Contains(vbLf & vbLf & "." & vbLf & "本文です" & vbLf & "." & vbLf & ".dxf" & vbLf & token, mail.Replace(vbCr, ""))
    End Sub

    <Test>
    Public Sub Receive_CountsTheDeliveredMails()
        ' The mailbox may already hold mail from other tests, so the count is taken first and
        ' compared relatively; -1 would mean failure.
        Dim before As Integer = pop3Mail.Receive("127.0.0.1", Pop3Port, User, Pass, False)
        Assert.GreaterOrEqual(before, 0)

        Assert.IsTrue(Smtp.smtpSend("from@example.com", User & "@example.com", "count", "count", "127.0.0.1", SmtpPort, "none", User, Pass))

        Assert.AreEqual(before + 1, pop3Mail.Receive("127.0.0.1", Pop3Port, User, Pass, False))
    End Sub

    ''' <summary>
    ''' The 60-second timeout fails the test if any client waits forever on a silent or broken
    ''' server.
    ''' </summary>
    <Test, Timeout(60000)>
    Public Sub RefusalsAndBrokenConnections_Fail()
        Assert.IsFalse(Smtp.smtpSend("from@example.com", User & "@example.com", "x", "x", "127.0.0.1", SmtpPort, "plain", User, "wrong"))
        Assert.AreEqual(-1, pop3Mail.Receive("127.0.0.1", Pop3Port, User, "wrong", False))

        Assert.IsFalse(Smtp.smtpSend("from@example.com", User & "@example.com", "x", "x", "127.0.0.1", FREE_PORT, "none", User, Pass))
        Assert.AreEqual(-1, pop3Mail.Receive("127.0.0.1", FREE_PORT, User, Pass, False))

        'サーバが本文を受け取った後で断る
        Assert.IsFalse(Smtp.smtpSend("from@example.com", User & "@example.com", "x", New String("x"c, 70000), "127.0.0.1", SmtpPort, "none", User, Pass))

        'サーバが応答の途中で接続を切る
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, CLOSING_PORT)
        listener.Start()
        ' Each accepted client gets a bare "220" and is closed. The loop ends when listener.Stop
        ' makes AcceptTcpClient throw a SocketException, which is swallowed; IsBackground keeps
        ' the thread from holding the process open.
        Dim server As New Threading.Thread(Sub()
                                               Try
                                                   Do
                                                       Using client As Net.Sockets.TcpClient = listener.AcceptTcpClient()
                                                           client.GetStream().Write(New Byte() {50, 50, 48}, 0, 3)   '"220" だけで改行なし
                                                       End Using
                                                   Loop
                                               Catch ex As Net.Sockets.SocketException
                                               End Try
                                           End Sub) With {.IsBackground = True}
        server.Start()
        Try
            Assert.IsFalse(Smtp.smtpSend("from@example.com", User & "@example.com", "x", "x", "127.0.0.1", CLOSING_PORT, "none", User, Pass))
            Assert.AreEqual(-1, pop3Mail.Receive("127.0.0.1", CLOSING_PORT, User, Pass, False))
        Finally
            ' Stopping in Finally frees the port and ends the server thread even if an assertion
            ' fails.
            listener.Stop()
        End Try
    End Sub

End Class
