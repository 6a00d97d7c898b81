Namespace Comparers
''' <summary>
''' Sorts ListViewItem objects by the date in one cell, oldest first unless SortOrder asks
''' otherwise.
''' </summary>
Public Class DateComparer
    Implements IComparer
    
    Public SortOrder As SortOrder = Windows.Forms.SortOrder.Ascending
    Public SortColumn As Integer = 0

    Public Overridable Function Compare(ByVal X As Object, ByVal Y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim XItem As ListViewItem = CType(X, ListViewItem)
        Dim YItem As ListViewItem = CType(Y, ListViewItem)
        ' Cells that are empty or not a date convert to the default Date, so they sort first when
        ' ascending.
        Dim XDate As Date = SydaRa.Conversion.ToDate(XItem.SubItems(Me.SortColumn).Text)
        Dim YDate As Date = SydaRa.Conversion.ToDate(YItem.SubItems(Me.SortColumn).Text)

        If Me.SortOrder = SortOrder.Ascending Then
            Return Date.Compare(XDate, YDate)
        Else
            ' Any SortOrder other than Ascending, None included, swaps the arguments.
            Return Date.Compare(YDate, XDate)
        End If

    End Function
End Class
End Namespace
