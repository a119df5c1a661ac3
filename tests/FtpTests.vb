''' <summary>
''' clsFtp の各処理を pyftpdlib（tests/run が起動）に対して試す。
''' </summary>
<TestFixture>
Public Class FtpTests

    ''' <summary>
    ''' The tests rely on serverDir and serverUrl naming the same folder, so the FTP server's root
    ''' must be TestDir/ftp; assertions read serverDir straight from disk to see what clsFtp
    ''' actually sent.
    ''' </summary>
    Private serverDir As String     'サーバ側フォルダ（ディスク上）
    Private serverUrl As String     '同じフォルダの URL（"/" で終わる）
    ''' <summary>
    ''' Per-test folder under the system temp path that holds files to upload and receives
    ''' downloads; TearDown removes it with everything in it.
    ''' </summary>
    Private local As String

    <SetUp>
    Public Sub SetUp()
        ' A fresh "N"-format GUID (32 hex digits, no hyphens) gives each test its own server and
        ' local folders, so leftovers from earlier tests can't satisfy an assertion, and the name
        ' needs no escaping in the URL.
        Dim name As String = Guid.NewGuid().ToString("N")
        serverDir = Path.Combine(TestDir, "ftp", name)
        Directory.CreateDirectory(serverDir)
        ' The trailing "/" lets the tests build child URLs by plain concatenation, as in serverUrl
        ' & "empty/".
        serverUrl = "ftp://127.0.0.1:" & FtpPort & "/" & name & "/"
        local = Path.Combine(Path.GetTempPath(), "ftplocal-" & name)
        Directory.CreateDirectory(local)
    End Sub

    <TearDown>
    Public Sub TearDown()
        ' Only the local folder is deleted here; serverDir stays under TestDir.
        Directory.Delete(local, True)
    End Sub

    ''' <summary>
    ''' Files are written to disk directly rather than through FTP, so listing, download and delete
    ''' tests don't depend on upload working; the "data of &lt;name&gt;" text is what the assertions
    ''' compare.
    ''' </summary>
    Private Sub PutOnServer(ByVal ParamArray names As String())
        For Each n As String In names
            File.WriteAllText(Path.Combine(serverDir, n), "data of " & n)
        Next
    End Sub

    <Test>
    Public Sub FileUpload_SendsEveryFile()
        File.WriteAllText(Path.Combine(local, "a.dxf"), "data of a.dxf")
        File.WriteAllText(Path.Combine(local, "b.dxf"), "data of b.dxf")

        Dim count As Short = clsFtp.fileUPload(New String() {Path.Combine(local, "a.dxf"), Path.Combine(local, "b.dxf")}, _
                                               serverUrl, User, Pass, False, False, True)

        Assert.AreEqual(2, count)
        Assert.AreEqual("data of a.dxf", File.ReadAllText(Path.Combine(serverDir, "a.dxf")))
        Assert.AreEqual("data of b.dxf", File.ReadAllText(Path.Combine(serverDir, "b.dxf")))
    End Sub

    <Test>
    Public Sub FileUpload_SendsMoreFilesThanTheProgressBarsFirstRange()
        ' 102 files, more than the first range of 100 the test name refers to; both the returned
        ' count and the number of files that arrive on the server must be 102.
        Dim files As New List(Of String)
        For i As Integer = 1 To 102
            files.Add(Path.Combine(local, "p" & i & ".dxf"))
            File.WriteAllText(files(files.Count - 1), "data")
        Next

        Assert.AreEqual(102, clsFtp.fileUPload(files.ToArray(), serverUrl, User, Pass, False, False, True))
        Assert.AreEqual(102, Directory.GetFiles(serverDir).Length)
    End Sub

    <Test>
    Public Sub GetFiles_ListsTheServerFolderAndNothingForAnEmptyOne()
        PutOnServer("a.dxf", "b.dxf")
        ' The empty subfolder checks two things: folder names appear in the listing beside files,
        ' and listing an empty folder yields an empty array rather than Nothing.
        Directory.CreateDirectory(Path.Combine(serverDir, "empty"))

        Dim names As String() = clsFtp.getFiles(serverUrl, User, Pass, False, True)

        CollectionAssert.AreEquivalent(New String() {"a.dxf", "b.dxf", "empty"}, names)
        CollectionAssert.IsEmpty(clsFtp.getFiles(serverUrl & "empty/", User, Pass, False, True))
    End Sub

    <Test>
    Public Sub AllfileDownload_FetchesTheListedFiles()
        PutOnServer("a.dxf", "b.dxf")
        Dim names As String() = clsFtp.getFiles(serverUrl, User, Pass, False, True)

        ' With a start index of 0 and two listed names, the call is expected to return 2.
        Dim last As Integer = clsFtp.allfileDownload(0, serverUrl, names, local, User, Pass, False, False, True)

        Assert.AreEqual(2, last)
        Assert.AreEqual("data of a.dxf", File.ReadAllText(Path.Combine(local, "a.dxf")))
        Assert.AreEqual("data of b.dxf", File.ReadAllText(Path.Combine(local, "b.dxf")))
    End Sub

    <Test>
    Public Sub FileDownload_FetchesOneFileAndRefusesAPathOutOfTheFolder()
        PutOnServer("a.dxf")
        ' The outside file sits one level above serverDir, so "../x.dxf" names a real file that a
        ' traversal would reach.
        File.WriteAllText(Path.Combine(TestDir, "ftp", "x.dxf"), "outside")

        Assert.IsTrue(clsFtp.fileDownload(serverUrl, "a.dxf", local, User, Pass, False, False, True))
        Assert.AreEqual("data of a.dxf", File.ReadAllText(Path.Combine(local, "a.dxf")))

        Assert.IsFalse(clsFtp.fileDownload(serverUrl, "../x.dxf", local, User, Pass, False, False, True))
        ' local lives directly under the temp path, so a download that honoured "../" would land
        ' at this spot; it must not exist.
        Assert.IsFalse(File.Exists(Path.Combine(Path.GetTempPath(), "x.dxf")))
    End Sub

    <Test>
    Public Sub DelFiles_RemovesTheFile()
        PutOnServer("a.dxf", "b.dxf")

        ' Names are passed without a path and resolved against serverUrl; the result is checked by
        ' listing the folder again over FTP.
        clsFtp.delFiles(New String() {"a.dxf"}, serverUrl, User, Pass, False, False, True)

        CollectionAssert.AreEquivalent(New String() {"b.dxf"}, clsFtp.getFiles(serverUrl, User, Pass, False, True))
    End Sub

    <Test>
    Public Sub DirectoyUp_UploadsTheTreeUnderTheServerFolder()
        ' The expected server layout mirrors local: top.dxf at the root, tree/c.dxf and
        ' tree/sub/d.dxf below, so subfolders must be created on the server before their files are
        ' sent.
        Dim tree As String = Path.Combine(local, "tree")
        Directory.CreateDirectory(Path.Combine(tree, "sub"))
        File.WriteAllText(Path.Combine(local, "top.dxf"), "data of top.dxf")
        File.WriteAllText(Path.Combine(tree, "c.dxf"), "data of c.dxf")
        File.WriteAllText(Path.Combine(tree, "sub", "d.dxf"), "data of d.dxf")

        '終了時の「処理が終了しました」を閉じる
        Dim closer As New Timer With {.Interval = 200}
        ' The open-forms collection is copied with ToArray first, because closing a form changes
        ' the collection during the loop; Form1 is left open.
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                        If Not TypeOf f Is Form1 Then f.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            ' Unlike the other calls, directoyUp is given the URL without its trailing "/".
            clsFtp.directoyUp(local, serverUrl.TrimEnd("/"c), User, Pass)
        Finally
            ' Stopping the timer in Finally keeps it from closing forms in later tests, even if
            ' the upload throws.
            closer.Stop()
        End Try

        Assert.AreEqual("data of top.dxf", File.ReadAllText(Path.Combine(serverDir, "top.dxf")))
        Assert.AreEqual("data of c.dxf", File.ReadAllText(Path.Combine(serverDir, "tree", "c.dxf")))
        Assert.AreEqual("data of d.dxf", File.ReadAllText(Path.Combine(serverDir, "tree", "sub", "d.dxf")))
    End Sub

    <Test>
    Public Sub WrongPassword_UploadsNothingAndDownloadsNothing()
        File.WriteAllText(Path.Combine(local, "a.dxf"), "data of a.dxf")
        PutOnServer("b.dxf")

        ' A refused login must give a count of 0 and a False download, and the server folder must
        ' stay without a.dxf.
        Assert.AreEqual(0, clsFtp.fileUPload(New String() {Path.Combine(local, "a.dxf")}, serverUrl, User, "wrong", False, False, True))
        Assert.IsFalse(clsFtp.fileDownload(serverUrl, "b.dxf", local, User, "wrong", False, False, True))
        Assert.IsFalse(File.Exists(Path.Combine(serverDir, "a.dxf")))
    End Sub

End Class
