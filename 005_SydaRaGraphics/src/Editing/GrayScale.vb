' Grays the bitmap that the base class has locked by setting each pixel's red, green and blue to
' their integer average.
Namespace Editing
Public Class GrayScale
    Inherits ImageEditorBase

    Protected Overrides Sub _Execute()
        Dim C, NewC As Color
        Dim NewPixel As Byte

        For Y As Integer = 0 To Height - 1
            For X As Integer = 0 To Width - 1
                C = Me.GetPixel(X, Y)
                ' Integer division truncates the average, so (10, 20, 31) sums to 61 and gives 20.
                NewPixel = CInt((CInt(C.R) + CInt(C.G) + CInt(C.B)) \ 3)

                NewC = Color.FromArgb(C.A, NewPixel, NewPixel, NewPixel)
                Me.SetPixel(X, Y, NewC)
            Next
        Next
    End Sub

End Class
End Namespace
