' Wraps Microsoft.Win32 registry access in shared methods that address a key as path & "\" & keys.
' The hive is chosen by name: ClassesRoot, CurrentConfig, CurrentUser, DynData, LocalMachine or
' PerformanceData. writeReg stores a string value, and readReg reads it back, returning an empty
' string when the key cannot be opened. writeCurrentUser2 and readCurrentUser2 form a pair that
' goes one level deeper, to path\keys\subkey under CurrentUser, where a value named ExpandString
' is written and later read back unexpanded. delCurrentUser removes a value and a child key, then
' deletes the whole key tree.
Imports System.Runtime.InteropServices
Imports System.IO
Imports WindowsApplication1.Module1

Public Class clsRegistly

    ''' <summary>
    ''' CreateSubKey opens path\keys for writing and creates any missing level on the way, so a new
    ''' location needs no setup. SetValue with a String stores a string value named subkey,
    ''' replacing any value already there.
    ''' </summary>
    Public Shared Sub writeReg(ByVal rootKey As String, ByVal path As String, _
        ByVal keys As String, ByVal subkey As String, ByVal parame As String)

        Dim rk As Microsoft.Win32.RegistryKey
        Select Case rootKey
            Case Is = "ClassesRoot"
                rk = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(path & "\" & keys)
            Case Is = "CurrentConfig"
                rk = Microsoft.Win32.Registry.CurrentConfig.CreateSubKey(path & "\" & keys)

            Case Is = "CurrentUser"
                rk = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(path & "\" & keys)
            Case Is = "DynData"
                rk = Microsoft.Win32.Registry.DynData.CreateSubKey(path & "\" & keys)
            Case Is = "LocalMachine"
                rk = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(path & "\" & keys)
            Case Is = "PerformanceData"
                rk = Microsoft.Win32.Registry.PerformanceData.CreateSubKey(path & "\" & keys)
        End Select
        rk.SetValue(subkey, parame)
        rk.Close()

    End Sub

    ''' <summary>
    ''' Here subkey names a key, not a value. The key path\keys\subkey gets a REG_EXPAND_SZ value
    ''' named ExpandString holding parame, and a QWORD value named QWord fixed at 1000.
    ''' </summary>
    Public Shared Sub writeCurrentUser2(ByVal path As String, ByVal keys As String, _
       ByVal subkey As String, ByVal parame As String)
        Dim rk2 As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey(path & "\" & keys & "\" & subkey)
        rk2.SetValue("ExpandString", parame, Microsoft.Win32.RegistryValueKind.ExpandString)
        rk2.SetValue("QWord", 1000, Microsoft.Win32.RegistryValueKind.QWord)
        rk2.Close()

    End Sub
    ''' <summary>
    ''' The key is opened read-only (False), so no write access is needed. An unmatched rootKey or a
    ''' missing key leaves rk as Nothing. GetValue then throws, and the Catch turns that into an
    ''' empty string.
    ''' </summary>
    Public Shared Function readReg(ByVal rootKey As String, ByVal path As String, _
        ByVal keys As String, ByVal subkey As String) As String

        Dim rk As Microsoft.Win32.RegistryKey
        Select Case rootKey
            Case Is = "ClassesRoot"
                rk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(path & "\" & keys, False)
            Case Is = "CurrentConfig"
                rk = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(path & "\" & keys, False)
            Case Is = "CurrentUser"
                rk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(path & "\" & keys, False)
            Case Is = "DynData"
                rk = Microsoft.Win32.Registry.DynData.OpenSubKey(path & "\" & keys, False)
            Case Is = "LocalMachine"
                rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(path & "\" & keys, False)
            Case Is = "PerformanceData"
                rk = Microsoft.Win32.Registry.PerformanceData.OpenSubKey(path & "\" & keys, False)
        End Select

        Try
            ' A missing value name makes GetValue return Nothing, and CStr passes that on, so the
            ' caller gets Nothing rather than an exception.
            Dim rc As String = CStr(rk.GetValue(subkey))
            rk.Close()
            Return rc
        Catch ex As Exception
            Return ""

        End Try
    End Function

    ''' <summary>
    ''' Reads the key laid out by writeCurrentUser2, returning Nothing when that key does not exist.
    ''' </summary>
    Public Shared Function readCurrentUser2(ByVal path As String, ByVal keys As String, _
          ByVal subkey As String) As String
        ' CurrentUserの部分
        Dim rk2 As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey(path & "\" & keys & "\" & subkey, False)
        If rk2 Is Nothing Then
            Return Nothing
        End If

        Dim mystr As String

        '%c:\windir%
        mystr = CStr(rk2.GetValue("ExpandString"))
        ' The first read expands environment-variable references, but only the second, raw read is
        ' returned. Callers therefore get the text exactly as writeCurrentUser2 stored it.
        Console.WriteLine(mystr)
        '%windir%
        mystr = CStr(rk2.GetValue("ExpandString", "", Microsoft.Win32.RegistryValueOptions.DoNotExpandEnvironmentNames))
        Console.WriteLine(mystr)

        '値の書き込みや、すべての子キーを閉じる
        rk2.Close()
        Return mystr
    End Function

    ''' <summary>
    ''' path\keys is opened with write access (True), which deleting requires. The value and the
    ''' child key both named subkey are then deleted with False, so a missing one raises no error.
    ''' </summary>
    Public Shared Sub delCurrentUser(ByVal rootKey As String, ByVal path As String, _
           ByVal keys As String, ByVal subkey As String)

        Dim rk As Microsoft.Win32.RegistryKey

        Select Case rootKey
            Case Is = "ClassesRoot"
                rk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(path & "\" & keys, True)
            Case Is = "CurrentConfig"
                rk = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(path & "\" & keys, True)
            Case Is = "CurrentUser"
                rk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(path & "\" & keys, True)
            Case Is = "DynData"
                rk = Microsoft.Win32.Registry.DynData.OpenSubKey(path & "\" & keys, True)
            Case Is = "LocalMachine"
                rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(path & "\" & keys, True)
            Case Is = "PerformanceData"
                rk = Microsoft.Win32.Registry.PerformanceData.OpenSubKey(path & "\" & keys, True)
        End Select

        ' A missing key leaves rk as Nothing, and there is nothing to delete.
        If rk Is Nothing Then Exit Sub
        '値の削除
        rk.DeleteValue(subkey, False)
        '子キーの削除
        rk.DeleteSubKey(subkey, False)
        ' The handle is closed before DeleteSubKeyTree removes that same key. DeleteSubKeyTree
        ' gets its hive from Enum.Parse on rootKey, which throws for any name that is not a
        ' RegistryHive member.
        rk.Close()

        ' This removes the key path\keys and every child key under it, in the hive rootKey names.
        Microsoft.Win32.RegistryKey.OpenBaseKey([Enum].Parse(GetType(Microsoft.Win32.RegistryHive), rootKey), _
            Microsoft.Win32.RegistryView.Default).DeleteSubKeyTree(path & "\" & keys, False)

        ' After the tree is deleted, reopening read-only normally yields Nothing. Any handle that
        ' is still returned is closed at once.
        Select Case rootKey
            Case Is = "ClassesRoot"
                rk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(path & "\" & keys)
            Case Is = "CurrentConfig"
                rk = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(path & "\" & keys)
            Case Is = "CurrentUser"
                rk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(path & "\" & keys)
            Case Is = "DynData"
                rk = Microsoft.Win32.Registry.DynData.OpenSubKey(path & "\" & keys)
            Case Is = "LocalMachine"
                rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(path & "\" & keys)
            Case Is = "PerformanceData"
                rk = Microsoft.Win32.Registry.PerformanceData.OpenSubKey(path & "\" & keys)
        End Select
        If Not rk Is Nothing Then rk.Close()

    End Sub
End Class
