' Shows a bitmap as a movable, selectable shape on the drawing surface. The image is drawn at
' X1,Y1 at its own pixel size. Setting the image resizes the X1..X2, Y1..Y2 box to match. For XML
' serialization, the image travels as the ImgStr string, and the Img property is skipped. The
' shape can be dragged, but TrySelect offers no resize handles and PointIsOver never reports a
' hover state.
Imports SydaRa.Graphics.Drawable.Drawable
Imports System.Drawing
Imports SydaRa.Objects.Serialization
Imports System.Xml.Serialization
Namespace Drawable
<Serializable()> Public Class DrawableImg
    Inherits Drawable
    Private _Img As Image
    Public ShowBorder As Boolean
    ''' <summary>
    ''' Disposes the base resources first, then the held image, so this object owns the Image it was
    ''' given.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        If Not Me._Img Is Nothing Then Me._Img.Dispose()
    End Sub
    <XmlIgnore()> Public Property Img() As Image
        Get
            Return _Img
        End Get
        Set(ByVal Value As Image)
            ' Value must not be Nothing, because its Width and Height are read next to size the
            ' box; for example, X1=10 and a 50-pixel-wide image give X2=60.
            Me._Img = value
            Me.X2 = X1 + _Img.Width
            Me.Y2 = Y1 + _Img.Height
            ' Clears the cached string so the next ImgStr read re-encodes the new image.
            _ImgStr = ""
        End Set
    End Property

    Private _ImgStr As String
    ''' <summary>
    ''' Serialized in place of Img; the getter encodes lazily and caches the result in _ImgStr.
    ''' </summary>
    Public Property ImgStr() As String
        Get
            If _ImgStr = "" Then _ImgStr = BitmapToString(Img)
            Return _ImgStr
        End Get
        Set(ByVal Value As String)
            _ImgStr = Value
            ' Assigning Img clears _ImgStr again, so a later read re-encodes the decoded bitmap
            ' instead of returning Value.
            Img = StringToBitmap(Value)
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal Img As Image, ByVal ShowBorder As Boolean)
        Me.New()
        Me.Img = Img
        Me.ShowBorder = ShowBorder
    End Sub
    Public Overrides Sub Draw(ByVal gr As System.Drawing.Graphics)
        If Not Me.Img Is Nothing Then
            ' Drawn at natural size from the top-left corner; X2/Y2 do not stretch the image.
            gr.DrawImage(Me.Img, Me.X1, Me.Y1)
            If ShowBorder Then gr.DrawRectangle(Me.BorderPen.Pen, New Rectangle(Me.X1, Me.Y1, Img.Width, Img.Height))
        End If
    End Sub
    Public Overrides Function GetBounds() As System.Drawing.Rectangle
        ' Normalizes the corners so the rectangle is valid even when X2 < X1 or Y2 < Y1.
        Dim rect As New Rectangle(Math.Min(Me.X1, Me.X2), Math.Min(Me.Y1, Me.Y2), Math.Abs(Me.X2 - Me.X1), Math.Abs(Me.Y2 - Me.Y1))
        Return rect
    End Function
    Public Overrides Function TrySelect(ByVal x As Integer, ByVal y As Integer) As DrawablePicture.DrawableState
        If Me.IsSelectable Then
            If Me.GetBounds.Contains(x, y) Then
                Return DrawablePicture.DrawableState.dragging
            Else
                Return DrawablePicture.DrawableState.none
            End If
        Else
            Return DrawablePicture.DrawableState.none
        End If
    End Function
    Public Overrides Function PointIsOver(ByVal x As Integer, ByVal y As Integer) As DrawablePicture.DrawableState
        Return DrawablePicture.DrawableState.none
    End Function
    Public Overrides Sub ScaleToPoint(ByVal x As Integer, ByVal y As Integer)
        ' Only the box changes; Draw still paints the image at its own size.
        Me.X2 = x
        Me.Y2 = y
    End Sub
    Public Overrides Function GetEntireBounds() As System.Drawing.Rectangle
        Return Me.GetBounds
    End Function
    Public Overrides Sub TranslateToPoint(ByVal x As Integer, ByVal y As Integer)
        Dim temp_width As Integer
        Dim temp_height As Integer
        temp_width = Me.X2 - Me.X1
        temp_height = Me.Y2 - Me.Y1
        ' Keeps the size while moving, e.g. X1=10, X2=60, MouseDownX=5, x=100 gives X1=95, X2=145.
        Me.X1 = x - Me.MouseDownX
        Me.Y1 = y - Me.MouseDownY
        Me.X2 = Me.X1 + temp_width
        Me.Y2 = Me.Y1 + temp_height
    End Sub
    Public Overrides Function GetPath() As System.Drawing.Drawing2D.GraphicsPath
        Dim path As New Drawing2D.GraphicsPath
        Dim rect As Rectangle = Me.GetBounds
        path.AddRectangle(rect)
        Return path
    End Function
    Public Overrides Function IsEmpty() As Boolean
        If Me.X1 = Me.X2 And Me.Y1 = Me.Y2 Then Return True
        Return False
    End Function
End Class
End Namespace
