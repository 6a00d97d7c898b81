''' <summary>
''' Shows a pop-up balloon form beside a control: a yellow arrow pointing at the control joined to a
''' rounded text panel, with the form's Region clipped to both shapes. ShowTip disposes the previous
''' balloon held in the shared FrmHighlight and creates a new one. SetPosition places it and picks
''' the rotation Angle, and CreateHighlightRegion then rebuilds the shape for that angle. The
''' balloon follows the owning form as it moves. A one-second timer closes it after ten ticks and
''' pauses while the mouse is over it. A left click closes it at once, and MIHideTips raises
''' RequestHideTips before closing.
''' </summary>
Public Class Highlight
    Inherits System.Windows.Forms.Form

    Private HighlightPath As Drawing2D.GraphicsPath
    Private HighlightBrush As Drawing2D.PathGradientBrush
    Private TextAreaBrush As Drawing2D.PathGradientBrush
    Private TextAreaPath As Drawing2D.GraphicsPath
    Private TextRectangle As RectangleF
    Private CurrentPosition As Point
    Public BorderPen As Pen = New Pen(Color.DimGray, 2)
    Public TextBrush As SolidBrush = New SolidBrush(Color.Black)

    Private ParentControl As Control
    Private Align As HighlightAlign
    Private Angle As Integer
    Public Shared Event RequestHideTips()
    Private TimerTickCount As Integer = 0
    Public Shared Property HideTips As Boolean = False
    Public Shared WithEvents FrmHighlight As Highlight
    Private WithEvents FadeOutTimer As Timer


    Public Enum HighlightAlign
        Left
        Right
        Top
        Bottom
    End Enum

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        Try


            ' Angle is still 0 here, so this first shape is provisional; ShowTip rebuilds it once
            ' SetPosition has chosen the real angle.
            CreateHighlightRegion()


            ' Double buffering with all painting in WM_PAINT avoids flicker from a separate
            ' background erase, and ResizeRedraw repaints the whole shape on every resize.
            Me.SetStyle(ControlStyles.DoubleBuffer, True)
            Me.SetStyle(ControlStyles.ResizeRedraw, True)
            Me.SetStyle(ControlStyles.UserPaint, True)
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)


        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Unless HideTips is set, shows one balloon with Text beside ParentControl on the side asked
    ''' for. It stays beside the control as the control's form moves, and closes after ten ticks
    ''' of its fade-out timer.
    ''' </summary>
    Public Shared Sub ShowTip(ByVal ParentControl As Control, ByVal Text As String, ByVal Align As HighlightAlign)
        If HideTips Then Exit Sub
        DisposeSharedComponents()
        Dim Balloon As New Highlight
        FrmHighlight = Balloon
        Balloon.ParentControl = ParentControl
        Balloon.Align = Align
        Balloon.Text = Text
        ' Must come before CreateHighlightRegion, because it is what sets Angle.
        Balloon.SetPosition()
        Balloon.CreateHighlightRegion()
        ' ParentControl must already sit on a form, since the result of FindForm is used directly.
        Dim ParentForm As Form = ParentControl.FindForm
        AddHandler ParentForm.Move, AddressOf Balloon.OnParentMoved
        ' Unhooking on Disposed stops the form's Move event from repositioning a balloon that has
        ' already closed.
        AddHandler Balloon.Disposed, Sub() RemoveHandler ParentForm.Move, AddressOf Balloon.OnParentMoved
        ' With a 1000 ms interval and a ten-tick limit, the balloon stays open for about ten
        ' seconds of time without the mouse over it.
        Balloon.FadeOutTimer = New Timer With {.Interval = 1000}
        Balloon.FadeOutTimer.Start()
        Balloon.Show()
    End Sub

    Public Shared Sub DisposeSharedComponents()
        If Not FrmHighlight Is Nothing Then
            FrmHighlight.Dispose()
        End If
    End Sub

    Public Sub CreateHighlightRegion()


        ' Define HighlightPath
        Dim TabStemLength As Integer = Me.Height \ 10
        Dim TabHeight As Integer = Me.Height \ 7
        Dim WidestPoint As Integer = Me.Height \ 3
        Dim CentralOffset As Integer = Me.Width \ 2
        Dim HeightOfRectangle As Integer = Me.Height \ 2
        Dim TextAreaTop As Integer = Me.Height \ 4

        ' Matrix to skew and translate the TextArea if shape needs flipped horizontally
        Dim TextAreaShapeMatrix As Drawing2D.Matrix

        ' Matrix to rotate the highlight path 
        Dim RotationMatrix As Drawing2D.Matrix
        ' Point at which rotation takes place
        Dim PointOfRotation As PointF

        HighlightPath = New Drawing2D.GraphicsPath

        Dim HighlightShape As Drawing2D.GraphicsPath


        With HighlightPath
            ' For Height 140: stem 14, tab 20 and widest 46 give a right-pointing arrow with its
            ' shaft at y 34 to 106, its head at y 14 to 126, and its tip at (106, 70).
            .AddLine(TabStemLength, TabHeight + TabStemLength, WidestPoint + TabStemLength, TabHeight + TabStemLength)
            .AddLine(WidestPoint + TabStemLength, TabStemLength, WidestPoint * 2 + TabStemLength, Me.Height \ 2)
            .AddLine(WidestPoint * 2 + TabStemLength, Me.Height \ 2, WidestPoint + TabStemLength, Me.Height - TabStemLength)
            .AddLine(WidestPoint + TabStemLength, Me.Height - TabHeight - TabStemLength, TabStemLength, Me.Height - TabHeight - TabStemLength)
            .CloseFigure()
        End With

        RotationMatrix = New Drawing2D.Matrix

        PointOfRotation = New PointF(WidestPoint + TabStemLength, Me.Height \ 2)
        ' The arrow turns about the base of its head, clockwise on screen, so 10 degrees points
        ' right, 80 down, 170 left and 280 up.
        RotationMatrix.RotateAt(Angle, PointOfRotation)

        ' For angles pointing right, down or up, the arrow is moved right by Width - CentralOffset
        ' - TabStemLength (86 for Width 200), leaving the text panel on the left; otherwise the
        ' panel is moved instead.
        If Angle > 270 Or Angle < 90 Then
            RotationMatrix.Translate(Me.Width - CentralOffset - TabStemLength, 0, Drawing2D.MatrixOrder.Append)
        End If

        HighlightPath.Transform(RotationMatrix)

        ' TextAreaPath is the rounded rectangle on which text sits


        ' TextAreaPath is actually a rounded rect made from 4 arcs pasted together

        Dim ArcSize As Integer = 15


        TextAreaPath = New Drawing2D.GraphicsPath

        ' Corner arcs of size 15 make the panel span x 0 to CentralOffset + 15 and y TextAreaTop
        ' to TextAreaTop + HeightOfRectangle + 15, so Width 200 by Height 140 gives about 0 to 115
        ' by 35 to 120.
        TextAreaPath.AddArc(0, TextAreaTop, ArcSize, ArcSize, 180, 90)
        TextAreaPath.AddArc(CentralOffset, TextAreaTop, ArcSize, ArcSize, 270, 90)
        TextAreaPath.AddArc(CentralOffset, TextAreaTop + HeightOfRectangle, ArcSize, ArcSize, 0, 90)
        TextAreaPath.AddArc(0, TextAreaTop + HeightOfRectangle, ArcSize, ArcSize, 90, 90)
        TextAreaPath.CloseFigure()

        ' Move TextAreaPath 
        If Angle <= 270 And Angle >= 90 Then
            TextAreaShapeMatrix = New Drawing2D.Matrix
            TextAreaShapeMatrix.Translate(Me.Width - CentralOffset - TabStemLength, 0)
            TextAreaPath.Transform(TextAreaShapeMatrix)
        End If

        ' The text box is the panel's bounds inset by 5 on each side; in the example above, about
        ' (5, 40) with size 105 by 75.
        TextRectangle = TextAreaPath.GetBounds

        Dim TextMargin As Integer = 5

        TextRectangle.X += TextMargin
        TextRectangle.Y += TextMargin
        TextRectangle.Width -= TextMargin * 2
        TextRectangle.Height -= TextMargin * 2


        ' Both Paths must be added together to create region

        HighlightShape = New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)

        HighlightShape.AddPath(HighlightPath, False)
        HighlightShape.AddPath(TextAreaPath, False)

        Me.Region = New Region(HighlightShape)

        ' The arrow is shaded from a yellow center to gold at its outline, and the panel from
        ' white to Gainsboro.
        HighlightBrush = New Drawing2D.PathGradientBrush(HighlightPath)

        With HighlightBrush
            .CenterColor = Color.Yellow
            .SurroundColors = New Color() {Color.Gold}
        End With

        TextAreaBrush = New Drawing2D.PathGradientBrush(TextAreaPath)
        With TextAreaBrush
            .CenterColor = Color.White
            .SurroundColors = New Color() {Color.Gainsboro}
        End With

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Try
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality


            If Not HighlightPath Is Nothing Then
                If Not HighlightBrush Is Nothing Then
                    e.Graphics.FillPath(HighlightBrush, HighlightPath)
                End If

                If Not BorderPen Is Nothing Then
                    e.Graphics.DrawPath(BorderPen, HighlightPath)
                End If
            End If

            If Not TextAreaPath Is Nothing Then
                If Not TextAreaBrush Is Nothing Then
                    e.Graphics.FillPath(TextAreaBrush, TextAreaPath)
                End If

                If Not BorderPen Is Nothing Then
                    e.Graphics.DrawPath(BorderPen, TextAreaPath)
                End If
            End If

            ' Drawn last, over both fills; the rectangle wraps the text inside the panel.
            e.Graphics.DrawString(Me.Text, Me.Font, TextBrush, TextRectangle)

        Catch
        End Try

    End Sub

    Private Sub FadeOutTimer_Elapsed(ByVal sender As Object, ByVal e As System.EventArgs) Handles FadeOutTimer.Tick

        TimerTickCount += 1
        ' The count is never reset, so pausing on hover only delays closing and the total stays at
        ' ten ticks.
        If TimerTickCount < 10 Then Exit Sub
        Me.Dispose()

    End Sub

    Private Sub MIHideTips_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIHideTips.Click

        ' Raised before Dispose so handlers run while this balloon still exists.
        RaiseEvent RequestHideTips()
        Me.Dispose()

    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dispose()
            Exit Sub
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            ' The menu opens at the click point, given in the balloon's own coordinates.
            CMMain.Show(Me, New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub SetPosition()

        Dim ScreenPos As Point = ParentControl.PointToScreen(New Point(0, 0))


        Select Case Align
            Case HighlightAlign.Top
                ' Puts three quarters of the balloon's width to the left of the control's center;
                ' for a control at x 300 with width 80 and a balloon 200 wide, Left is 300 - 150 +
                ' 40 = 190.
                Me.Left = ScreenPos.X - (Me.Width * 3 \ 4) + (ParentControl.Width \ 2)
                Me.Top = ScreenPos.Y - Me.Height
                Angle = 80

            Case HighlightAlign.Bottom
                Me.Left = ScreenPos.X - (Me.Width * 3 \ 4) + (ParentControl.Width \ 2)
                Me.Top = ScreenPos.Y + ParentControl.Height
                Angle = 280

            Case HighlightAlign.Left
                Me.Left = ScreenPos.X - Me.Width
                ' Left and Right balloons are centered on the control's top edge, not on its
                ' middle.
                Me.Top = ScreenPos.Y - (Me.Height \ 2)

                Angle = 10
            Case HighlightAlign.Right
                Me.Left = ScreenPos.X + ParentControl.Width
                Me.Top = ScreenPos.Y - (Me.Height \ 2)
                Angle = 170

        End Select

    End Sub

    Private Sub OnParentMoved(ByVal Obj As Object, ByVal E As System.EventArgs)
        ' Only moves the form; Angle and shape stay as ShowTip built them.
        SetPosition()
    End Sub

#Region "Timer/Highlight mouse events"

    Private Sub Highlight_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter

        If Not FadeOutTimer Is Nothing Then
            FadeOutTimer.Stop()
        End If

    End Sub

    Private Sub Highlight_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        If Not FadeOutTimer Is Nothing Then
            FadeOutTimer.Start()
        End If
    End Sub

#End Region

End Class
