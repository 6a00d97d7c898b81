Namespace Comparers
Public Class StringComparer
    Implements IComparer

    Public SortOrder As SortOrder = SortOrder.Ascending
    Public SortColumn As Integer = 0

    Public Overridable Function Compare(ByVal X As Object, ByVal Y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim i As ListViewItem = CType(X, ListViewItem)
        Dim s As ListViewItem = CType(Y, ListViewItem)
        Dim _x As String = SydaRa.Conversion.ToText(i.SubItems(Me.SortColumn).Text)
        Dim _y As String = SydaRa.Conversion.ToText(s.SubItems(Me.SortColumn).Text)

        If Me.SortOrder = SortOrder.Ascending Then
            Return String.Compare(_x, _y)
        Else
            Return String.Compare(_y, _x)
        End If


    End Function

End Class
End Namespace
