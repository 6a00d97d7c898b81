' Draws a numbered circular marker whose diameter is one of three fixed sizes. The LabelNumber is
' centred in the circle in the border colour. Changing Width grows or shrinks the box evenly
' around its centre, and it also sets the pen width and font. The label can be selected, hovered
' and dragged. ScaleToPoint is empty, so a resize drag leaves it unchanged, and the default
' constructor clears IsScalable.
Imports System.Drawing.Drawing2D
Imports SydaRa.Graphics.Serializable
Imports System.Drawing
Namespace Drawable
<Serializable()> Public Class DrawableLabel
    Inherits Drawable
    ' holds a shape to be drawn on screen
    Public LabelNumber As Integer
    ''' <summary>
    ''' Enum values are the circle's diameter in pixels.
    ''' </summary>
    Public Enum LabelSize
        Small = 14
        Medium = 24
        Large = 34
    End Enum
    Public _Width As LabelSize = LabelSize.Medium
    Public Shadows Property Width() As LabelSize
        Get
            Return _Width
        End Get
        Set(ByVal Value As LabelSize)
            ' An unchanged size is applied once, while the label still has the default font.
            If value = _Width AndAlso Not _Font Is Nothing Then Exit Property
            ' Splits the size change over both sides, e.g. Medium to Large gives (34-24)/2 = 5, so
            ' each edge moves out 5 pixels and the diameter goes from 24 to 34.
            Dim offset As Integer = (value - _Width) / 2
            _Width = value
            X1 -= offset
            Y1 -= offset
            X2 += offset
            Y2 += offset
            Select Case _Width
                Case LabelSize.Large
                    BorderPen.Pen.Width = 5
                    Font = New Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
                Case LabelSize.Medium
                    BorderPen.Pen.Width = 3
                    Font = New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                Case LabelSize.Small
                    BorderPen.Pen.Width = 1
                    Font = New Font("Arial", 7, FontStyle.Bold, GraphicsUnit.Pixel)
            End Select
            ' Replaces the font chosen above with one sized at two thirds of the diameter: Small
            ' gives 9, Medium 16, Large 23 pixels.
            Font = New Font("Arial", CInt(Width / 1.5), FontStyle.Bold, GraphicsUnit.Pixel)
        End Set
    End Property
    Public Sub New()
        MyBase.New()

        ' Default look is a red ring 3 pixels wide, with no edit button and no scaling.
        Me.BorderPen = New SerializablePen(Color.Red, 3)
        Me.IsScalable = False
        Me.ShowEditButton = False
    End Sub
    Public Sub New(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal ColorRGB As Integer)
        Me.New()
        ' Centres the square box on the first point, e.g. (100,100) at Medium gives X1=88 and
        ' X2=112.
        Me.X1 = X1 - Me.Width / 2
        Me.Y1 = Y1 - Me.Width / 2
        Me.X2 = Me.X1 + Me.Width
        Me.Y2 = Me.Y1 + Me.Width
        ' With an equal value the offset is 0, so this only applies the pen width and font for the
        ' current size.
        Me.Width = Me.Width
        ' This colour also becomes the text colour, because AddText builds its brush from the pen.
        Me.BorderPen.ColorARG = ColorRGB
    End Sub
    Public Overrides Sub Draw(ByVal GR As System.Drawing.Graphics)
        Dim rect As Rectangle = Me.GetBounds
        GR.DrawEllipse(BorderPen.Pen, rect)
        Me.AddText(GR, rect)

        If Me.IsSelected Then Me.Highlight(GR)

    End Sub
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Sub AddText
    ''' </summary>
    ''' <remarks>This function draws a text block centered in the space
    ''' provided by data rect.</remarks>
    ''' ----------------------------------------------------------------------------
    Private Sub AddText(ByRef G As System.Drawing.Graphics, ByVal TextRect As Rectangle)
        ' Centres the measured text in the rect; for example, Left 88, Width 24 and a text width
        ' of 10 give 88+12-5 = 95, then 96 after the one-pixel nudge.
        Dim TextSize As SizeF = G.MeasureString(Me.LabelNumber, Me.Font)
        Dim TextLeft As Integer = CInt(TextRect.Left + (TextRect.Width / 2) - TextSize.Width / 2)
        Dim TextTop As Integer = CInt(TextRect.Top + (TextRect.Height / 2) - TextSize.Height / 2)

        TextLeft += 1

        ' Rebuilt on every draw, so the number always matches the current ring colour.
        Me.FillBrush = New SolidBrush(Color.FromArgb(CInt(Me.BorderPen.ColorARG)))
        G.DrawString(Me.LabelNumber, Me.Font, Me.FillBrush, TextLeft, TextTop)
    End Sub
    Public Overrides Function GetBounds() As System.Drawing.Rectangle
        Dim rect As New Rectangle(Math.Min(Me.X1, Me.X2), Math.Min(Me.Y1, Me.Y2), Math.Abs(Me.X2 - Me.X1), Math.Abs(Me.Y2 - Me.Y1))
        Return rect
    End Function

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Function TrySelect
    ''' </summary>
    ''' <param name="x">x coordinate of mouse down event</param>
    ''' <param name="y">y coordinate of mouse down event</param>
    ''' ----------------------------------------------------------------------------
    Public Overrides Function TrySelect(ByVal x As Integer, ByVal y As Integer) As DrawablePicture.DrawableState
        ' Corner handles are tested before the body, so a handle that overlaps the bounds wins
        ' over a drag. The chosen state is kept in CurrentState for the move and scale calls that
        ' follow.
        If Me.IsSelectable Then
            'updated to the rotation code
            If Me.SizeBR.Contains(x, y) Then
                Me.CurrentState = DrawablePicture.DrawableState.scalebr
            ElseIf Me.SizeTR.Contains(x, y) Then
                Me.CurrentState = DrawablePicture.DrawableState.scaletr
            ElseIf Me.SizeTL.Contains(x, y) Then
                Me.CurrentState = DrawablePicture.DrawableState.scaletl
            ElseIf Me.SizeBL.Contains(x, y) Then
                Me.CurrentState = DrawablePicture.DrawableState.scalebl
            ElseIf Me.GetBounds.Contains(x, y) Then
                Me.CurrentState = DrawablePicture.DrawableState.dragging
            Else
                Me.CurrentState = DrawablePicture.DrawableState.none 'Not over the button so deselect
            End If
            Return Me.CurrentState
        End If
    End Function

    Public Overrides Function PointIsOver(ByVal x As Integer, ByVal y As Integer) As DrawablePicture.DrawableState
        Dim DragState As DrawablePicture.DrawableState
        ' A handle hit takes priority, and only a point with no handle falls back to the body
        ' test.
        DragState = Me.GetHandle(x, y)

        If DragState = DrawablePicture.DrawableState.none Then
            If Me.GetBounds.Contains(x, y) Then
                DragState = DrawablePicture.DrawableState.dragging
            End If
        End If

        ' Runs on every hover, whatever state is returned.
        Me.HighlightEditIcon(x, y)

        Return DragState

    End Function

    Public Overrides Sub ScaleToPoint(ByVal x As Integer, ByVal y As Integer)
    End Sub

    Public Overrides Function GetEntireBounds() As System.Drawing.Rectangle
        Dim rect As Rectangle = Me.GetBounds
        ' Adds a 10-pixel margin on each side, so a 24x24 label reports 44x44.
        rect.Inflate(10, 10)
        Return rect
    End Function

    Public Overrides Function GetPath() As System.Drawing.Drawing2D.GraphicsPath
        Dim path As New GraphicsPath
        Dim rect As Rectangle = Me.GetBounds
        ' Hit testing uses the square box, not the circle.
        path.AddRectangle(rect)
        Return path
    End Function

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Sub TranslateToPoint
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Overrides Sub TranslateToPoint(ByVal x As Integer, ByVal y As Integer)
        Dim temp_width As Integer
        Dim temp_height As Integer
        temp_width = Me.X2 - Me.X1
        temp_height = Me.Y2 - Me.Y1
        ' Moves the box while keeping its size; MouseDownX/Y are subtracted from the pointer
        ' position.
        Me.X1 = x - Me.MouseDownX
        Me.Y1 = y - Me.MouseDownY
        Me.X2 = Me.X1 + temp_width
        Me.Y2 = Me.Y1 + temp_height
    End Sub

    Public Overrides Function IsEmpty() As Boolean
        If Me.X1 = Me.X2 AndAlso Me.Y1 = Me.Y2 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
