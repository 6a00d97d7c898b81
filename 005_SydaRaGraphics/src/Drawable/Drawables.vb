' Two shape types drawn inside a DrawablePicture. DrawableZoom paints a magnifying glass: an
' ellipse filling the box between (X1,Y1) and (X2,Y2), a rotated handle path offset toward the
' lower right of it, an optional image and a translucent glass layer. Its handle path is rebuilt
' from scratch on every Draw, and GetEntireBounds reads whatever the last build left. DrawablePen
' records a freehand stroke: ScaleToPoint appends pointer positions and widens the box to contain
' them, and Draw renders the points as a curve. Moves keep box and points in step, since hit tests
' and painting read different ones.
Imports System.Xml.Serialization
Imports SydaRa.Graphics.Serializable
Imports SydaRa.Graphics.Drawable
Imports SydaRa

Namespace Drawable

    <Serializable()> _
    Public Class DrawableZoom
        Inherits Drawable

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            ' The image and the glass brush are released together with the object.
            If Not _Img Is Nothing Then _Img.Dispose()
            If Not GlassBrush Is Nothing Then GlassBrush.Dispose()
        End Sub

        Private _Img As Image
        ''' <summary>
        ''' The image itself is not serialized; it is carried as the ImgStr text instead.
        ''' </summary>
        <XmlIgnore()> _
        Public Property ImgToMagnify() As Image
            Get
                Return _Img
            End Get
            Set(ByVal Value As Image)
                ' Clearing the cached text makes the next ImgStr read encode the new image.
                _Img = Value
                _ImgStr = ""
            End Set
        End Property
        Public ShowBorder As Boolean
        Private _ImgStr As String
        Public Property ImgStr() As String
            Get
                ' The encoded text is built on first read and cached until the image changes.
                If _ImgStr = "" Then
                    _ImgStr = SydaRa.Objects.Serialization.BitmapToString(Me.ImgToMagnify)
                End If
                Return _ImgStr
            End Get
            Set(ByVal Value As String)
                ' Decoding goes through ImgToMagnify, whose setter clears the cache, so the next
                ' read re-encodes the decoded image. A string that fails to decode leaves the
                ' previous image in place.
                _ImgStr = Value
                Try
                    If Not Value = "" Then
                        ImgToMagnify = SydaRa.Objects.Serialization.StringToBitmap(Value)
                    End If
                Catch ex As Exception

                End Try

            End Set
        End Property
        Public Scale As Double = 1.5


        Public Sub New()
            MyBase.New()

            ' Dashed black outline of width 3, used for both the handle and the lens.
            Dim p As New SydaRa.Graphics.Serializable.SerializablePen(Color.Black, 3)
            p.Pen.DashStyle = Drawing2D.DashStyle.Dash
            ' Alpha 40 gives a faint dark fill until CreateHandlePath replaces it with a
            ' gradient.
            FillBrush = New SolidBrush(Color.FromArgb(40, 0, 0, 0))
            BorderPen = p
            Font = New Font(Font, FontStyle.Bold)
            InitializeGraphics()
        End Sub
        Public Sub New(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
            Me.New()
            Me.X1 = X1
            Me.Y1 = Y1
            Me.X2 = X2
            Me.Y2 = Y2
            Angle = 45
        End Sub

        Private Sub InitializeGraphics()
            ' The handle is first built in a 50 by 50 frame from four quarter arcs of diameter 5
            ' at the corners of a bar 50 wide. The radius 50 / 4 = 12.5 is rounded to 12 on
            ' assignment, so voffset is 6 and the bar spans y 19 to 31 around the centre line at
            ' 25.
            Dim SmallEllipseDiameter As Integer = 5
            Dim rect As Rectangle = New Rectangle(0, 0, 50, 50)

            ' The previous path is released before a new one replaces it, since Draw rebuilds it
            ' on every paint.
            If Not HandlePath Is Nothing Then
                HandlePath.Dispose()
                HandlePath = Nothing
            End If
            HandlePath = New Drawing2D.GraphicsPath()
            Dim hoffset As Integer = rect.Width
            Dim HandleRadius As Integer = rect.Width / 4
            Dim voffset As Integer = HandleRadius \ 2
            HandlePath.AddArc(0, (rect.Height \ 2) - voffset, SmallEllipseDiameter, SmallEllipseDiameter, 180, 90)
            HandlePath.AddArc(hoffset - SmallEllipseDiameter, (rect.Height \ 2) - voffset, SmallEllipseDiameter, SmallEllipseDiameter, 270, 90)
            HandlePath.AddArc(hoffset - SmallEllipseDiameter, (rect.Height \ 2) + voffset - SmallEllipseDiameter, SmallEllipseDiameter, SmallEllipseDiameter, 0, 90)
            HandlePath.AddArc(0, (rect.Height \ 2) + voffset - SmallEllipseDiameter, SmallEllipseDiameter, SmallEllipseDiameter, 90, 90)

            HandlePath.CloseFigure()

            Dim m As Drawing2D.Matrix
            ' Static makes one HandleAngle shared by every instance and every call, set once.
            Static HandleAngle As Integer = 45
            m = New Drawing2D.Matrix
            m.RotateAt(HandleAngle, New PointF(CSng(rect.Width / 2), CSng(rect.Height / 2)))
            HandlePath.Transform(m)
            m.Dispose()

            Dim pathrect As RectangleF = HandlePath.GetBounds()

            m = New Drawing2D.Matrix
            ' Rotating the 50 by 12 bar by 45 degrees gives bounds about 44 wide and high, so this
            ' shift is about -6 on each axis: the difference between the rotated extent and the
            ' frame.
            m.Translate(pathrect.Width - rect.Width, pathrect.Height - rect.Height)
            HandlePath.Transform(m)
            m.Dispose()

        End Sub

        Private Sub CreateHandlePath(ByVal GlassPath As Drawing2D.GraphicsPath)
            ' Rebuilding first means the translate and scale below always act on the fresh
            ' frame-sized path, not on the one already transformed by the previous draw.
            Me.InitializeGraphics()
            Dim tempmatrix As New Drawing2D.Matrix()

            Dim leftX As Integer = Math.Min(Me.X1, Me.X2)
            Dim rightX As Integer = leftX + Math.Abs(Me.X2 - Me.X1)
            Dim topY As Integer = Math.Min(Me.Y1, Me.Y2)
            Dim bottomY As Integer = topY + Math.Abs(Me.Y2 - Me.Y1)

            ' Half the box height and width, rounded to whole pixels on assignment.
            Dim boundsvertical As Integer = Math.Abs(topY - bottomY) / 2
            Dim boundshorizontal As Integer = Math.Abs(leftX - rightX) / 2
            Dim boundingcircleradius As Double

            Dim scalefactorx As Double
            Dim scalefactory As Double

            Dim minimumx As Integer = leftX
            Dim minimumy As Integer = topY

            Dim pathrect As RectangleF = Me.HandlePath.GetBounds()
            If (pathrect.Width <= 0) Then pathrect.Width = 1
            If (pathrect.Height <= 0) Then pathrect.Height = 1

            Dim pathwidth As Integer
            Dim glassrect As RectangleF = GlassPath.GetBounds()
            ' This holds the diagonal of the lens bounds. For a 100 by 100 lens it is about 141.4,
            ' pathX1 is 100, pathY1 is about 70.7, lefttopadjust rounds 14.6 to 15, and the path
            ' origin moves 85 pixels right and down from the box corner.
            boundingcircleradius = Math.Sqrt((glassrect.Width * glassrect.Width) + (glassrect.Height * glassrect.Height))
            pathwidth = glassrect.Width
            Dim pathX1 As Double = Math.Sqrt(boundingcircleradius * boundingcircleradius / 2)
            Dim pathY1 As Double = Math.Sqrt(pathwidth * pathwidth / 2)
            Dim lefttopadjust As Integer = CInt((pathX1 - pathY1) / 2)
            minimumx += (pathX1 - lefttopadjust)
            minimumy += (pathX1 - lefttopadjust)
            ' Translate then Scale in the default prepend order scales the path first and then
            ' moves it, so the offset above is in box pixels.
            tempmatrix.Translate(minimumx, minimumy)

            ' Dividing half the box size by 24 makes the handle grow with the lens; a 100 pixel
            ' box gives a factor of about 2.08.
            scalefactorx = CDbl(boundshorizontal) / 24
            scalefactory = CDbl(boundsvertical) / 24

            tempmatrix.Scale(scalefactorx, scalefactory)

            Me.HandlePath.Transform(tempmatrix)
            tempmatrix.Dispose()

            pathrect = Me.HandlePath.GetBounds()
            ' LinearGradientBrush rejects a rectangle with zero width or height, so both are kept
            ' at 1 or more.
            If (pathrect.Width <= 0) Then pathrect.Width = 1
            If (pathrect.Height <= 0) Then pathrect.Height = 1

            ' This gradient replaces the brush set by the constructor; Draw fills the handle with
            ' it.
            Me.FillBrush = New Drawing2D.LinearGradientBrush(pathrect, Color.Tan, Color.Sienna, Drawing2D.LinearGradientMode.Vertical)
        End Sub

        Private HandlePath As Drawing2D.GraphicsPath
        Private GlassBrush As Drawing2D.PathGradientBrush

        Public Overrides Sub Draw(ByVal gr As System.Drawing.Graphics)
            Dim b As Rectangle = Me.GetBounds()
            ' A box with zero width or height draws nothing, not even the handle.
            If b.Width > 0 AndAlso b.Height > 0 Then


                Dim EllipsePath As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath(Drawing2D.FillMode.Alternate)
                EllipsePath.AddEllipse(b)
                EllipsePath.CloseAllFigures()

                ' The handle is painted before the image and the glass, so the lens covers it
                ' where they overlap.
                Me.CreateHandlePath(EllipsePath)
                gr.FillPath(Me.FillBrush, Me.HandlePath)
                gr.DrawPath(Me.BorderPen.Pen, Me.HandlePath)

                If Not ImgToMagnify Is Nothing Then
                    ' The image is drawn at the box's top-left corner without being fitted to the
                    ' box.
                    gr.DrawImage(ImgToMagnify, New PointF(b.Left, b.Top))
                End If

                ' The glass brush from the previous draw is released before one is built for the
                ' current ellipse; Dispose releases the last one.
                If Not Me.GlassBrush Is Nothing Then Me.GlassBrush.Dispose()
                Me.GlassBrush = New System.Drawing.Drawing2D.PathGradientBrush(EllipsePath)
                ' Both colours have alpha 50, so the image stays visible under a light centre
                ' fading to grey at the rim.
                Me.GlassBrush.CenterColor = Color.FromArgb(50, 255, 255, 255)
                Me.GlassBrush.SurroundColors = New Color() {Color.FromArgb(50, 100, 100, 100)}
                gr.FillPath(GlassBrush, EllipsePath)
                gr.DrawPath(Me.BorderPen.Pen, EllipsePath)
                EllipsePath.Dispose()

                If Me.IsSelected = True Then
                    ' Highlight comes last so it sits on top of the lens.
                    Me.Highlight(gr)
                End If

            End If

        End Sub

        Public Overrides Function GetBounds() As Rectangle
            ' Corners may be stored in either order; X1 50 and X2 10 give left 10 and width 40.
            Return New Rectangle(Math.Min(X1, X2), Math.Min(Y1, Y2), Math.Abs(X2 - X1), Math.Abs(Y2 - Y1))
        End Function

        Public Overrides Function TrySelect(ByVal x As Integer, ByVal y As Integer) As DrawablePicture.DrawableState
            If IsSelectable Then
                ' Corner handles are tested before the body, so a press on a corner inside the box
                ' starts scaling, not dragging.
                If SizeBR.Contains(x, y) Then
                    CurrentState = DrawablePicture.DrawableState.scalebr
                ElseIf SizeTR.Contains(x, y) Then
                    CurrentState = DrawablePicture.DrawableState.scaletr
                ElseIf SizeTL.Contains(x, y) Then
                    CurrentState = DrawablePicture.DrawableState.scaletl
                ElseIf SizeBL.Contains(x, y) Then
                    CurrentState = DrawablePicture.DrawableState.scalebl
                ElseIf GetBounds().Contains(x, y) Then
                    CurrentState = DrawablePicture.DrawableState.dragging
                Else
                    CurrentState = DrawablePicture.DrawableState.none
                End If
                Return CurrentState
            End If
        End Function
        Public Overrides Function PointIsOver(ByVal x As Integer, ByVal y As Integer) As DrawablePicture.DrawableState
            ' Unlike TrySelect this leaves CurrentState alone, and HighlightEditIcon runs on every
            ' hover whether or not anything was hit.
            Dim HoverState As DrawablePicture.DrawableState = GetHandle(x, y)
            If HoverState = DrawablePicture.DrawableState.none Then
                If GetBounds.Contains(x, y) Then
                    HoverState = DrawablePicture.DrawableState.dragging
                End If
            End If
            HighlightEditIcon(x, y)
            Return HoverState
        End Function
        Public Overrides Sub ScaleToPoint(ByVal x As Integer, ByVal y As Integer)
            ScaleToPointConstant(x, y)
        End Sub

        Public Overrides Function GetPath() As System.Drawing.Drawing2D.GraphicsPath
            ' The returned path is the rectangle of the box, not the drawn ellipse.
            Dim EllipsePath As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
            Dim rect As Rectangle = Me.GetBounds()
            EllipsePath.AddRectangle(rect)
            Return EllipsePath
        End Function

        Public Overrides Function GetEntireBounds() As Rectangle
            Dim GraphicsPath As New Drawing2D.GraphicsPath
            Try
                ' HandlePath is whatever the last InitializeGraphics or Draw left, so these bounds
                ' follow the last paint. A union from (0,0) to (100,100) comes back as
                ' (-10,-10,120,120).
                GraphicsPath.AddPath(HandlePath, False)
                GraphicsPath.AddRectangle(Me.GetBounds())

                Dim r As RectangleF = GraphicsPath.GetBounds()
                r.Inflate(10, 10)
                Return New Rectangle(CInt(r.Left), CInt(r.Top), CInt(r.Width), CInt(r.Height))
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                GraphicsPath.Dispose()
            End Try
        End Function

        Public Overrides Sub TranslateToPoint(ByVal x As Integer, ByVal y As Integer)
            ' Width and height keep their signs, so the corner order survives a move. With X1 10,
            ' X2 60, MouseDownX 5 and x 100, X1 becomes 95 and X2 145.
            Dim width As Integer = X2 - X1
            Dim height As Integer = Y2 - Y1
            X1 = x - MouseDownX
            Y1 = y - MouseDownY
            X2 = X1 + width
            Y2 = Y1 + height
        End Sub

        Public Overrides Function IsEmpty() As Boolean
            ' Only a box whose two corners coincide counts as empty; a flat box with one nonzero
            ' side is not empty, yet Draw still skips it.
            Return X1 = X2 AndAlso Y1 = Y2
        End Function

    End Class

    <Serializable()> _
    Public Class DrawablePen
        Inherits Drawable

        ''' <summary>
        ''' Starts with one point at the origin; the positional constructor overwrites it with the
        ''' start point.
        ''' </summary>
        Public Points() As PointF = New PointF(0) {}

        Public Sub New()
            MyBase.New()
            FillBrush = New SolidBrush(Color.FromArgb(40, 0, 0, 0))
            BorderPen = New SydaRa.Graphics.Serializable.SerializablePen(Color.Red, 3)
            Font = New Font(Font, FontStyle.Bold)
        End Sub

        Public Sub New(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal ColorARGB As Integer)
            Me.New()
            Me.X1 = X1
            Me.Y1 = Y1
            ' The box starts at the first point, so ScaleToPoint grows it from there.
            Me.X2 = X1
            Me.Y2 = Y1
            IsScalable = False
            Points(0) = New PointF(X1, Y1)
            BorderPen.ColorARG = ColorARGB
        End Sub

        Public Overrides Sub Draw(ByVal gr As System.Drawing.Graphics)
            ' AddCurve needs at least two points, so a stroke that has not moved yet is not drawn.
            If Points.Length < 2 Then Exit Sub
            Dim p As New Drawing2D.GraphicsPath
            Try
                p.AddCurve(Points)
                ' A failure while drawing is swallowed, so DrawablePicture.Draw goes on to the
                ' next item.
                gr.DrawPath(BorderPen.Pen, p)
                If IsSelected Then gr.DrawPath(HighLightPen, p)
            Catch
            Finally
                If Not p Is Nothing Then p.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' The box is kept current by ScaleToPoint and the move methods, not recomputed from the
        ''' points.
        ''' </summary>
        Public Overrides Function GetBounds() As Rectangle
            Try
                Return New Rectangle(Math.Min(X1, X2), Math.Min(Y1, Y2), Math.Abs(X2 - X1), Math.Abs(Y2 - Y1))
            Catch
            End Try
        End Function

        Public Overrides Sub Translate(ByVal DeltaX As Integer, ByVal DeltaY As Integer)

            ' A new array is filled and then swapped in, so Points never holds a half-shifted set.
            Dim NewPoints(Points.Length - 1) As PointF
            For i As Integer = 0 To Points.Length - 1
                Dim new_pt As New PointF(Points(i).X, Points(i).Y)
                new_pt.X = new_pt.X + DeltaX
                new_pt.Y = new_pt.Y + DeltaY
                NewPoints(i) = new_pt
            Next
            Points = NewPoints
            ' The box moves with the points.
            MyBase.Translate(DeltaX, DeltaY)
        End Sub

        Public Overrides Function TrySelect(ByVal x As Integer, ByVal y As Integer) As SydaRa.Graphics.Drawable.DrawablePicture.DrawableState
            If IsSelectable Then
                ' Are we on any of the points?
                Dim found As Boolean = False
                Dim p As PointF
                For Each p In Points
                    ' A hit is within 5 pixels of a vertex, so dx 3, dy 3 is one and dx 10, dy 10
                    ' is not. Only the vertices are tested, not the curve between them.
                    If Math.Sqrt((p.X - x) ^ 2 + (p.Y - y) ^ 2) < 5 Then
                        found = True
                        CurrentState = DrawablePicture.DrawableState.dragging
                        Exit For
                    End If
                Next p

                ' See if we found anything.
                If Not found Then CurrentState = DrawablePicture.DrawableState.none
                ' Only dragging or none can come back, since a stroke has no scale handles.
                Return CurrentState
            End If
        End Function

        Public Overrides Function PointIsOver(ByVal x As Integer, ByVal y As Integer) As SydaRa.Graphics.Drawable.DrawablePicture.DrawableState
            If IsSelectable Then
                HighlightEditIcon(x, y)
                Dim p As PointF
                For Each p In Points
                    ' See if we're over the point.
                    If Math.Sqrt((p.X - x) ^ 2 + (p.Y - y) ^ 2) < 5 Then
                        Return DrawablePicture.DrawableState.dragging
                    End If
                Next p
                Return DrawablePicture.DrawableState.none
            End If
        End Function

        Public Overrides Function GetPath() As System.Drawing.Drawing2D.GraphicsPath
            ' Each call builds a new path, which the caller then owns.
            Dim p As New Drawing2D.GraphicsPath
            p.AddCurve(Points)
            Return p
        End Function

        Public Overrides Sub TranslateToPoint(ByVal x As Integer, ByVal y As Integer)
            Dim width As Integer = X2 - X1
            Dim height As Integer = Y2 - Y1
            ' The old corner is saved so every point shifts by the amount the box moved; X1 going
            ' from 10 to 40 shifts each point 30 to the right.
            Dim DeltaX As Integer = X1
            Dim DeltaY As Integer = Y1
            X1 = x - MouseDownX
            Y1 = y - MouseDownY
            X2 = X1 + width
            Y2 = Y1 + height
            DeltaX = X1 - DeltaX
            DeltaY = Y1 - DeltaY

            Dim NewPoints(Points.Length - 1) As PointF
            For i As Integer = 0 To Points.Length - 1
                Dim new_pt As New PointF(Points(i).X, Points(i).Y)
                new_pt.X = new_pt.X + DeltaX
                new_pt.Y = new_pt.Y + DeltaY
                NewPoints(i) = new_pt
            Next
            Points = NewPoints
        End Sub

        Public Overrides Function GetEntireBounds() As Rectangle
            Dim r As Rectangle = Me.GetBounds()
            ' Grows the box by 6 on each side; (10,10,50,20) becomes (4,4,62,32).
            r.Inflate(6, 6)
            Return r
        End Function

        Public Overrides Sub ScaleToPoint(ByVal x As Integer, ByVal y As Integer)
            Dim p As New PointF(x, y)
            ' A repeated position is ignored, so holding the pointer still adds no duplicate
            ' points.
            If Not p.Equals(Points(Points.Length - 1)) Then
                ' Make the array bigger.
                ReDim Preserve Points(Points.Length)
                Points(Points.Length - 1) = p
                ' Because the box started as the first point, growing it to each new point keeps
                ' it the minimum and maximum of all points; after (10,10) and (4,20), X1 is 4 and
                ' Y2 is 20.
                If x < X1 Then X1 = x
                If x > X2 Then X2 = x
                If y < Y1 Then Y1 = y
                If y > Y2 Then Y2 = y
            End If
        End Sub

        Public Overrides Function IsEmpty() As Boolean
            ' A press without movement leaves one point, and SelectObjectAt passes over such a
            ' stroke as empty.
            Return Points.Length < 2
        End Function

    End Class

End Namespace
