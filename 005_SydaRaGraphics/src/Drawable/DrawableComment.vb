' Draws a comment annotation: a rounded text box plus any number of pointer shapes held in
' ArrowPaths, each aimed at its own ArrowPoint. Every Draw rebuilds the geometry through
' CreatePaths, which picks a builder by CommentType: the Arrow style gets a fixed-radius box with
' block arrows, and the SpeechBubble style gets a box whose corner size follows the box size, with
' triangular tails. TextAreaPath, TextRectangle and each ArrowPath.GraphicsPath are written by the
' builders and read by Draw, the hit tests, GetBounds and GetPath, so those reflect the last
' build. The mouse handlers move corners and then re-aim the arrows, and RotateToPoint acts on the
' arrow that TrySelect stored in CurrentArrowPath.
Option Strict Off

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports SydaRa.Graphics.Drawable

Namespace Drawable
    <Serializable()> _
    Public Class DrawableComment
        Inherits Drawable
        Public Enum CommentTypes
            Arrow = 0
            SpeechBubble = 1
        End Enum

        ''' <summary>
        ''' The arrow picked by TrySelect or just created by AddArrow. RotateToPoint and RemoveArrow
        ''' act on it, and Draw outlines it while selected. XmlIgnore keeps it out of the serialized
        ''' form.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public CurrentArrowPath As ArrowPath
        ''' <summary>
        ''' The list is untyped, so the XmlElement attribute tells the XML serializer that its items
        ''' are ArrowPath objects.
        ''' </summary>
        <Xml.Serialization.XmlElement(GetType(ArrowPath))> Public ArrowPaths As New ArrayList()
        ''' <summary>
        ''' A mostly opaque yellow fill used only for the arrows in the Arrow style. Dispose
        ''' releases it.
        ''' </summary>
        Private HighlightBrush As New SolidBrush(Color.FromArgb(200, 255, 204, 0))
        ''' <summary>
        ''' Rebuilt by each path builder, which disposes the previous path first. Hit tests use it
        ''' for the text box.
        ''' </summary>
        Private TextAreaPath As GraphicsPath
        ''' <summary>
        ''' The bounds of TextAreaPath shrunk by an inset on every side. Text is drawn inside this
        ''' rectangle.
        ''' </summary>
        Private TextRectangle As RectangleF
        Public Text As String
        Private _ArrowPen As Pen
        Private _BorderBrush As System.Drawing.SolidBrush
        Public HasMovedItem As Boolean 'useful when user want to place comment but screw it up and want to get rid of it without deleting it.
        ''' <summary>
        ''' A new comment is drawn as a speech bubble unless the caller changes this.
        ''' </summary>
        Public CommentType As DrawableComment.CommentTypes = CommentTypes.SpeechBubble
        ''' <summary>
        ''' Created lazily as a thin black pen at alpha 100. Draw uses it to outline arrows in the
        ''' Arrow style.
        ''' </summary>
        Private Property ArrowPen() As Pen
            Get
                If _ArrowPen Is Nothing Then _ArrowPen = New Pen(Color.FromArgb(100, 0, 0, 0), 1)
                Return _ArrowPen
            End Get
            Set(ByVal Value As Pen)
                _ArrowPen = Value
            End Set
        End Property


        ''' <summary>
        ''' Created lazily from the border pen colour. The SpeechBubble branch of Draw replaces it
        ''' on every call after disposing the old brush through the backing field.
        ''' </summary>
        Private Property BorderBrush() As System.Drawing.SolidBrush
            Get
                If _BorderBrush Is Nothing Then _BorderBrush = New SolidBrush(BorderPen.Pen.Color)
                Return _BorderBrush
            End Get
            Set(ByVal Value As System.Drawing.SolidBrush)
                _BorderBrush = Value
            End Set
        End Property
        ''' <summary>
        ''' Any exception from the base class or from disposing a brush is swallowed by the empty
        ''' Catch.
        ''' </summary>
        Public Overrides Sub Dispose()
            Try
                MyBase.Dispose()
                If _ArrowPen IsNot Nothing Then _ArrowPen.Dispose()
                If HighlightBrush IsNot Nothing Then HighlightBrush.Dispose()
                If _BorderBrush IsNot Nothing Then _BorderBrush.Dispose()
            Catch
            End Try

        End Sub

        Public Sub New()
            MyBase.New()
            ' Sets the inherited Angle. This constructor creates no arrows.
            Angle = 10
        End Sub

        ''' <summary>
        ''' Creates a comment with one arrow whose tip is at (X1, Y1). The box's first corner is
        ''' moved 30 pixels right and down from the tip. For example, (100, 100, 300, 200) gives a
        ''' tip at (100, 100) and a box from (130, 130) to (300, 200).
        ''' </summary>
        Public Sub New(ByVal Text As String, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal ColorARGB As Integer)
            MyBase.New()
            Dim AP As New ArrowPath()
            With AP
                .ArrowPoint = New Point(X1, Y1)
            End With
            ArrowPaths.Add(AP)
            Me.Text = Text
            Me.X1 = (X1 + 30)
            Me.Y1 = (Y1 + 30)
            Me.X2 = (X2)
            Me.Y2 = (Y2)
            ' The SpeechBubble branch of Draw fills its border in this colour.
            BorderPen.ColorARG = ColorARGB
        End Sub

        ''' <summary>
        ''' Any other CommentType value builds nothing, so the previous paths stay in place.
        ''' </summary>
        Public Sub CreatePaths()
            Select Case CommentType
                Case DrawableComment.CommentTypes.Arrow
                    CreateCommentPath()
                Case DrawableComment.CommentTypes.SpeechBubble
                    CreateSpeechBubblePath()
            End Select

        End Sub
        Private Sub CreateSpeechBubblePath()
            ' The corners are normalised so the box is built the same way whichever corner is
            ' dragged past the other.
            Dim xmin As Integer = Math.Min(X1, X2)
            Dim xmax As Integer = xmin + Math.Abs(X2 - X1)
            Dim ymin As Integer = Math.Min(Y1, Y2)
            Dim ymax As Integer = ymin + Math.Abs(Y2 - Y1)

            Dim ht As Integer = Math.Abs(ymin - ymax)
            Dim wid As Integer = Math.Abs(xmin - xmax)
            ' Half the shorter side, with a floor of 10. AddArc receives this value as the arc's
            ' width and height, so it is the corner's diameter. A 200×100 box gives 50.
            Dim TextAreaRadius As Integer = CInt(Math.Min(ht / 2.0, wid / 2.0))
            TextAreaRadius = Math.Max(TextAreaRadius, 10)
            If TextAreaPath IsNot Nothing Then TextAreaPath.Dispose()
            TextAreaPath = New GraphicsPath()
            TextAreaPath.AddArc(xmin, ymin, TextAreaRadius, TextAreaRadius, 180, 90)
            TextAreaPath.AddArc(xmax - TextAreaRadius, ymin, TextAreaRadius, TextAreaRadius, 270, 90)
            TextAreaPath.AddArc(xmax - TextAreaRadius, ymax - TextAreaRadius, TextAreaRadius, TextAreaRadius, 0, 90)
            TextAreaPath.AddArc(xmin, ymax - TextAreaRadius, TextAreaRadius, TextAreaRadius, 90, 90)
            TextAreaPath.CloseFigure()
            TextRectangle = TextAreaPath.GetBounds()
            ' CInt rounds half to even, so a radius of 50 gives 12.5, which becomes an inset of
            ' 12, and the text rectangle shrinks by 24 in each dimension.
            Dim RectangleInset As Integer = CInt(TextAreaRadius / 4)
            TextRectangle.X = TextRectangle.X + RectangleInset
            TextRectangle.Y += RectangleInset
            TextRectangle.Width -= (RectangleInset * 2)
            TextRectangle.Height -= (RectangleInset * 2)


            ' The width of each tail's base: the shorter box side, capped at 60.
            Dim arrow As Integer = Math.Min(ht, wid)
            arrow = Math.Min(arrow, 60)
            Dim mt As New Matrix()
            ' Moves each tail's local base, the segment at x = 0 spanning y from 0 to arrow, so it
            ' is centred on the box centre. For a box from (0,0) to (200,100), the translation is
            ' (100, 20).
            mt.Translate(xmin + wid \ 2, ymin + ht \ 2 - arrow \ 2)
            ' This is the same midpoint that RotateArrows and RotateToPoint use as their pivot.
            Dim ArrowCenter As New Point(X1 + ((X2 - X1) \ 2), Y1 + ((Y2 - Y1) \ 2)) 'center of arrow
            For Each AP As ArrowPath In ArrowPaths
                If AP.GraphicsPath IsNot Nothing Then AP.GraphicsPath.Dispose()
                AP.GraphicsPath = New GraphicsPath()
                Dim ArrowXDiff As Integer = AP.ArrowPoint.X - ArrowCenter.X
                Dim ArrowYDiff As Integer = AP.ArrowPoint.Y - ArrowCenter.Y
                ' The tail runs from its base to an apex at x = arrowlen, which is the distance
                ' from the centre to ArrowPoint. Once Draw rotates it by AP.Angle, the apex length
                ' matches that point.
                Dim arrowlen As Integer = CInt(Math.Sqrt(ArrowXDiff * ArrowXDiff + ArrowYDiff * ArrowYDiff))
                arrowlen = CInt(Math.Abs(arrowlen))
                AP.GraphicsPath.AddLine(0, 0, arrowlen, arrow \ 2)
                AP.GraphicsPath.AddLine(arrowlen, arrow \ 2, 0, arrow)
                AP.GraphicsPath.CloseFigure()
                AP.GraphicsPath.Transform(mt)
            Next
            mt.Dispose()
            ' This width is what Draw widens the combined outline with, so it sets the bubble's
            ' border thickness.
            BorderPen.Width = 5


        End Sub
        ''' <summary>
        ''' Builds a block arrow per ArrowPath. The shaft is 20 pixels thick (arrow − 2·depth), and
        ''' the head is 60 wide and 30 long. The overall length equals the distance from the centre
        ''' to ArrowPoint: a distance of 130 gives a shaft ending at 100 and a tip at 130.
        ''' </summary>
        Private Sub CreateCommentPath()
            Dim xmin As Integer = Math.Min(X1, X2)
            Dim xmax As Integer = xmin + Math.Abs(X2 - X1)
            Dim ymin As Integer = Math.Min(Y1, Y2)
            Dim ymax As Integer = ymin + Math.Abs(Y2 - Y1)

            ' The box always has 15-pixel corner arcs and a text inset of 5, whatever its size.
            Dim TextAreaRadius As Integer = 15
            Dim ht As Integer = Math.Abs(ymin - ymax)
            Dim wid As Integer = Math.Abs(xmin - xmax)
            If TextAreaPath IsNot Nothing Then TextAreaPath.Dispose()
            TextAreaPath = New GraphicsPath()
            TextAreaPath.AddArc(xmin, ymin, TextAreaRadius, TextAreaRadius, 180, 90)
            TextAreaPath.AddArc(xmax - TextAreaRadius, ymin, TextAreaRadius, TextAreaRadius, 270, 90)
            TextAreaPath.AddArc(xmax - TextAreaRadius, ymax - TextAreaRadius, TextAreaRadius, TextAreaRadius, 0, 90)
            TextAreaPath.AddArc(xmin, ymax - TextAreaRadius, TextAreaRadius, TextAreaRadius, 90, 90)
            TextAreaPath.CloseFigure()
            TextRectangle = TextAreaPath.GetBounds()
            Dim RectangleInset As Integer = 5
            TextRectangle.X = TextRectangle.X + RectangleInset
            TextRectangle.Y += RectangleInset
            TextRectangle.Width -= (RectangleInset * 2)
            TextRectangle.Height -= (RectangleInset * 2)

            Dim depth As Integer = 20
            Dim arrow As Integer = 60
            Dim arrowwidth As Integer = 30
            Dim mt As New Matrix()
            mt.Translate(xmin + wid \ 2, ymin + ht \ 2 - arrow \ 2)
            Dim ArrowCenter As New Point(X1 + ((X2 - X1) \ 2), Y1 + ((Y2 - Y1) \ 2)) 'center of arrow
            For Each AP As ArrowPath In ArrowPaths
                Dim ArrowXDiff As Integer = AP.ArrowPoint.X - ArrowCenter.X
                Dim ArrowYDiff As Integer = AP.ArrowPoint.Y - ArrowCenter.Y
                Dim LenTillArrow As Integer = CInt(Math.Sqrt(ArrowXDiff * ArrowXDiff + ArrowYDiff * ArrowYDiff))
                LenTillArrow = CInt(Math.Abs(LenTillArrow))
                ' When the tip is closer than 30 pixels to the centre, this goes negative and the
                ' shaft is drawn backwards.
                LenTillArrow -= arrowwidth
                If AP.GraphicsPath IsNot Nothing Then AP.GraphicsPath.Dispose()
                AP.GraphicsPath = New GraphicsPath()
                ' The consecutive AddLine calls join into one outline: (0,20), (L,20), (L,0), the
                ' tip at (L+30,30), (L,60), (L,40), (0,40).
                AP.GraphicsPath.AddLine(0, depth, LenTillArrow, depth)
                AP.GraphicsPath.AddLine(LenTillArrow, 0, LenTillArrow + arrowwidth, arrow \ 2)
                AP.GraphicsPath.AddLine(LenTillArrow, arrow, LenTillArrow, arrow - depth)
                AP.GraphicsPath.AddLine(0, arrow - depth, 0, depth)
                AP.GraphicsPath.CloseFigure()
                AP.GraphicsPath.Transform(mt)
            Next
            mt.Dispose()
            ' Replaces the box fill with a light translucent grey on every rebuild, so in this
            ' style any earlier FillBrush is overridden.
            FillBrush = New SolidBrush(Color.FromArgb(230, 230, 230, 230))
            BorderPen.Width = 3
        End Sub
        Public Overrides Sub Draw(ByVal gr As System.Drawing.Graphics)
            ' Rebuilding first means every frame reflects the current corners and ArrowPoints.
            CreatePaths()
            Select Case CommentType
                Case DrawableComment.CommentTypes.Arrow
                    For Each AP As ArrowPath In ArrowPaths
                        If AP.GraphicsPath IsNot Nothing Then
                            ' Arrows are painted before the box, so the box covers their bases.
                            Me.Rotate(AP.GraphicsPath, AP.Angle)
                            gr.FillPath(HighlightBrush, AP.GraphicsPath)
                            gr.DrawPath(ArrowPen, AP.GraphicsPath)
                        End If
                    Next
                    If TextAreaPath IsNot Nothing Then
                        gr.FillPath(FillBrush, TextAreaPath)
                        gr.DrawPath(BorderPen.Pen, TextAreaPath)
                    End If
                    Dim TextBrush As New SolidBrush(Color.Black)
                    gr.DrawString(Text, Me.Font, TextBrush, TextRectangle)
                    TextBrush.Dispose()
                    ' While selected, the chosen arrow is outlined over the standard highlight.
                    If IsSelected Then
                        Highlight(gr)
                        If CurrentArrowPath IsNot Nothing Then gr.DrawPath(HighLightPen, CurrentArrowPath.GraphicsPath)
                    End If

                Case DrawableComment.CommentTypes.SpeechBubble
                    ' Box and tails are collected under the Winding fill mode. The widened outline
                    ' of the combined shape is filled in the border colour first. The union region
                    ' of box and tails is then painted over it with gradients, so only the outer
                    ' part of the band shows as a border.
                    Dim FullPath As New GraphicsPath(FillMode.Winding)
                    FullPath.AddPath(TextAreaPath, False)
                    Dim PolyRegion As New Region(FullPath)


                    For Each AP As ArrowPath In ArrowPaths
                        ' There is no null check here. It relies on CreatePaths having just built
                        ' a path for every arrow.
                        Me.Rotate(AP.GraphicsPath, AP.Angle)
                        FullPath.AddPath(AP.GraphicsPath, False)
                        PolyRegion.Union(AP.GraphicsPath)
                    Next

                    FullPath.Widen(BorderPen.Pen)

                    Dim FullPathRegion As New Region(FullPath)
                    If _BorderBrush IsNot Nothing Then _BorderBrush.Dispose()
                    ' The brush is recreated from BorderPen.ColorARG on every draw, so colour
                    ' changes show up at once.
                    BorderBrush = New SolidBrush(Color.FromArgb(CInt(BorderPen.ColorARG)))
                    gr.FillRegion(BorderBrush, FullPathRegion)
                    Dim PresetBrush As System.Drawing.Drawing2D.PathGradientBrush = Nothing
                    Try
                        For Each AP As ArrowPath In ArrowPaths
                            If AP.GraphicsPath IsNot Nothing Then
                                ' Each tail gets its own gradient, white in the centre and
                                ' LightSteelBlue at the edge. Each brush is disposed inside the
                                ' loop.
                                PresetBrush = New System.Drawing.Drawing2D.PathGradientBrush(AP.GraphicsPath)
                                PresetBrush.CenterColor = Color.White
                                PresetBrush.SurroundColors = New Color() {Color.LightSteelBlue}
                                gr.FillPath(PresetBrush, AP.GraphicsPath)
                                PresetBrush.Dispose()
                            End If
                        Next


                        ' The last brush is shaped by the text box but fills the whole union
                        ' region. The Finally block disposes it even if painting throws.
                        PresetBrush = New System.Drawing.Drawing2D.PathGradientBrush(Me.TextAreaPath)
                        PresetBrush.CenterColor = Color.White
                        PresetBrush.SurroundColors = New Color() {Color.LightSteelBlue}
                        gr.FillRegion(PresetBrush, PolyRegion)
                    Finally
                        If PresetBrush IsNot Nothing Then
                            PresetBrush.Dispose()
                        End If
                    End Try

                    FullPath.Dispose()
                    FullPathRegion.Dispose()
                    PolyRegion.Dispose()
                    Dim TextBrush As New SolidBrush(Color.Black)
                    gr.DrawString(Text, Font, TextBrush, TextRectangle)
                    TextBrush.Dispose()
                    If IsSelected Then
                        Highlight(gr)
                        If CurrentArrowPath IsNot Nothing Then gr.DrawPath(HighLightPen, CurrentArrowPath.GraphicsPath)
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Covers the text box only, rounding its float bounds with CInt. Before the first build it
        ''' returns a zero-size rectangle at (X1, Y1).
        ''' </summary>
        Public Overrides Function GetBounds() As System.Drawing.Rectangle
            If TextAreaPath IsNot Nothing Then
                Return New Rectangle(CInt(TextAreaPath.GetBounds().X), CInt(TextAreaPath.GetBounds().Y), CInt(TextAreaPath.GetBounds().Width), CInt(TextAreaPath.GetBounds().Height))
            End If
            Return New Rectangle(X1, Y1, 0, 0)
        End Function

        ''' <summary>
        ''' Unions every arrow path with the box, then grows the result by 10 on each side, so the
        ''' width grows by 20. On an exception the error is traced and the function returns an empty
        ''' Rectangle.
        ''' </summary>
        Public Overrides Function GetEntireBounds() As System.Drawing.Rectangle 'Includes arrows
            Dim GPath As New GraphicsPath()
            Try
                For Each AP As ArrowPath In ArrowPaths
                    If AP IsNot Nothing AndAlso AP.GraphicsPath IsNot Nothing Then
                        GPath.AddPath(AP.GraphicsPath, False)
                    End If
                Next
                GPath.AddRectangle(GetBounds)
                Dim rect As RectangleF = GPath.GetBounds()
                rect.Inflate(10, 10)
                Return New Rectangle(CInt(rect.Left), CInt(rect.Top), CInt(rect.Width), CInt(rect.Height))
            Catch ex As Exception
                System.Diagnostics.Trace.WriteLine(ex.ToString)
            Finally
                GPath.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' With Option Strict Off, the False below converts to the enum's zero value. Corner
        ''' handles are tested first, then the box, then the edit button. Arrows are tried only when
        ''' none of those hit, and an arrow hit selects rotation.
        ''' </summary>
        Public Overrides Function TrySelect(ByVal x As Integer, ByVal y As Integer) As DrawablePicture.DrawableState 'Does not change current to 'dragging'
            If IsSelectable = False Then
                Return (False)
            End If
            CurrentState = DrawablePicture.DrawableState.none
            ' Cleared on every call, so RotateToPoint only acts when this click landed on an
            ' arrow.
            CurrentArrowPath = Nothing
            If SizeBR.Contains(x, y) Then
                CurrentState = DrawablePicture.DrawableState.scalebr
            ElseIf SizeTR.Contains(x, y) Then
                CurrentState = DrawablePicture.DrawableState.scaletr
            ElseIf SizeTL.Contains(x, y) Then
                CurrentState = DrawablePicture.DrawableState.scaletl
            ElseIf SizeBL.Contains(x, y) Then
                CurrentState = DrawablePicture.DrawableState.scalebl
            ElseIf TextAreaPath IsNot Nothing AndAlso TextAreaPath.IsVisible(x, y) Then
                CurrentState = DrawablePicture.DrawableState.dragging
            ElseIf EditButtonIsAt(x, y) Then
                CurrentState = DrawablePicture.DrawableState.dragging
            End If
            If CurrentState = DrawablePicture.DrawableState.none Then
                For Each ap As ArrowPath In ArrowPaths
                    If ap.GraphicsPath IsNot Nothing AndAlso ap.GraphicsPath.IsVisible(x, y) Then
                        CurrentArrowPath = ap
                        CurrentState = DrawablePicture.DrawableState.rotating
                        Exit For
                    End If
                Next
            End If
            Return (CurrentState)
        End Function


        ''' <summary>
        ''' This is hover feedback. Unlike TrySelect, hovering over an arrow reports dragging rather
        ''' than rotating.
        ''' </summary>
        Public Overrides Function PointIsOver(ByVal x As Integer, ByVal y As Integer) As DrawablePicture.DrawableState
            HighlightEditIcon(x, y)
            Dim State As DrawablePicture.DrawableState = GetHandle(x, y)
            If State = DrawablePicture.DrawableState.none Then
                If (TextAreaPath IsNot Nothing AndAlso TextAreaPath.IsVisible(x, y)) OrElse EditButtonIsAt(x, y) Then
                    State = DrawablePicture.DrawableState.dragging
                End If
                If State = DrawablePicture.DrawableState.none Then
                    For Each AParrow As ArrowPath In Me.ArrowPaths
                        If AParrow.GraphicsPath IsNot Nothing AndAlso AParrow.GraphicsPath.IsVisible(x, y) Then
                            State = DrawablePicture.DrawableState.dragging
                            Exit For
                        End If
                    Next
                End If
            End If
            Return State
        End Function

        Public Overrides Function GetPath() As GraphicsPath
            If TextAreaPath Is Nothing Then Return Nothing
            ' Returns a clone, so the caller can dispose the result without affecting
            ' TextAreaPath.
            Dim result As GraphicsPath = CType(TextAreaPath.Clone(), GraphicsPath)
            For Each AParrow As ArrowPath In Me.ArrowPaths
                If AParrow.GraphicsPath IsNot Nothing Then
                    result.AddPath(AParrow.GraphicsPath, False)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Moves the corner that TrySelect chose. The corners may cross because the builders
        ''' normalise them. The arrows are re-aimed afterwards because the centre has moved while
        ''' each ArrowPoint stays fixed.
        ''' </summary>
        Public Overrides Sub ScaleToPoint(ByVal x As Integer, ByVal y As Integer)
            HasMovedItem = True
            Select Case CurrentState
                Case DrawablePicture.DrawableState.scalebr
                    X2 = x
                    Y2 = y

                Case DrawablePicture.DrawableState.scalebl
                    X1 = x
                    Y2 = y

                Case DrawablePicture.DrawableState.scaletl
                    X1 = x
                    Y1 = y

                Case DrawablePicture.DrawableState.scaletr
                    X2 = x
                    Y1 = y
            End Select
            RotateArrows()
        End Sub
        ''' <summary>
        ''' Keeps the signed width and height, so a flipped box stays flipped. With X1=100, X2=300,
        ''' MouseDownX=20 and x=150, the new corners are X1=130 and X2=330. This does not set
        ''' HasMovedItem.
        ''' </summary>
        Public Overrides Sub TranslateToPoint(ByVal x As Integer, ByVal y As Integer)
            'move anchor points

            Dim PrevWidth As Integer = X2 - X1
            Dim PrevHeight As Integer = Y2 - Y1
            X1 = x - MouseDownX
            Y1 = y - MouseDownY
            X2 = X1 + PrevWidth
            Y2 = Y1 + PrevHeight

            RotateArrows()
        End Sub

        ''' <summary>
        ''' Sets each Angle from the box centre to its ArrowPoint using the same formula as
        ''' RotateToPoint, so both handlers produce consistent angles.
        ''' </summary>
        Public Sub RotateArrows()
            Dim RotatePoint As New Point(X1 + ((X2 - X1) \ 2), Y1 + ((Y2 - Y1) \ 2))
            For Each AP As ArrowPath In ArrowPaths
                Dim angle As Single = Library.AngleBetweenPoints(RotatePoint.X, RotatePoint.Y, AP.ArrowPoint.X, AP.ArrowPoint.Y)
                AP.Angle = CInt(angle) - 90
            Next
        End Sub

        ''' <summary>
        ''' Updates both the angle and the tip, so the next Draw rebuilds the arrow at its new
        ''' length as well as its new direction.
        ''' </summary>
        Public Overrides Sub RotateToPoint(ByVal x As Integer, ByVal y As Integer)
            If CurrentArrowPath Is Nothing Then Return
            Dim RotatePoint As New Point(X1 + ((X2 - X1) \ 2), Y1 + ((Y2 - Y1) \ 2))

            Dim angle As Single = Library.AngleBetweenPoints(RotatePoint.X, RotatePoint.Y, x, y)
            CurrentArrowPath.Angle = CInt(angle) - 90
            CurrentArrowPath.ArrowPoint = New Point(x, y)
        End Sub

        Public Sub AddArrow()
            Dim AP As New ArrowPath()
            With AP
                ' Places the tip 50 pixels right of X2 at the vertical middle. Here / and CInt
                ' round half to even, so Y1=100 and Y2=201 give 150.
                .ArrowPoint = New Point(X2 + 50, CInt(Y1 + ((Y2 - Y1) / 2)))
            End With
            ArrowPaths.Add(AP)
            ' Making the new arrow current lets it be rotated or removed straight away.
            Me.CurrentArrowPath = AP
        End Sub

        ''' <summary>
        ''' Removes only the current arrow, and the last arrow can be removed too. The current
        ''' selection is cleared either way.
        ''' </summary>
        Public Sub RemoveArrow()
            If CurrentArrowPath IsNot Nothing Then
                ArrowPaths.Remove(CurrentArrowPath)
            End If
            CurrentArrowPath = Nothing
        End Sub

        ''' <summary>
        ''' A comment that has never been scaled counts as empty whatever its size. After scaling,
        ''' it is empty only when both corners coincide.
        ''' </summary>
        Public Overrides Function IsEmpty() As Boolean
            If HasMovedItem = False Then Return True
            If X1 <> X2 OrElse Y1 <> Y2 Then Return False
            Return True
        End Function

    End Class

End Namespace
