' Draws a flat button with a diagonal gradient background that lightens while the mouse is over
' it, and an image that can switch between a color original and a grayscale copy. Mouse enter and
' leave swap CurrentBrush, CurrentPen and Image between the hover set and the normal set, then
' repaint. OnPaintBackground fills with CurrentBrush, and OnPaint draws the image and any caption.
' The gradients are rebuilt on every resize, and LoadGrayScaleImage must run after Image is
' assigned to fill both image fields.
Imports System.Drawing.Drawing2D

Namespace Controls
Public Class RolloverButton
    Inherits System.Windows.Forms.Button

    Private BGBrush As LinearGradientBrush
    Private BGBrushOver As LinearGradientBrush
    ''' <summary>
    ''' Starts as a plain Gainsboro brush; the constructor then points it at BGBrush, and the mouse
    ''' handlers swap it between BGBrush and BGBrushOver.
    ''' </summary>
    Private CurrentBrush As Brush = New SolidBrush(Color.Gainsboro)
    Private OffPen As Pen
    Private OnPen As Pen
    Private CurrentPen As Pen
    Private OnImage As Image
    Private OffImage As Image

    Private TextBrush As SolidBrush = New SolidBrush(Me.ForeColor)

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Size = New Size(20, 20)
        OffPen = New Pen(Color.DarkGray)
        OnPen = New Pen(Color.LightGray)
        CurrentPen = OffPen
        ' Called directly so both gradient brushes exist before the next line points CurrentBrush
        ' at BGBrush.
        RolloverButton_SizeChanged(Nothing, Nothing)
        CurrentBrush = BGBrush
        Me.Text = ""
        Me.FlatStyle = FlatStyle.Flat
    End Sub

#End Region

    Private Sub Me_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        Try
            CurrentBrush = BGBrushOver
            CurrentPen = OnPen
            ' OnImage is set only by LoadGrayScaleImage, so until that runs, hovering leaves the
            ' button with no image.
            Me.Image = OnImage
            Me.Refresh()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the current Image as the hover version and shows a grayscale copy the rest of the
    ''' time; with no image, both fields become Nothing.
    ''' </summary>
    Public Sub LoadGrayScaleImage()

        OnImage = Me.Image
        If Me.Image Is Nothing Then
            OffImage = Me.Image
        Else
            OffImage = CreateGrayScale(OnImage)
        End If
        Me.Image = OffImage

    End Sub

    Private Function CreateGrayScale(ByVal Img As Image) As Image
        'Used to load GrayScaleImage

        If Img Is Nothing Then
            Return Nothing
        End If

        ' Works on a new Bitmap copy, so the caller's image is left unchanged, and each pixel
        ' keeps its own alpha.
        Dim Bmp As Bitmap = New Bitmap(Img)
        Dim X, Y, Gray, A As Integer

        For Y = 0 To Bmp.Height - 1
            For X = 0 To Bmp.Width - 1
                Dim ThisColor As Color = Bmp.GetPixel(X, Y)
                A = ThisColor.A
                ' Luminance weights 0.3, 0.59 and 0.11 sum to 1, so white stays 255.
                Gray = CInt(ThisColor.R * 0.3 + ThisColor.G * 0.59 + ThisColor.B * 0.11)
                ' For a pixel (200, 100, 50) the sum is 60 + 59 + 5.5 = 124.5, which CInt rounds
                ' to even, giving 124.
                Bmp.SetPixel(X, Y, Color.FromArgb(A, Gray, Gray, Gray))
            Next
        Next

        Return Bmp
    End Function

    Private Sub Me_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Try
            CurrentBrush = BGBrush
            CurrentPen = OffPen
            Me.Image = OffImage
            Me.Refresh()
        Catch
        End Try
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        Try

            If Not Me.ClientRectangle.IsEmpty AndAlso Not CurrentBrush Is Nothing Then
                pevent.Graphics.FillRectangle(CurrentBrush, Me.ClientRectangle)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Draws the image unscaled at the top-left and any caption centered in a 20-pixel strip along
    ''' the bottom; at the default 20 by 20 size, that strip covers the whole button.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        Try
            If Not Me.Image Is Nothing Then
                pevent.Graphics.DrawImage(Me.Image, New PointF(0, 0))
            End If

            If Me.Text <> "" Then
                Dim TextRect As New RectangleF(0, Me.Height - 20, Me.Width, 20)

                Dim SF As New StringFormat()
                SF.Alignment = StringAlignment.Center

                pevent.Graphics.DrawString(Me.Text, Me.Font, TextBrush, TextRect, SF)
                SF.Dispose()
            End If
        Catch
        End Try
    End Sub

    Private Sub RolloverButton_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Try
            ' Gradient bounds are fixed at creation, so both brushes are rebuilt on every resize,
            ' the current one follows, and the old ones are disposed. An empty client area makes
            ' the constructor throw, and the earlier brushes stay in place.
            Dim NewBrush As New LinearGradientBrush(Me.ClientRectangle, Color.White, Color.Gainsboro, LinearGradientMode.ForwardDiagonal)
            Dim NewBrushOver As New LinearGradientBrush(Me.ClientRectangle, Color.White, Color.WhiteSmoke, LinearGradientMode.ForwardDiagonal)
            If CurrentBrush Is BGBrushOver Then CurrentBrush = NewBrushOver Else If CurrentBrush Is BGBrush Then CurrentBrush = NewBrush
            If Not BGBrush Is Nothing Then BGBrush.Dispose() : BGBrushOver.Dispose()
            BGBrush = NewBrush
            BGBrushOver = NewBrushOver
        Catch
        End Try
    End Sub
End Class
End Namespace
