''' <summary>
''' Compares clsArrangement objects by the field chosen in Key, returning -1, 0 or 1 for lengths,
''' and negates the result when Order is Descending; elmColor has no branch, so it returns 0.
''' </summary>
Public Class MyComparer
    Implements IComparer

    Public Order As SortOrder = SortOrder.Ascending

    Public Enum SortKey
        elmKind
        elmLenght
        elmColor
    End Enum

    Public Key As SortKey = SortKey.elmLenght

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim cX As clsArrangement = x
        Dim cY As clsArrangement = y

        Dim result As Integer

        If (Key = SortKey.elmKind) Then
            result = String.Compare(cX.elmKind, cY.elmKind)
        ElseIf (Key = SortKey.elmLenght) Then
            ' Math.Sign reduces the difference to -1, 0 or 1, e.g. lengths 7 and 3 give 1.
            result = Math.Sign(cX.elmLenght - cY.elmLenght)
        End If

        If (Order = SortOrder.Descending) Then
            ' Negating reverses the order, so the longer item sorts first.
            result = -result
        ElseIf (Order = SortOrder.Ascending) Then
            result = result
        End If

        Return (result)
    End Function

End Class
