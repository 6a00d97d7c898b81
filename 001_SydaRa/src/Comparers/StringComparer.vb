Namespace Comparers
Public Class StringComparer
    Implements IComparer

    Public SortOrder As SortOrder = SortOrder.Ascending
    Public SortColumn As Integer = 0

    ''' <summary>
    ''' String.Compare with two strings is culture-sensitive and case-sensitive, so the order
    ''' follows the current culture's collation rules.
    ''' </summary>
    Public Overridable Function Compare(ByVal X As Object, ByVal Y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim XItem As ListViewItem = CType(X, ListViewItem)
        Dim YItem As ListViewItem = CType(Y, ListViewItem)
        Dim XText As String = SydaRa.Conversion.ToText(XItem.SubItems(Me.SortColumn).Text)
        Dim YText As String = SydaRa.Conversion.ToText(YItem.SubItems(Me.SortColumn).Text)

        If Me.SortOrder = SortOrder.Ascending Then
            Return String.Compare(XText, YText)
        Else
            ' Descending swaps the two texts rather than negating the result; None counts as
            ' descending.
            Return String.Compare(YText, XText)
        End If


    End Function

End Class
End Namespace
