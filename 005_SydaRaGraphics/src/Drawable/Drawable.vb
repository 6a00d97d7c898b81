' Base class for shapes on a drawing surface, built on the corners X1,Y1 and X2,Y2 and the pens,
' brushes and font used to paint them. Subclasses supply drawing, bounds, hit-testing, scaling and
' translation, while this class provides shared rotation, square-locked scaling, selection
' highlighting and state dispatch. Highlight fills the four handle rectangles that GetHandle
' tests, so handle hits only register after a scalable shape has been highlighted at least once.
' Transform routes each mouse move to translate, rotate or scale according to CurrentState.
' ArrowPath is a plain holder for an arrow's path, tip point and angle.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports SydaRa.Graphics.Serializable
Imports System.Xml.Serialization


Namespace Drawable


<Serializable()> _
Public MustInherit Class Drawable
    Implements IDisposable


    ' Variables needed for all drawables
    <XmlIgnore()> Public MouseDownX As Integer 'Mouse down offset
    <XmlIgnore()> Public MouseDownY As Integer 'Mouse down offset

    ''' <summary>
    ''' Marked XmlIgnore, so it is rebuilt as a new yellow pen on deserialization rather than
    ''' stored.
    ''' </summary>
    <XmlIgnore()> Public HighLightPen As New Pen(Color.Yellow, 1)
    ''' <summary>
    ''' Not marked XmlIgnore, so the border is written out through the SerializablePen wrapper.
    ''' </summary>
    Public BorderPen As SerializablePen

    Private CurrentEditIconColor As Color = Color.Green 'variables used to make EdditIcon "blink"
    Private EditIconColorOn As Color = Color.LightGreen
    Private EditIconColorOff As Color = Color.Green

    <XmlIgnore()> Public TextBrush As New SolidBrush(Color.Black) 'Font color
    <XmlIgnore()> Protected FillBrush As Brush 'Shape fill brush

    ''' <summary>
    ''' The handle rectangles stay empty until Highlight runs with IsScalable set; an empty
    ''' Rectangle contains no point, so GetHandle reports none before that.
    ''' </summary>
    <XmlIgnore()> Protected SizeBR As Rectangle 'put here for performance
    <XmlIgnore()> Protected SizeTR As Rectangle 'put here for performance
    <XmlIgnore()> Protected SizeTL As Rectangle 'put here for performance
    <XmlIgnore()> Protected SizeBL As Rectangle 'put here for performance

    <XmlIgnore()> Protected HandleBrush As SolidBrush = New SolidBrush(Color.GhostWhite) 'Brushcolor for handles
    <XmlIgnore()> Protected HandlePen As Pen = New Pen(Color.Gray, 1) 'Pencolor for handles

    ''' <summary>
    ''' Highlight disposes and replaces this path each time it draws the edit button, so its shape
    ''' always matches the last highlighted bounds.
    ''' </summary>
    <XmlIgnore()> Protected EditIcon As New GraphicsPath() 'edit icon is part of shape (not overridden)

    'Condition Variables for all shapes: 
    '=================================
    <XmlAttribute()> Public X1 As Integer              'Start point x1
    <XmlAttribute()> Public Y1 As Integer              'Start point y1
    <XmlAttribute()> Public X2 As Integer              'Endpoint x2
    <XmlAttribute()> Public Y2 As Integer              'Endpoint y2

    Public IsSelectable As Boolean = True             'set this false prevent selection
    Public ShowEditButton As Boolean = True           'set this false prevent edit aptions
    Public IsScalable As Boolean = True               'set this false prevent scaling
    <XmlAttribute()> Public Angle As Integer = 0               'Angle
    Public _Font As SerializableFont                   'Font

    ''' <summary>
    ''' Font returns this instance whenever _Font is Nothing.
    ''' </summary>
    Private FontDefault As New Font("Arial", 8.5, FontStyle.Regular, GraphicsUnit.Point) 'So we don’t dispose original

    <XmlIgnore()> Public Property Font() As Font       'Font
        Get
            If _Font Is Nothing Then
                Return FontDefault
            Else
                Return _Font.GetFont
            End If

        End Get
        Set(ByVal value As Font)
            ' The wrapper is created on first assignment, so setting Font is what makes a font
            ' part of the serialized data.
            If _Font Is Nothing Then
                _Font = New SerializableFont
            End If
            _Font.SetFont(value)
        End Set
    End Property

    Private _CurrentState As DrawablePicture.DrawableState = DrawablePicture.DrawableState.none
    <XmlIgnore()> Public Property CurrentState() As DrawablePicture.DrawableState
        Get
            Return _CurrentState
        End Get
        Set(ByVal value As DrawablePicture.DrawableState)
            _CurrentState = value
        End Set
    End Property

    Private _IsSelected As Boolean = False
    <XmlIgnore()> Public Property IsSelected() As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            _IsSelected = value

        End Set
    End Property

    Public Sub New()
        ' Defaults are a black border 3 wide and a light grey fill with alpha 230.
        BorderPen = New SerializablePen(Color.Black, 3)
        FillBrush = New SolidBrush(Color.FromArgb(230, 230, 230, 230))
    End Sub

    Public Sub New(ByVal FillBrush As Brush, ByVal BorderPen As SerializablePen)
        ' The passed brush and pen are stored as given, and Dispose will later dispose them.
        Me.FillBrush = FillBrush
        Me.BorderPen = BorderPen
    End Sub
    '========================================================================================================================
    Public MustOverride Sub Draw(ByVal gr As System.Drawing.Graphics)
    Public MustOverride Function GetPath() As GraphicsPath
    Public MustOverride Function GetBounds() As Rectangle		'Used to highlight selected shapes
    Public MustOverride Function GetEntireBounds() As Rectangle 'Returns entire bounds, including borders
    Public MustOverride Function TrySelect(ByVal x As Integer, ByVal y As Integer) As DrawablePicture.DrawableState
    Public MustOverride Function PointIsOver(ByVal x As Integer, ByVal y As Integer) As DrawablePicture.DrawableState
    Public MustOverride Sub ScaleToPoint(ByVal x As Integer, ByVal y As Integer)
    Public MustOverride Sub TranslateToPoint(ByVal x As Integer, ByVal y As Integer)
    Public MustOverride Function IsEmpty() As Boolean

    '=========================================================================================================================
    Public Overridable Sub RotateToPoint(ByVal x As Integer, ByVal y As Integer)
        ' rotation by x dragging point to horizontal plane (translate, y)

        Dim P As Point = New Point(X1 + (X2 - X1) \ 2, Y1 + (Y2 - Y1) \ 2) 'Center of the shape

        Dim angRad As New Single 'Angle from center to point
        Dim angDec As Integer 'Angle to rotate arrow to follow cursor
        ' The rotation pivot P uses integer halves; for X1=0 and X2=5 the centre X is 0+5\2=2.
        angRad = Library.AngleBetweenPoints(P.X, P.Y, x, y)

        ' CInt rounds the value from AngleBetweenPoints, then 90 is subtracted; a result of 90
        ' gives Angle 0.
        angDec = CInt(angRad) - 90
        Me.Angle = angDec 'find difference and decriment by 90 degress
    End Sub

    Protected Sub Rotate(ByRef P As System.Drawing.Drawing2D.GraphicsPath, ByVal RotateAngle As Integer)
        'Sub used by ScaleToPoint() & Draw() functions in arrow and box shapes

        Dim Rotation As New System.Drawing.Drawing2D.Matrix
        ' This centre is measured back from X2, so with X1=0 and X2=5 it gives 5-2=3.
        Dim CenterP As PointF = New PointF(X2 - ((X2 - X1) \ 2), Y2 - ((Y2 - Y1) \ 2))
        ' Matrix.RotateAt takes degrees and turns about CenterP; the path is then changed in place
        ' and the matrix released.
        Rotation.RotateAt(RotateAngle, CenterP)
        P.Transform(Rotation)
        Rotation.Dispose()
    End Sub

    ''' <summary>
    ''' The dragged corner jumps to the cursor, then the shorter side grows by the difference so
    ''' width equals height. For example, with scalebr, X1=0, Y1=0 and the cursor at (10,4), dx=10,
    ''' dy=4 and d2=6, so Y2 becomes 10, giving a 10 by 10 square.
    ''' </summary>
    Protected Sub ScaleToPointConstant(ByVal x As Integer, ByVal y As Integer)
        'Scale like Windows Dlg Edit
        Select Case CurrentState
            Case DrawablePicture.DrawableState.scalebr
                X2 = x : Y2 = y
                Dim dx, dy, d2 As Integer
                dx = X2 - X1 : dy = Y2 - Y1 : d2 = Math.Abs(dx - dy)
                If (dx) > (dy) Then Y2 += d2
                If (dy) > (dx) Then X2 += d2
            ' The left and bottom edges move here; a taller-than-wide result is squared by pushing
            ' X1 further left, keeping X2 fixed.
            Case DrawablePicture.DrawableState.scalebl
                X1 = x : Y2 = y
                Dim dx, dy, d2 As Integer
                dx = X2 - X1 : dy = Y2 - Y1 : d2 = Math.Abs(dx - dy)
                If (dx) > (dy) Then Y2 += d2
                If (dy) > (dx) Then X1 -= d2
            ' Both top-left edges move, so squaring extends up or left, away from the fixed
            ' bottom-right corner.
            Case DrawablePicture.DrawableState.scaletl
                X1 = x : Y1 = y
                Dim dx, dy, d2 As Integer
                dx = X2 - X1 : dy = Y2 - Y1 : d2 = Math.Abs(dx - dy)
                If (dx) > (dy) Then Y1 -= d2
                If (dy) > (dx) Then X1 -= d2
            ' With equal dx and dy, neither branch runs and the shape stays as dragged.
            Case DrawablePicture.DrawableState.scaletr
                X2 = x : Y1 = y
                Dim dx, dy, d2 As Integer
                dx = X2 - X1 : dy = Y2 - Y1 : d2 = Math.Abs(dx - dy)
                If (dx) > (dy) Then Y1 -= d2
                If (dy) > (dx) Then X2 += d2
        End Select
    End Sub


    ''' <summary>
    ''' This only changes the colour; the new colour shows on the next Highlight call.
    ''' </summary>
    Protected Sub HighlightEditIcon(ByVal x, ByVal y)
        If EditIcon Is Nothing = False Then
            If EditIcon.IsVisible(x, y) Then
                CurrentEditIconColor = EditIconColorOn
            Else
                CurrentEditIconColor = EditIconColorOff
            End If
        End If
    End Sub

    Public Function EditButtonIsAt(ByVal x, ByVal y) As Boolean
        ' Returns False when EditIcon is Nothing; before any Highlight it is an empty path, which
        ' contains no point.
        If EditIcon Is Nothing = False Then
            Return EditIcon.IsVisible(x, y)
        End If
    End Function

    Protected Sub Highlight(ByRef GR As System.Drawing.Graphics)
        Dim PB As Drawing2D.PathGradientBrush
        Dim C() As Color
        Dim P() As Point
        Dim Offset As Integer

        ' Bounds come from the subclass, so handles and the edit button follow each shape's own
        ' GetBounds.
        Dim R As Rectangle = GetBounds()
        GR.DrawRectangle(HighLightPen, R)

        If IsScalable Then
            ' Each handle is a 10 by 10 square centred on a corner; for bounds (100,50) 40 wide
            ' and 20 high, SizeBR is (135,65,10,10).
            Offset = 5 'stnd offset from actual point to draw handle
            SizeBL = New Rectangle(R.X - Offset, R.Y + R.Height - Offset, Offset + Offset, Offset + Offset)
            GR.FillRectangle(HandleBrush, SizeBL)
            GR.DrawRectangle(HandlePen, SizeBL)

            SizeBR = New Rectangle(R.X + R.Width - Offset, R.Y + R.Height - Offset, Offset + Offset, Offset + Offset)
            GR.FillRectangle(HandleBrush, SizeBR)
            GR.DrawRectangle(HandlePen, SizeBR)

            SizeTL = New Rectangle(R.X - Offset, R.Y - Offset, Offset + Offset, Offset + Offset)
            GR.FillRectangle(HandleBrush, SizeTL)
            GR.DrawRectangle(HandlePen, SizeTL)

            SizeTR = New Rectangle(R.X + R.Width - Offset, R.Y - Offset, Offset + Offset, Offset + Offset)
            GR.FillRectangle(HandleBrush, SizeTR)
            GR.DrawRectangle(HandlePen, SizeTR)
        End If

        ' The edit button is a triangle inside the top-right corner, spanning 20 pixels wide and
        ' 22 pixels high from R.Y+2.
        If ShowEditButton Then
            'Edit Button
            If Not EditIcon Is Nothing Then EditIcon.Dispose()
            EditIcon = New GraphicsPath(FillMode.Alternate)
            ReDim P(2)
            P(0) = New Point(R.X + R.Width - 22, R.Y + 2)
            P(1) = New Point(R.X + R.Width - 2, R.Y + 12)
            P(2) = New Point(R.X + R.Width - 22, R.Y + 24)
            EditIcon.AddLines(P)
            EditIcon.CloseAllFigures()

            ' The gradient runs from white at the centre to CurrentEditIconColor at the edges,
            ' which is how the hover colour shows.
            PB = New Drawing2D.PathGradientBrush(P)
            PB.CenterColor = Color.White
            ReDim C(0)
            C(0) = CurrentEditIconColor
            PB.SurroundColors = C

            GR.FillPath(PB, EditIcon)
            PB.Dispose()
            GR.DrawPath(HandlePen, EditIcon)
        End If
    End Sub

    ''' <summary>
    ''' States other than dragging, rotating and the four scale states leave the shape unchanged.
    ''' </summary>
    Public Sub Transform(ByVal CurrentMousePoint As Point)
        'translate shape depending on State
        Select Case Me.CurrentState
            Case DrawablePicture.DrawableState.dragging
                Me.TranslateToPoint(CurrentMousePoint.X, CurrentMousePoint.Y)
            Case DrawablePicture.DrawableState.rotating
                Me.RotateToPoint(CurrentMousePoint.X, CurrentMousePoint.Y)
            Case DrawablePicture.DrawableState.scalebr, DrawablePicture.DrawableState.scaletr, DrawablePicture.DrawableState.scalebl, DrawablePicture.DrawableState.scaletl
                Me.ScaleToPoint(CurrentMousePoint.X, CurrentMousePoint.Y)
        End Select
    End Sub

    Protected Function GetHandle(ByVal x As Integer, ByVal y As Integer) As DrawablePicture.DrawableState
        ' Unselected shapes never report a handle, even if stale handle rectangles remain from an
        ' earlier highlight.
        If Me.IsSelected = False Then Return DrawablePicture.DrawableState.none
        ' Checks run BR, TR, BL, then TL, so on a tiny shape with overlapping handles the earlier
        ' one wins.
        If SizeBR.Contains(x, y) Then Return DrawablePicture.DrawableState.scalebr
        If SizeTR.Contains(x, y) Then Return DrawablePicture.DrawableState.scaletr
        If SizeBL.Contains(x, y) Then Return DrawablePicture.DrawableState.scalebl
        If SizeTL.Contains(x, y) Then Return DrawablePicture.DrawableState.scaletl
        Return DrawablePicture.DrawableState.none
    End Function

    Public Sub StartTransform(ByVal CurrentMouse As Point)
        ' Stores the press point relative to the start corner; a press at (120,60) on a shape at
        ' X1=100, Y1=50 gives 20 and 10.
        MouseDownX = CurrentMouse.X - Me.X1
        MouseDownY = CurrentMouse.Y - Me.Y1
    End Sub

    Public Overridable Sub Translate(ByVal DeltaX As Integer, ByVal DeltaY As Integer)
        ' Both corners shift by the same delta, so size and orientation are kept.
        X1 += DeltaX : X2 += DeltaX
        Y1 += DeltaY : Y2 += DeltaY
    End Sub

    Public Sub NormalizeBounds()
        'bug fix for rubberbanding, will appear like a stick if not
        Dim shapeWidth As Integer = Math.Abs(X2 - X1)
        Dim shapeHeight As Integer = Math.Abs(Y2 - Y1)
        X1 = Math.Min(X1, X2)
        X2 = X1 + shapeWidth
        Y1 = Math.Min(Y1, Y2)
        Y2 = Y1 + shapeHeight

    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose

        Try

            ' A throw partway through skips the remaining disposals, and the exception is written
            ' to the trace without being rethrown.
            If Not HighLightPen Is Nothing Then HighLightPen.Dispose()
            If Not BorderPen Is Nothing Then BorderPen.Dispose()
            If Not TextBrush Is Nothing Then TextBrush.Dispose()
            If Not FillBrush Is Nothing Then FillBrush.Dispose()
            ' Through the Font property this disposes FontDefault when _Font is Nothing, otherwise
            ' whatever _Font.GetFont returns.
            If Not Font Is Nothing Then Font.Dispose()
            If Not HandleBrush Is Nothing Then HandleBrush.Dispose()
            If Not HandlePen Is Nothing Then HandlePen.Dispose()
            If Not EditIcon Is Nothing Then EditIcon.Dispose()

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try

    End Sub

End Class

#Region " ArrowPath "
''' <summary>
''' Holds no behaviour, only a path, its tip point and a rotation in whole units.
''' </summary>
<Serializable()> Public Class ArrowPath
    'Arrow Definitioin Class: Entire Shape
    'used in Draw funtions

    Public GraphicsPath As System.Drawing.Drawing2D.GraphicsPath      'Main Arrow Path
    ''' <summary>
    ''' The point runs from the tail to the tip of the arrow.
    ''' </summary>
    Public ArrowPoint As Point		    ' Pointer from tail to tip
    Public Angle As Integer = 0	    'The arrows rotation

End Class
#End Region


End Namespace
