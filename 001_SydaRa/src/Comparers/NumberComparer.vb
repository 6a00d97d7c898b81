Namespace Comparers
Public Class NumberComparer
    Implements IComparer

    Public SortOrder As SortOrder = SortOrder.Ascending
    Public SortColumn As Integer = 0

    ''' <summary>
    ''' Reads cell SortColumn of each item, which must exist or SubItems throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Overridable Function Compare(ByVal X As Object, ByVal Y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim XItem As ListViewItem = CType(X, ListViewItem)
        Dim YItem As ListViewItem = CType(Y, ListViewItem)
        ' Numeric parsing puts "9" before "10", where text order would put "10" first; empty or
        ' non-numeric cells count as 0.
        Dim XNumber As Double = SydaRa.Conversion.ToDouble(XItem.SubItems(Me.SortColumn).Text)
        Dim YNumber As Double = SydaRa.Conversion.ToDouble(YItem.SubItems(Me.SortColumn).Text)

        If Me.SortOrder = SortOrder.Ascending Then
            If XNumber > YNumber Then : Return 1 : ElseIf XNumber = YNumber Then : Return 0 : Else : Return -1 : End If
        Else
            ' Any SortOrder other than Ascending, None included, reverses the order.
            If XNumber > YNumber Then : Return -1 : ElseIf XNumber = YNumber Then : Return 0 : Else : Return 1 : End If
        End If

    End Function

End Class
End Namespace
