' Logs in to a POP3 server and reports how many messages the mailbox holds. Receive connects,
' reads the greeting, then sends USER, PASS and STAT in that order. After each command it reads
' one reply through ReceiveData, which throws on an -ERR reply or a closed connection. SendData
' writes each command as ASCII and echoes it to the console. Any exception along the way makes
' Receive return -1, and the Finally block closes the connection in every case.
Imports System
Imports System.Text
Imports System.Net.Sockets
Imports System.IO

Public Class pop3Mail
    Private client As New TcpClient()
    Public Shared Function Receive(ByVal hostName As String, ByVal portNumber As Integer, _
     ByVal userId As String, ByVal passWord As String, ByVal deleteMails As Boolean) As Integer
        Dim data As String = ""
        Dim client As New TcpClient()
        ' Timeouts are in milliseconds. A read or write that stalls for ten seconds throws, and
        ' the Catch turns that into -1.
        client.ReceiveTimeout = 10000
        client.SendTimeout = 10000
        Try
            client.Connect(hostName, portNumber)
            Dim stream As NetworkStream = client.GetStream()
            data = ReceiveData(stream)
            SendData(stream, "USER " & userId & vbCrLf)

            data = ReceiveData(stream)
            SendData(stream, "PASS " & passWord & vbCrLf)

            data = ReceiveData(stream)
            SendData(stream, "STAT" & vbCrLf)
            data = ReceiveData(stream)
            ' A STAT reply has the form "+OK count size", so the second space-separated token is
            ' the count; "+OK 3 1200" gives 3.
            Dim mailnum As Integer = Int32.Parse(data.Split(" ".ToCharArray())(1))
            ' The array has mailnum elements, so Length returns the count itself. A count of 0
            ' declares Notes(-1), an empty array of length 0.
            Dim Notes(mailnum - 1) As String
            Return Notes.Length

        Catch ex As Exception
            Return -1
        Finally
            ' 切断
            client.Close()
        End Try
    End Function
    Private Shared Function ReceiveData(ByVal stream As NetworkStream, ByVal multiLines As Boolean, ByVal bufferSize As Integer, ByVal enc As Encoding) As String
        Dim buf As Byte() = New Byte(bufferSize - 1) {}
        Dim resSize As Integer


        Dim data As String = ""
        Dim ms As New MemoryStream()
        Do
            resSize = stream.Read(buf, 0, buf.Length)
            ' 0 bytes means the server closed the connection before the reply was complete.
            If resSize = 0 Then
                Throw New ApplicationException("Connection closed")
            End If
            ms.Write(buf, 0, resSize)

            ' The whole buffer is decoded again after every read, so the end tests see the
            ' complete text even when a reply arrives in pieces. Reading goes on while bytes are
            ' waiting or the terminator is missing: CRLF for a single-line reply, CRLF "." CRLF
            ' for a multi-line one.
            data = enc.GetString(ms.ToArray())

            '終了条件
        Loop While stream.DataAvailable OrElse ((Not multiLines OrElse data.StartsWith("-ERR")) AndAlso Not data.EndsWith(vbCrLf)) OrElse (multiLines AndAlso Not data.EndsWith(vbCrLf & "." & vbCrLf))

        '後始末
        ms.Close()
        If data.StartsWith("-ERR") Then
            Throw New ApplicationException("Received Error")
        End If
        Console.Write("S: " & data)
        Return data
    End Function

    '受信用（文字列）
    Private Shared Function ReceiveData(ByVal stream As NetworkStream, ByVal multiLines As Boolean, ByVal bufferSize As Integer) As String
        ' With no other arguments, a reply is decoded as code page 50220 through a 256-byte buffer
        ' and is read as a single line.
        Return ReceiveData(stream, multiLines, bufferSize, Encoding.GetEncoding(50220))
    End Function
    Private Shared Function ReceiveData(ByVal stream As NetworkStream, ByVal multiLines As Boolean) As String
        Return ReceiveData(stream, multiLines, 256)
    End Function
    Private Shared Function ReceiveData(ByVal stream As NetworkStream) As String
        Return ReceiveData(stream, False)
    End Function

    '送信用（文字列）
    Private Shared Sub SendData(ByVal stream As NetworkStream, ByVal msg As String, ByVal enc As Encoding)
        Dim buf As Byte() = enc.GetBytes(msg)
        stream.Write(buf, 0, buf.Length)
        ' Only the console echo is masked; the server still receives the real password.
        If msg.StartsWith("PASS ") Then
            Console.Write("C: PASS ****" & vbCrLf)
        Else
            Console.Write("C: " & msg)
        End If
    End Sub
    Private Shared Sub SendData(ByVal stream As NetworkStream, ByVal msg As String)
        SendData(stream, msg, Encoding.ASCII)
    End Sub
End Class
