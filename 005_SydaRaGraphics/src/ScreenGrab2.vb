''' <summary>
''' Captures the screen.
''' </summary>
Public Class ScreenGrab2

    ''' <summary>
    ''' Returns an image of the whole virtual screen, across all monitors.
    ''' </summary>
    Public Shared Function CaptureScreen() As Image
        Dim Bounds As Rectangle = SystemInformation.VirtualScreen
        Dim Bmp As New Bitmap(Bounds.Width, Bounds.Height)
        Dim G As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Bmp)
        G.CopyFromScreen(Bounds.Location, Point.Empty, Bounds.Size)
        G.Dispose()
        Return Bmp
    End Function

End Class
