Imports System.IO
Imports System.Net
Public Class clsFtp

    ''-----------------------------------------------------------------------------------
    '' <summary>
    ''  FTPサーバにあるファイルをクライウントパソコンにダウンロードする
    '' </summary>
    '' <param name="startIndex">開始行</param>
    '' <param name="severPath">ダウンロード元のパス</param>
    '' <param name="tergetFile">ダウンロードするファイル名の一覧</param>
    '' <param name="clientPath">保存先のフォルダのパス</param>
    '' <param name="userName">ユーザー名</param>
    '' <param name="passWord">パスワード</param>
    '' <param name="closeFlg">処理要求の終了時にControl接続を維持するかどうか</param>
    '' <param name="ascMode">True：テキストファイル処理 false：バイナリファイル処理</param>
    '' <param name="passiveMode">サーバへの接続方法（アクティブ、パシブ）</param>
    '' <returns>最後にダウンロードできたファイルの行No＋1（0：1件もダウンロードできなかった場合）</returns>
    '' <remarks></remarks>
    ''-----------------------------------------------------------------------------------
    Public Shared Function allfileDownload(ByVal startIndex As Int16, ByVal severPath As String, ByVal tergetFile() As String, _
                                            ByVal clientPath As String, _
                                            ByVal userName As String, _
                                            ByVal passWord As String, _
                                            ByVal closeFlg As Boolean, _
                                            ByVal ascMode As Boolean, _
                                            ByVal passiveMode As Boolean) As Integer

        ''WebClientの生成
        Dim wc As New Net.WebClient
        ' The bar's maximum is the full list length and it starts at startIndex, so on a resumed
        ' run the entries before startIndex already show as done.
        Form1.ProgressBar1.Maximum = tergetFile.Length
        Form1.ProgressBar1.Value = startIndex
        For i As Int16 = startIndex To tergetFile.Length - 1
            ' Entries of two characters or fewer are passed over with no download, no progress
            ' step and no change to the return value.
            If tergetFile(i).Length > 2 Then
                '相対パスの作成
                Dim ftptarget As String = severPath & tergetFile(i)
                ' The local path joins folder and name with a backslash, but the server path is
                ' plain concatenation, so severPath is expected to end with "/".
                Dim savekakutyou As String = clientPath & "\" & tergetFile(i)
                ''ログインユーザーとパスワードの指定
                wc.Credentials = New Net.NetworkCredential(userName, passWord)
                Try
                    ' A name that resolves outside clientPath, for instance "..\x.txt", is skipped
                    ' with Continue For. The loop goes on with the next entry.
                    If Not IsInsideFolder(clientPath, savekakutyou) Then
                        Continue For
                    End If
                    ''ファイルをダウンロードする
                    wc.DownloadFile(ftptarget, savekakutyou)
                    ' This is overwritten on each success, so it is the index after the last
                    ' downloaded file, not a count. If nothing succeeds, the function's default of
                    ' 0 remains. E.g. startIndex 2, files 2 and 3 downloaded, then 4 failing,
                    ' gives 4, which a caller can pass back as startIndex.
                    allfileDownload = i + 1
                    Form1.ProgressBar1.Value += 1
                Catch ex As Exception
                    ' Any download error ends the whole loop, so later files are not tried. wc is
                    ' still disposed after the loop.
                    Exit For
                End Try
            End If
        Next
        ''WebClientを破棄する
        wc.Dispose()
    End Function

    ''' <summary>
    ''' Downloads one file to clientPath\tergetFile and returns True only if the path check passes
    ''' and DownloadFile finishes without an exception. The Finally disposes the client on every
    ''' path, including the early Return False.
    ''' </summary>
    Public Shared Function fileDownload(ByVal severPath As String,  ByVal tergetFile As String, ByVal clientPath As String, ByVal userName As String, ByVal passWord As String, ByVal closeFlg As Boolean, ByVal ascMode As Boolean, ByVal passiveMode As Boolean) As Boolean

        ''WebClientの生成
        Dim wc As New Net.WebClient

        ''ログインユーザーとパスワードの指定
        wc.Credentials = New Net.NetworkCredential(userName, passWord)

        Try
            If Not IsInsideFolder(clientPath, clientPath & "\" & tergetFile) Then
                Return False
            End If
            ''ファイルをダウンロードする
            wc.DownloadFile(severPath & tergetFile, clientPath & "\" & tergetFile)

            ' Lets the form process pending messages after the blocking download.
            Application.DoEvents()
            fileDownload = True

        Catch ex As Exception
            fileDownload = False
        Finally
            ''WebClientを破棄する
            wc.Dispose()
        End Try

    End Function

    ''-----------------------------------------------------------------------------------
    '' <summary>
    ''  クライウントパソコンのファイルをFTPサーバより上記にアップロードする
    '' </summary>
    '' <param name="tergetFile">アップロードするファイル一覧</param>
    '' <param name="severFolder">アップロード先のフォルダのパス</param>
    '' <param name="userName">ユーザー名</param>
    '' <param name="passWord">パスワード</param>
    '' <param name="closeFlg">処理要求の終了時にControl接続を維持するかどうか</param>
    '' <param name="ascMode">True：テキストファイル処理 false：バイナリファイル処理</param>
    '' <param name="passiveMode">サーバへの接続方法（アクティブ、パシブ）</param>
    '' <returns>アップロードできたファイルの数</returns>
    '' <remarks></remarks>
    ''-----------------------------------------------------------------------------------
    Public Shared Function fileUPload(ByVal tergetFile As String(), _
                                      ByVal severFolder As String, _
                                      ByVal userName As String, _
                                      ByVal passWord As String, _
                                      ByVal closeFlg As Boolean, _
                                      ByVal ascMode As Boolean, _
                                      ByVal passiveMode As Boolean) As Int16

        Dim tmpFilePath As String
        Dim uploadFile As String
        Dim wc As New Net.WebClient

        ''ログインユーザーとパスワードを指定
        wc.Credentials = New Net.NetworkCredential(userName, passWord)
        ' The result counts uploads that finished. The first exception ends the loop and is caught
        ' silently, so a return below tergetFile.Length means files from that index on were not
        ' sent.
        fileUPload = 0
        Form1.ProgressBar1.Maximum = tergetFile.Length
        Form1.ProgressBar1.Value = 0
        Try

            '全ファイルをアップロード
            For Each tmpFilePath In tergetFile
                ' Only each local file's name is appended to severFolder, so two local files with
                ' the same name from different folders go to the same server path.
                uploadFile = severFolder & Path.GetFileName(tmpFilePath)
                wc.UploadFile(uploadFile, tmpFilePath)
                fileUPload = fileUPload + 1
                Application.DoEvents()
                Form1.ProgressBar1.Value += 1
            Next

        Catch ex As Exception

        Finally
            ''WebClientを破棄する
            wc.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Mirrors a local folder tree on the server. It creates a server folder under saveFile for
    ''' every subfolder of tergetFolder and for the root itself, then uploads each folder's
    ''' top-level files into it. No return value is set.
    ''' </summary>
    Public Shared Function directoyUp(ByVal tergetFolder As String, _
                                      ByVal saveFile As String, _
                                      ByVal userName As String, _
                                      ByVal passWord As String)

        Dim upFiles() As String = Nothing
        Dim upFolder As String = ""
        Dim ftp As Net.WebClient = Nothing

        Dim TargetRootPath As String = tergetFolder
        '対象のフォルダにあるフォルダの一覧を取得する
        Dim targetDirs() As String = System.IO.Directory.GetDirectories(TargetRootPath, "*", System.IO.SearchOption.AllDirectories)
        '対象のフォルダ自身のファイルもアップロードする
        ReDim Preserve targetDirs(targetDirs.Length)
        ' The array has just grown by one slot, which receives the root. The root maps to an
        ' upFolder equal to saveFile.
        targetDirs(targetDirs.Length - 1) = TargetRootPath

        'Upload先のFTPディレクトリが存在しない場合:New
        ftp = New Net.WebClient
        ftp.Credentials = New Net.NetworkCredential(userName, passWord)

        'Folder一覧をソート
        Array.Sort(targetDirs)
        '全フォルダ分繰り返し
        Try
            ' The sort puts each folder ahead of its subfolders, because a path sorts before any
            ' longer path it is a prefix of. So "C:\a" comes before "C:\a\b", and MkDir creates
            ' parents first.
            For Each dir As String In targetDirs
                'アップ先のFTPフォルダを作成
                upFolder = saveFile + dir.Replace(TargetRootPath, "").Replace("\", "/")

                ' upFolder is saveFile plus the path relative to the root, with backslashes turned
                ' to "/". For root C:\data and dir C:\data\a\b this gives saveFile & "/a/b". MkDir
                ' swallows its own errors, so a folder that already exists does not stop the run.
                MkDir(upFolder, userName, passWord)

                '存在する全ファイルを取得
                upFiles = System.IO.Directory.GetFiles(dir _
                                                     , "*" _
                             , System.IO.SearchOption.TopDirectoryOnly)
                'ファイル

                For Each upFile As String In upFiles
                    'アップロード
                    ftp.UploadFile(upFolder + "/" + System.IO.Path.GetFileName(upFile), upFile)
                Next
            Next
        Finally
            ' The client is disposed even when listing or uploading throws. In that case the
            ' exception reaches the caller and the message box below is not shown.
            ftp.Dispose()
        End Try
        MessageBox.Show("処理が終了しました")

    End Function

    ''' <summary>
    ''' Both paths go through GetFullPath, so ".." segments are resolved before the prefix test. The
    ''' trailing "\" keeps a sibling such as "C:\data2" from matching "C:\data". Case is ignored, as
    ''' in Windows paths.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal folder As String, ByVal filePath As String) As Boolean
        Dim basePath As String = Path.GetFullPath(folder & "\")
        Dim fullPath As String = Path.GetFullPath(filePath)
        Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Sends one MKD request per call. Any exception, including a WebException for an error reply
    ''' such as an existing folder, is swallowed, so callers get no signal.
    ''' </summary>
    Private Shared Sub MkDir(ByVal path As String, ByVal userName As String, ByVal passWord As String)
        Dim ftp As System.Net.FtpWebRequest = Nothing
        Dim response As System.Net.FtpWebResponse = Nothing

        Try
            'Rootのフォルダを作成

            ftp = CType(System.Net.WebRequest.Create(path), System.Net.FtpWebRequest)

            '接続するユーザー名、パスワードを設定
            ftp.Credentials = New System.Net.NetworkCredential(userName, passWord)

            '要求する動作を指定 MKD:ディレクトリ作成
            ftp.Method = "MKD"

            'Controlコネクション維持はFalse
            ftp.KeepAlive = False

            '応答の取得
            response = CType(ftp.GetResponse(), System.Net.FtpWebResponse)

            '閉じる
            response.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lists a server directory by name with ListDirectory, reads the whole reply as text, splits
    ''' it into entries, drops short leftovers and strips line-break characters from what remains.
    ''' </summary>
    Public Shared Function getFiles(ByVal tergetDirectory As String, _
                                    ByVal userName As String, _
                                    ByVal passWord As String, _
                                    ByVal closeFlg As Boolean, _
                                    ByVal passiveMode As Boolean) As String()

        Dim tmpfileadrs As String
        Dim tmpfilelist() As String
        Dim tmpVoid As Short
        Dim tmpStr2 As String
        Dim tmpresult() As String

        '取得元
        Dim url As Uri = New Uri(tergetDirectory)
        '要求の作成
        Dim ftp As FtpWebRequest = DirectCast(WebRequest.Create(url), FtpWebRequest)

        ''ログインユーザーとパスワードを指定
        ftp.Credentials = New NetworkCredential(userName, passWord)

        '送信するリクエストコマンドの指定
        ftp.Method = WebRequestMethods.Ftp.ListDirectory

        'Ftpコネットを維持するかを指定
        ftp.KeepAlive = closeFlg

        'パシップモード指定
        ftp.UsePassive = passiveMode

        '作成
        Dim ftpres As FtpWebResponse = DirectCast(ftp.GetResponse(), FtpWebResponse)
        Dim ftpstr As StreamReader

        ' Reader and response are closed in the Finally. If GetResponse above throws, the
        ' exception goes straight to the caller.
        ftpstr = New StreamReader(ftpres.GetResponseStream())
        Try

            ''ファイル一覧を読み込み
            Dim res As String = ftpstr.ReadToEnd()

            ' NewLineで分割
            tmpfilelist = res.Split(vbCr)
            '空白部分を削除する
            tmpresult = Nothing
            ' Splitting on CR alone leaves an LF at the start of every later piece. "a.txt" CR LF
            ' "b.txt" CR LF gives "a.txt", LF+"b.txt" and a lone LF. The first kept entry needs
            ' more than one character and later ones more than two, which drops such leftovers.
            For Each tmpfileadrs In tmpfilelist

                If tmpresult Is Nothing And tmpfileadrs.Length > 1 Then
                    ReDim tmpresult(0)
                    tmpresult(tmpresult.Length - 1) = tmpfileadrs
                ElseIf tmpfileadrs.Length > 2 Then
                    ' The array grows by one element for each kept entry.
                    ReDim Preserve tmpresult(tmpresult.Length)
                    tmpresult(tmpresult.Length - 1) = tmpfileadrs
                End If
            Next

            ' An empty listing leaves tmpresult Nothing, and gives an empty list.
            If tmpresult Is Nothing Then ReDim tmpresult(-1)
            For tmpVoid = 0 To (tmpresult.Length - 1)
                ' Removes the LF left by the split, so LF+"b.txt" becomes "b.txt".
                tmpStr2 = tmpresult(tmpVoid).Replace(vbCrLf, "")
                tmpStr2 = tmpStr2.Replace(vbLf, "")
                tmpStr2 = tmpStr2.Replace(vbCr, "")
                tmpresult(tmpVoid) = tmpStr2
            Next

            ' Writes the raw listing and the server status to the console.
            Console.WriteLine(res)

            Console.WriteLine("{0}: {1}", ftpres.StatusCode, ftpres.StatusDescription)

            ' Returning from inside Try still runs the Finally, so the stream and response close
            ' after the array is produced.
            Return tmpresult
        Finally
            ftpstr.Close()
            ftpres.Close()
        End Try

    End Function

    ''' <summary>
    ''' Deletes each name under severFolder with a separate DeleteFile request.
    ''' </summary>
    Public Shared Function delFiles(ByVal tergetFile As String(), ByVal severFolder As String, _
                        ByVal userName As String, _
                        ByVal passWord As String, _
                        ByVal closeFlg As Boolean, _
                        ByVal ascMode As Boolean, _
                        ByVal passiveMode As Boolean) As Int16

        Dim tmpString As String
        Dim url As Uri
        Dim ftp As FtpWebRequest
        Dim ftpres As FtpWebResponse
        Dim tmpErr As Exception
        ' Deletion stops at the first failing file, and the remaining files stay on the server.
        ' The result is the number of files deleted, so a caller can tell a failure.
        For Each tmpString In tergetFile
            Try
                ' 要求の設定
                url = New Uri(severFolder & tmpString)
                ' The URL is plain concatenation, so severFolder is expected to end with "/".
                ftp = DirectCast(WebRequest.Create(url), FtpWebRequest)
                ' 接続するユーザー名、パスワードを設定
                ftp.Credentials = New Net.NetworkCredential(userName, passWord)
                ' 要求する動作を指定
                ftp.Method = WebRequestMethods.Ftp.DeleteFile

                ' 応答の取得（前の応答は閉じる）
                If Not ftpres Is Nothing Then ftpres.Close()
                ' Each response stays open until the next request closes it, so at most one is
                ' open at a time. The last one is closed after the loop.
                ftpres = CType(ftp.GetResponse(), FtpWebResponse)
                ' The count starts from the function's default of 0.
                delFiles = delFiles + 1

            Catch tmpErr
                Exit For
            End Try
        Next

        ' ftpres holds the last successful response. It is Nothing when the list is empty or the
        ' first delete fails, and then nothing is printed.
        If Not ftpres Is Nothing Then
            Console.WriteLine("{0}: {1}", _
                ftpres.StatusCode, ftpres.StatusDescription)

            ftpres.Close()
        End If
    End Function

End Class
