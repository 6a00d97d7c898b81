Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace CS
    ''' <summary>
    ''' Blurs rectangles of its own copy of a bitmap with a box blur; Dispose frees that copy.
    ''' </summary>
    Public Class BitmapBlur
        Implements IDisposable

        Private Const Radius As Integer = 4
        Public Bitmap As Bitmap

        Public Sub New(ByVal Img As Bitmap)
            Bitmap = New Bitmap(Img)
        End Sub

        ''' <summary>
        ''' Blurs the rectangle between the two points, clipped to the bitmap.
        ''' </summary>
        Public Sub MakeBlur(ByVal P1 As Point, ByVal P2 As Point)
            Dim R As Rectangle = Rectangle.FromLTRB(Math.Min(P1.X, P2.X), Math.Min(P1.Y, P2.Y), Math.Max(P1.X, P2.X), Math.Max(P1.Y, P2.Y))
            R.Intersect(New Rectangle(0, 0, Bitmap.Width, Bitmap.Height))
            If R.Width = 0 OrElse R.Height = 0 Then Exit Sub

            Dim Data As BitmapData = Bitmap.LockBits(New Rectangle(0, 0, Bitmap.Width, Bitmap.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
            Dim RowLength As Integer = Data.Stride \ 4
            Dim Pixels(RowLength * Bitmap.Height - 1) As Integer
            Marshal.Copy(Data.Scan0, Pixels, 0, Pixels.Length)
            ' Rows first, then columns: the two passes make a square box average.
            Dim Corner As Integer = R.Y * RowLength + R.X
            BlurLines(Pixels, R.Height, Corner, RowLength, R.Width, 1)
            BlurLines(Pixels, R.Width, Corner, 1, R.Height, RowLength)
            Marshal.Copy(Pixels, 0, Data.Scan0, Pixels.Length)
            Bitmap.UnlockBits(Data)
        End Sub

        ''' <summary>
        ''' Replaces each pixel of LineCount lines, each Length pixels long from First on, by the
        ''' average of the pixels within Radius of it on its line.
        ''' </summary>
        Private Sub BlurLines(ByVal Pixels() As Integer, ByVal LineCount As Integer, ByVal First As Integer, ByVal LineStep As Integer, ByVal Length As Integer, ByVal PixelStep As Integer)
            Dim Line(Length - 1) As Integer
            For L As Integer = 0 To LineCount - 1
                Dim Start As Integer = First + L * LineStep
                For i As Integer = 0 To Length - 1
                    Line(i) = Pixels(Start + i * PixelStep)
                Next
                For i As Integer = 0 To Length - 1
                    Dim A As Integer = 0, Red As Integer = 0, Green As Integer = 0, Blue As Integer = 0, N As Integer = 0
                    For j As Integer = Math.Max(0, i - Radius) To Math.Min(Length - 1, i + Radius)
                        A += (Line(j) >> 24) And &HFF
                        Red += (Line(j) >> 16) And &HFF
                        Green += (Line(j) >> 8) And &HFF
                        Blue += Line(j) And &HFF
                        N += 1
                    Next
                    Pixels(Start + i * PixelStep) = ((A \ N) << 24) Or ((Red \ N) << 16) Or ((Green \ N) << 8) Or (Blue \ N)
                Next
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not Bitmap Is Nothing Then Bitmap.Dispose()
        End Sub

    End Class
End Namespace
