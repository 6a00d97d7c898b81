' Draws a rectangular selection area for cropping or blurring. It has a faint translucent fill and
' a thin dashed border, with instruction text that depends on SelectionType and on whether it is
' selected. TrySelect records which corner handle or body was hit in CurrentState. ScaleToPoint
' then moves only the coordinates that belong to that corner, while TranslateToPoint moves the
' whole box. GetBounds normalizes the corners, so dragging a corner past the opposite edge still
' yields a valid rectangle.
Imports SydaRa.Graphics.Drawable.Drawable
Imports System.Drawing.Drawing2D
Imports SydaRa.Graphics.Serializable
Imports System.Drawing

Namespace Drawable
<Serializable()> Public Class DrawableMarquee
    Inherits Drawable

    ''' <summary>
    ''' New on an enum yields its zero value, so a marquee starts as crop.
    ''' </summary>
    Public SelectionType As New SelectionTypes

    Public Enum SelectionTypes
        crop
        blur
    End Enum

    Public Sub New()
        MyBase.New()
        Dim newBorderPen As New SerializablePen(Drawing.Color.Black, 1)
        newBorderPen.Pen.DashStyle = Drawing2D.DashStyle.Dash
        ' Black at alpha 40, so the covered area stays visible through the fill.
        Me.FillBrush = New SolidBrush(Color.FromArgb(40, 0, 0, 0))
        Me.BorderPen = newBorderPen
        Me.Font = New Font(Me.Font, FontStyle.Bold)
    End Sub

    Public Sub New(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        Me.New()
        Me.X1 = X1
        Me.Y1 = Y1
        Me.X2 = X2
        Me.Y2 = Y2
    End Sub

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Sub Draw
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Overrides Sub Draw(ByVal gr As Drawing.Graphics)
        Dim path As New GraphicsPath
        Dim rect As Rectangle = Me.GetBounds
        path.AddRectangle(rect)
        ' Only the fill and border are rotated by Angle; the text below is laid out in the
        ' unrotated bounds.
        Rotate(path, Angle)
        gr.FillPath(Me.FillBrush, path)
        gr.DrawPath(Me.BorderPen.Pen, path)

        Dim rectText As New RectangleF
        ' Insets the text 5 pixels per side, e.g. a 100x40 area leaves a 90x30 text box.
        Dim padding As Integer = 5
        rectText.X = rect.X + padding
        rectText.Y = rect.Y + padding
        rectText.Width = rect.Width - padding * 2
        rectText.Height = rect.Height - padding * 2

        ' A selected marquee tells the user how to apply it, while an unselected one tells the
        ' user to select it first.
        If Me.IsSelected Then
            Select Case Me.SelectionType
                Case SelectionTypes.blur
                    gr.DrawString("Double click or [Enter] to blur", Me.Font, Me.TextBrush, rectText)
                Case SelectionTypes.crop
                    gr.DrawString("Double click or [Enter] to crop", Me.Font, Me.TextBrush, rectText)
            End Select
            Highlight(gr)
        Else
            Select Case Me.SelectionType
                Case SelectionTypes.blur
                    gr.DrawString("Select me then hit [Enter] to blur this area", Me.Font, Me.TextBrush, rectText)
                Case SelectionTypes.crop
                    gr.DrawString("Select me then hit [Enter] to crop this area", Me.Font, Me.TextBrush, rectText)
            End Select
        End If

        ' The path is created per draw and released here.
        path.Dispose()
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
        ' Handles are tested before the body, so a corner grab resizes instead of dragging. The
        ' result is stored for ScaleToPoint.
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

        Me.HighlightEditIcon(x, y)

        Return DragState

    End Function

    Public Overrides Sub ScaleToPoint(ByVal x As Integer, ByVal y As Integer)
        ' Each corner state moves only its own X and Y. For example, scalebl sets X1 and Y2 and
        ' leaves X2 and Y1 fixed; any other state changes nothing.
        Select Case Me.CurrentState
            Case DrawablePicture.DrawableState.scalebr
                Me.X2 = x
                Me.Y2 = y
            Case DrawablePicture.DrawableState.scalebl
                Me.X1 = x
                Me.Y2 = y
            Case DrawablePicture.DrawableState.scaletl
                Me.X1 = x
                Me.Y1 = y
            Case DrawablePicture.DrawableState.scaletr
                Me.X2 = x
                Me.Y1 = y
        End Select
    End Sub

    Public Overrides Function GetPath() As System.Drawing.Drawing2D.GraphicsPath
        Dim path As New GraphicsPath
        Dim rect As Rectangle = Me.GetBounds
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
        ' Moves the box by the pointer less the stored MouseDownX/Y, keeping the width and height
        ' computed above.
        Me.X1 = x - Me.MouseDownX
        Me.Y1 = y - Me.MouseDownY
        Me.X2 = Me.X1 + temp_width
        Me.Y2 = Me.Y1 + temp_height
    End Sub

    Public Overrides Function GetEntireBounds() As System.Drawing.Rectangle
        Dim rect As Rectangle = Me.GetBounds
        ' Reports a 6-pixel margin around the area on every side.
        rect.Inflate(6, 6)
        Return rect
    End Function

    Public Overrides Function IsEmpty() As Boolean
        ' Only a zero-size box in both directions counts as empty; a zero-width but tall box does
        ' not.
        If Me.X1 = Me.X2 AndAlso Me.Y1 = Me.Y2 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
