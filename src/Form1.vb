''' <summary>
''' Button1 opens a chosen file with a new clsMainRead, calls readDxf_new and shows the co member of
''' its result in TextBox1. Button2 passes a chosen save path to a new clsFileOperate's writedxf.
''' Cancelling either dialog does nothing.
''' </summary>
Public Class Form1

    'DXFファイルを開いて要素の集計を表示する
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim mRead As New clsMainRead
            TextBox1.Text = mRead.readDxf_new(OpenFileDialog1.FileName).co
        End If
    End Sub

    '読み込んだ図形をDXFファイルに保存する
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim fOpe As New clsFileOperate
            fOpe.writedxf(SaveFileDialog1.FileName)
        End If
    End Sub

End Class
