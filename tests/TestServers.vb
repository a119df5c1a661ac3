''' <summary>
''' tests/run が 127.0.0.1 に立てたテスト用サーバの設定（環境変数から読む）。
''' </summary>
Friend Module TestServers
    ''' <summary>
    ''' Read once when the module starts; tests/run sets these TEST_* variables.
    ''' </summary>
    Friend ReadOnly TestDir As String = Environment.GetEnvironmentVariable("TEST_DIR")
    Friend ReadOnly User As String = Environment.GetEnvironmentVariable("TEST_USER")
    Friend ReadOnly Pass As String = Environment.GetEnvironmentVariable("TEST_PASS")
    Friend ReadOnly FtpPort As Integer = CInt(Environment.GetEnvironmentVariable("TEST_FTP_PORT"))
    ''' <summary>
    ''' Short because Smtp.smtpSend takes a Short port; CShort throws for any port above 32767.
    ''' </summary>
    Friend ReadOnly SmtpPort As Short = CShort(Environment.GetEnvironmentVariable("TEST_SMTP_PORT"))
    Friend ReadOnly Pop3Port As Integer = CInt(Environment.GetEnvironmentVariable("TEST_POP3_PORT"))
End Module
