' Frames in-place bitmap edits as lock, edit, unlock. Execute rejects pixel formats other than
' 24bpp RGB and 32bpp ARGB, records the size and the bytes per pixel, and locks the whole bitmap
' for read and write. It then runs the subclass's _Execute and unlocks the bitmap in Finally, even
' if _Execute throws. Subclasses read and write pixels through GetPixel and SetPixel, which
' address the locked memory directly, so those calls work only while _Execute runs. The edited
' bitmap is the caller's own object, which Result also returns.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging

Namespace Editing
Public MustInherit Class ImageEditorBase

    Private Bmp As Bitmap
    Protected Ptr As IntPtr
    Protected Width As Integer
    Protected Height As Integer
    Protected NumberOfBytes As Integer
    Protected Pixels As Byte()

    Protected BmpData As BitmapData
    Protected Advance As Integer      'bytes per pixel depends on PixelFormat


    Protected MustOverride Sub _Execute()

    Public ReadOnly Property Result() As Bitmap
        Get
            Return Bmp
        End Get
    End Property
    Protected Sub LockBitmap()
        BmpData = Bmp.LockBits(New Rectangle(0, 0, Width, Height), Drawing.Imaging.ImageLockMode.ReadWrite, Bmp.PixelFormat)
    End Sub
    Private Sub UnlockBitmap()
        Bmp.UnlockBits(BmpData)
    End Sub
    Public Function Execute(ByVal Img As Bitmap) As Object
        If Img.PixelFormat <> PixelFormat.Format24bppRgb And Img.PixelFormat <> PixelFormat.Format32bppArgb Then
            Throw New Exception("Only pixel formats 24bppRgb and 32bppArgb are supported")
        End If

        Bmp = Img

        Width = Bmp.Width
        Height = Bmp.Height

        NumberOfBytes = Width * Height
        Advance = CType(IIf(Bmp.PixelFormat = PixelFormat.Format24bppRgb, 3, 4), System.Int32)

        LockBitmap()
        Try
            _Execute()
        Finally
            UnlockBitmap()
        End Try
    End Function

    Protected Function GetPixel(ByVal X As Integer, ByVal Y As Integer) As Color
        ' Rows are Stride bytes apart, which can exceed Width * Advance because of row padding;
        ' channels are stored blue, green, red, so red sits at offset 2.
        Dim StartOfLine As Integer = Y * BmpData.Stride
        Dim StartOfPixel As Integer = X * Advance

        Dim R As Byte = Marshal.ReadByte(BmpData.Scan0, StartOfLine + StartOfPixel + 2)
        Dim G As Byte = Marshal.ReadByte(BmpData.Scan0, StartOfLine + StartOfPixel + 1)
        Dim B As Byte = Marshal.ReadByte(BmpData.Scan0, StartOfLine + StartOfPixel)

        ' Alpha is always reported as 255, even for 32bpp images, and SetPixel writes no alpha
        ' byte.
        Return Color.FromArgb(255, R, G, B)
    End Function
    Protected Sub SetPixel(ByVal X As Integer, ByVal Y As Integer, ByVal C As Color)
        Dim StartOfLine As Integer = Y * BmpData.Stride
        Dim StartOfPixel As Integer = X * Advance

        Marshal.WriteByte(BmpData.Scan0, StartOfLine + StartOfPixel + 2, C.R)
        Marshal.WriteByte(BmpData.Scan0, StartOfLine + StartOfPixel + 1, C.G)
        Marshal.WriteByte(BmpData.Scan0, StartOfLine + StartOfPixel, C.B)
    End Sub

End Class
End Namespace
