''' <summary>
''' 集計用の要素（種類、長さ、色）。MyComparer で並べ替えて elemSoat で数える。
''' </summary>
Public Class clsArrangement
    Public elmKind As String
    Public elmLenght As Single
    Public elmColor As Single

    ''' <summary>
    ''' Copies the three arguments into the public fields unchanged, with no checks, so an empty or
    ''' Nothing kind is kept as given.
    ''' </summary>
    Public Sub New(ByVal kind As String, ByVal lenght As Single, ByVal color As Single)
        elmKind = kind
        elmLenght = lenght
        elmColor = color
    End Sub
End Class
