Imports System.IO

Namespace Comparers
Public Class FileInfoByDateComparer
    Implements IComparer

    Public SortOrder As SortOrder = SortOrder.Ascending

    Public Overridable Function Compare(ByVal X As Object, ByVal Y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim z As FileInfo = CType(X, FileInfo)
        Dim y1 As FileInfo = CType(Y, FileInfo)
        Dim x1 As Date = z.LastWriteTime
        Dim y2 As Date = y1.LastWriteTime

        If Me.SortOrder = SortOrder.Ascending Then
            Return Date.Compare(x1, y2)
        Else
            Return Date.Compare(y2, x1)
        End If

    End Function

End Class
End Namespace
