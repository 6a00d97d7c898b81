Namespace Comparers
Public Class NumberComparer
    Implements IComparer

    Public SortOrder As SortOrder = SortOrder.Ascending
    Public SortColumn As Integer = 0

    Public Overridable Function Compare(ByVal X As Object, ByVal Y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim i As ListViewItem = CType(X, ListViewItem)
        Dim s As ListViewItem = CType(Y, ListViewItem)
        Dim _x As Double = SydaRa.Conversion.ToDouble(i.SubItems(Me.SortColumn).Text)
        Dim _y As Double = SydaRa.Conversion.ToDouble(s.SubItems(Me.SortColumn).Text)

        If Me.SortOrder = SortOrder.Ascending Then
            If _x > _y Then : Return 1 : ElseIf _x = _y Then : Return 0 : Else : Return -1 : End If
        Else
            If _x > _y Then : Return -1 : ElseIf _x = _y Then : Return 0 : Else : Return 1 : End If
        End If

    End Function

End Class
End Namespace
