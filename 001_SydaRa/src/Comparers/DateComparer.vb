Namespace Comparers
Public Class DateComparer
    Implements IComparer
    
    Public SortOrder As SortOrder = Windows.Forms.SortOrder.Ascending
    Public SortColumn As Integer = 0

    Public Overridable Function Compare(ByVal X As Object, ByVal Y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim z As ListViewItem = CType(X, ListViewItem)
        Dim y1 As ListViewItem = CType(Y, ListViewItem)
        Dim x1 As Date = SydaRa.Conversion.ToDate(z.SubItems(Me.SortColumn).Text)
        Dim y2 As Date = SydaRa.Conversion.ToDate(y1.SubItems(Me.SortColumn).Text)

        If Me.SortOrder = SortOrder.Ascending Then
            Return Date.Compare(x1, y2)
        Else
            Return Date.Compare(y2, x1)
        End If

    End Function
End Class
End Namespace
