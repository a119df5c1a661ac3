''' <summary>
''' clsRegistly を Mono のレジストリ（~/.mono/registry）で試す。
''' </summary>
<TestFixture>
Public Class RegistryTests

    <Test>
    Public Sub WriteReg_ReadRegGivesTheValueBackAndEmptyForAMissingKey()
        ' A GUID subkey keeps runs apart; everything under Software\DXF_edit_test is removed in
        ' Finally.
        Dim keys As String = Guid.NewGuid().ToString("N")
        Try
            clsRegistly.writeReg("CurrentUser", "Software\DXF_edit_test", keys, "name", "値1")

            Assert.AreEqual("値1", clsRegistly.readReg("CurrentUser", "Software\DXF_edit_test", keys, "name"))
            ' A missing key reads back as "", not Nothing.
            Assert.AreEqual("", clsRegistly.readReg("CurrentUser", "Software\DXF_edit_test", keys & "x", "name"))
        Finally
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\DXF_edit_test")
        End Try
    End Sub

    <Test>
    Public Sub CurrentUser2_WritesReadsAndDeletesTheGivenKeyOnly()
        Dim keys As String = Guid.NewGuid().ToString("N")
        Try
            ' The sibling key "other" shows that the delete below removes only the given key.
            clsRegistly.writeReg("CurrentUser", "Software\DXF_edit_test", "other", "name", "x")
            clsRegistly.writeCurrentUser2("Software\DXF_edit_test", keys, "sub", "%windir%\dxf")
            Using written As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\DXF_edit_test\" & keys & "\sub")
                ' writeCurrentUser2 also stores a QWord 1000; 1000L is needed because AreEqual
                ' also compares the boxed Long's type.
                Assert.AreEqual(1000L, written.GetValue("QWord"))
            End Using
            ' The %windir% text comes back unexpanded.
            Assert.AreEqual("%windir%\dxf", clsRegistly.readCurrentUser2("Software\DXF_edit_test", keys, "sub"))

            clsRegistly.delCurrentUser("CurrentUser", "Software\DXF_edit_test", keys, "sub")
            '無いキーの削除は何もしない
            clsRegistly.delCurrentUser("CurrentUser", "Software\DXF_edit_test", keys, "sub")

            ' The whole GUID key is gone, not only "sub".
            Assert.IsNull(Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\DXF_edit_test\" & keys))
            Assert.AreEqual("x", clsRegistly.readReg("CurrentUser", "Software\DXF_edit_test", "other", "name"))
        Finally
            ' False suppresses the error when the tree is already missing.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\DXF_edit_test", False)
        End Try
    End Sub

End Class
