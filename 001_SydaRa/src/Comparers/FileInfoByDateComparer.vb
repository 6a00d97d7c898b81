Imports System.IO

Namespace Comparers
Public Class FileInfoByDateComparer
    Implements IComparer

    Public SortOrder As SortOrder = SortOrder.Ascending

    Public Overridable Function Compare(ByVal X As Object, ByVal Y As Object) As Integer Implements System.Collections.IComparer.Compare

        ' Both arguments must be FileInfo objects, or CType throws InvalidCastException.
        Dim XFile As FileInfo = CType(X, FileInfo)
        Dim YFile As FileInfo = CType(Y, FileInfo)
        ' LastWriteTime is in local time, so files sort oldest first when ascending.
        Dim XDate As Date = XFile.LastWriteTime
        Dim YDate As Date = YFile.LastWriteTime

        If Me.SortOrder = SortOrder.Ascending Then
            Return Date.Compare(XDate, YDate)
        Else
            ' Any other SortOrder, including None, reverses the order by swapping the arguments.
            Return Date.Compare(YDate, XDate)
        End If

    End Function

End Class
End Namespace
