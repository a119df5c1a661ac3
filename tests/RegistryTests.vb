''' <summary>
''' clsRegistly を Mono のレジストリ（~/.mono/registry）で試す。
''' </summary>
<TestFixture>
Public Class RegistryTests

    <Test>
    Public Sub WriteReg_ReadRegGivesTheValueBackAndEmptyForAMissingKey()
        Dim keys As String = Guid.NewGuid().ToString("N")
        Try
            clsRegistly.writeReg("CurrentUser", "Software\DXF_edit_test", keys, "name", "値1")

            Assert.AreEqual("値1", clsRegistly.readReg("CurrentUser", "Software\DXF_edit_test", keys, "name"))
            Assert.AreEqual("", clsRegistly.readReg("CurrentUser", "Software\DXF_edit_test", keys & "x", "name"))
        Finally
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\DXF_edit_test")
        End Try
    End Sub

    <Test>
    Public Sub CurrentUser2Set_LeavesNoSoftwareTestBehind()
        clsRegistly.writeReg("CurrentUser", "Software", "test", "string", "x")
        clsRegistly.writeCurrentUser2("Software", "test", "sub", "x")
        Using written As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\test\sub")
            Assert.AreEqual(1000L, written.GetValue("QWord"))
        End Using
        clsRegistly.readCurrentUser2("Software", "test", "sub")

        clsRegistly.delCurrentUser("CurrentUser", "Software", "test", "sub")

        Assert.IsNull(Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\test"))
    End Sub

End Class
