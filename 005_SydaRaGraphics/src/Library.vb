' Shared helpers of two kinds: geometric tests that decide whether a point lies on or near a
' segment, ellipse or polygon, and bitmap operations for colour replacement, a jittered blur,
' path-shaped cropping, greyscale conversion and mapping file extensions to image formats.
' PointNearSegment builds on DistToSegment, while the other tests stand alone. ReplaceColor, Blur
' and Blur_slow change the bitmap passed in and return that same object. Crop and CreateGrayScale
' draw into a new bitmap.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Public Module Library

#Region "Relationships"
    ''' <summary>
    ''' Returns a bearing in degrees from point a to point b, built from one quadrant's arctangent
    ''' plus a base of 0, 90, 180 or 270. For example, a=(0,0) and b=(1,1) has both coordinates
    ''' growing, so Slope = 1/1, Atan gives 45 and Angle = 135. Points with equal X where b's Y is
    ''' not greater than a's match no branch, so Angle keeps its default 0.
    ''' </summary>
    Public Function AngleBetweenPoints(ByVal inPtXa As Integer, ByVal inPtYa As Integer, _
ByVal inPtXb As Integer, ByVal inPtYb As Integer) As Single

        Dim Angle As Single
        Dim Slope As Single
        Dim inDeltaX As Integer
        Dim inDeltaY As Integer

        Const Deg As Single = 57.29578 ' 180/Math.PI()

        ' The deltas are absolute: each branch chooses the quadrant by comparing raw coordinates,
        ' so the arctangent of the ratio always stays within 0 to 90 degrees.
        inDeltaX = Math.Abs(inPtXb - inPtXa)
        inDeltaY = Math.Abs(inPtYb - inPtYa)

        'Quadrant 4 -South-East SE
        If inPtXb > inPtXa And inPtYb < inPtYa Then
            'LcnPts(1) is in the lower-right quadrant relative to LcnPts(0).
            Slope = inDeltaX / inDeltaY
            ' Here b lies right of a with a smaller Y, so the angle stays below 90; dx=1 and dy=1
            ' give 45.
            Angle = Math.Atan(Slope) * Deg

            'Quad -axis South S
        ElseIf inPtXb > inPtXa And inPtYb = inPtYa And inDeltaY = 0 Then
            'LcnPts(1) and LcnPts(0) are equal in Y axis.
            ' Avoid divide by zero.
            Angle = 90

            'Quadrant 1 - North-East NE
        ElseIf inPtXb > inPtXa And inPtYb > inPtYa Then
            'LcnPts(1) is in the upper-right quadrant relative to LcnPts(0).
            Slope = inDeltaY / inDeltaX
            Angle = 90 + Math.Atan(Slope) * Deg

            'Quad - axis North N
        ElseIf inPtXb = inPtXa And inPtYa < inPtYb And inDeltaX = 0 Then
            'LcnPts(1) and LcnPts(0) are equal in X axis.
            ' Avoid divide by zero.
            Angle = 180

            'Quadrant 2
        ElseIf inPtXb < inPtXa And inPtYb > inPtYa Then
            ' LcnPts(1) is in the upper-left quadrant relative to LcnPts(0).
            Slope = inDeltaX / inDeltaY
            Angle = 180 + Math.Atan(Slope) * Deg

            'Quad - axis South S
        ElseIf inPtXb < inPtXa And inPtYa = inPtYa And inDeltaY = 0 Then
            'LcnPts(1) and LcnPts(0) are equal in Y axis.
            ' Avoid divide by zero.
            Angle = 270

            'Quadrant 3 - South-West
        ElseIf inPtXb < inPtXa And inPtYb < inPtYa Then
            'LcnPts(1) is in the lower-left quadrant relative to LcnPts(0).
            Slope = inDeltaY / inDeltaX
            Angle = 270 + Math.Atan(Slope) * Deg

        End If

        Return Angle

    End Function
    ''' <summary>
    ''' Shortest distance from (px, py) to the segment. The point is projected onto the segment's
    ''' line, and the distance is measured to the nearer end when the projection falls outside the
    ''' segment. For example, point (5,5) and segment (0,0)-(10,0) give t = 50/100 = 0.5, foot (5,0)
    ''' and distance 5.
    ''' </summary>
    Public Function DistToSegment(ByVal px As Integer, ByVal py As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Double
        Dim dx As Double = x2 - x1
        Dim dy As Double = y2 - y1

        ' A zero-length segment would make the projection's denominator zero, so the distance to
        ' its single point is returned instead.
        If dx = 0 And dy = 0 Then
            dx = px - x1
            dy = py - y1
            Return Math.Sqrt(dx * dx + dy * dy)
        End If

        ' The projection of the point onto the segment's line, as a fraction of the segment.
        Dim t As Double = ((px - x1) * dx + (py - y1) * dy) / (dx * dx + dy * dy)
        ' t < 0 puts the foot before (x1, y1) and t > 1 puts it past (x2, y2); in those cases the
        ' nearer end point is used. For example, point (-3,4) against (0,0)-(10,0) gives t = -0.3
        ' and distance 5.
        If t < 0 Then
            dx = px - x1
            dy = py - y1
        ElseIf t > 1 Then
            dx = px - x2
            dy = py - y2
        Else
            Dim px2 As Double = x1 + t * dx
            Dim py2 As Double = y1 + t * dy
            dx = px - px2
            dy = py - py2
        End If

        Return Math.Sqrt(dx * dx + dy * dy)
    End Function
    ''' <summary>
    ''' This is a square test, not a circular one: each axis difference must be at most
    ''' close_distance. With the default 2, (0,0) and (2,2) count as near although they are about
    ''' 2.83 apart.
    ''' </summary>
    Public Function PointNearPoint(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal close_distance As Integer = 2) As Boolean
        If Math.Abs(x2 - x1) > close_distance OrElse Math.Abs(y2 - y1) > close_distance Then Return False
        Return True
    End Function
    Public Function PointNearSegment(ByVal px As Integer, ByVal py As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal close_distance As Integer = 2) As Boolean
        ' The comparison is inclusive, so a distance exactly equal to close_distance still counts
        ' as near.
        Return (DistToSegment(px, py, x1, y1, x2, y2) <= close_distance)
    End Function
    ''' <summary>
    ''' Grows the bounding box's half-width and half-height by close_distance and tests the ellipse
    ''' inequality around the box centre. With box (0,0)-(10,4), point (10,2) translates to (5,0),
    ''' and 25/25 = 1 puts it on the edge, which counts as near.
    ''' </summary>
    Public Function PointNearEllipse(ByVal px As Integer, ByVal py As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal close_distance As Integer = 0) As Boolean
        Dim wid As Double = Math.Abs(x2 - x1) / 2 + close_distance
        Dim hgt As Double = Math.Abs(y2 - y1) / 2 + close_distance

        ' Translate so the ellipse is centered at the origin.
        px -= (x2 + x1) \ 2
        py -= (y2 + y1) \ 2

        ' See if the point is in the ellipse.
        Return (px * px / (wid * wid) + py * py / (hgt * hgt)) <= 1
    End Function
    ''' <summary>
    ''' Relies on GDI+ hit testing with no tolerance: the polygon becomes an alternate-fill path and
    ''' region, and IsVisible reports whether the point lies in the filled area. With alternate
    ''' fill, areas of a self-intersecting polygon that are covered an even number of times count as
    ''' outside. Both GDI+ objects are disposed before returning.
    ''' </summary>
    Public Function PointNearPolygon(ByVal x As Integer, ByVal y As Integer, ByVal pgon_pts() As PointF) As Boolean
        Dim path As New GraphicsPath(FillMode.Alternate)
        path.AddPolygon(pgon_pts)
        Dim rgn As New Drawing.Region(path)
        PointNearPolygon = rgn.IsVisible(x, y)
        rgn.Dispose()
        path.Dispose()
    End Function
#End Region

#Region "Bitmaps"
    ''' <summary>
    ''' Edits Img in place and returns the same object. When Original equals Color.Transparent,
    ''' every pixel with alpha 0 becomes Replace, alpha included. All other pixels are matched on R,
    ''' G and B only and keep their own alpha.
    ''' </summary>
    Public Function ReplaceColor(ByRef Img As Bitmap, ByVal Original As Color, ByVal Replace As Color) As Bitmap
        Dim C As Color
        For X As Integer = 0 To Img.Width - 1
            For Y As Integer = 0 To Img.Height - 1
                C = Img.GetPixel(X, Y)

                If Original.Equals(Color.Transparent) AndAlso C.A = 0 Then
                    Img.SetPixel(X, Y, Replace)
                ElseIf (C.R = Original.R AndAlso C.B = Original.B AndAlso C.G = Original.G) Then
                    Img.SetPixel(X, Y, Color.FromArgb(C.A, Replace.R, Replace.G, Replace.B))
                End If
            Next
        Next

        Return Img
    End Function
    ''' <summary>
    ''' Approximates a blur by copying the area at alpha 50 and drawing that copy back onto Img
    ''' Intensity times at small random offsets. Img is changed in place and returned.
    ''' </summary>
    Public Function Blur(ByVal Img As Bitmap, Optional ByVal Path As GraphicsPath = Nothing, Optional ByVal Intensity As Int32 = 5) As Bitmap
        Dim Br As RectangleF
        If Path IsNot Nothing Then
            Br = Path.GetBounds()
        Else
            Br = Img.GetBounds(GraphicsUnit.Pixel)
        End If

        ' The copy covers the bounding rectangle only; the path's own shape does not clip the
        ' blur.
        Dim rBase As New Bitmap(CInt(Br.Width), CInt(Br.Height))

        For X As Integer = CInt(Br.Left) To CInt(Br.Left + Br.Width - 1)
            For Y As Integer = CInt(Br.Top) To CInt(Br.Top + Br.Height - 1)
                ' Coordinates outside Img are skipped when the path's bounds extend past it, so
                ' those pixels of the copy stay transparent.
                If Img.GetBounds(GraphicsUnit.Pixel).Contains(X, Y) Then
                    Dim C As Color = Img.GetPixel(X, Y)
                    ' At alpha 50 of 255, each pass is a faint overlay, so a larger Intensity
                    ' builds a stronger smear.
                    C = Color.FromArgb(50, C.R, C.G, C.B)
                    rBase.SetPixel(X - Br.Left, Y - Br.Top, C)
                End If
            Next
        Next

        Dim G As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Img)

        ' The seed is the current millisecond, so calls in the same millisecond produce the same
        ' offsets.
        Dim SeedNumber As Int32 = Now.Millisecond
        Dim Generator As New Random(SeedNumber)
        For Pass As Integer = 0 To Intensity - 1

            ' Random.Next excludes its upper bound, so each offset runs from -3 to 2 pixels.
            Dim X As Int32 = Generator.Next(-3, 3) + Br.Left
            Dim Y As Int32 = Generator.Next(-3, 3) + Br.Top

            Dim B As Bitmap = CType(rBase.Clone, Bitmap)
            G.DrawImage(B, New PointF(X, Y))
            B.Dispose()
        Next
        rBase.Dispose()
        G.Dispose()
        Return Img
    End Function
    ''' <summary>
    ''' Takes the same steps as Blur: a semi-transparent copy of the bounding rectangle is drawn
    ''' Intensity times at random offsets onto Img, which is returned.
    ''' </summary>
    Public Function Blur_slow(ByVal Img As Bitmap, Optional ByVal Path As GraphicsPath = Nothing, Optional ByVal Intensity As Int32 = 5) As Bitmap
        Dim Br As RectangleF
        If Path IsNot Nothing Then
            Br = Path.GetBounds()
        Else
            Br = Img.GetBounds(GraphicsUnit.Pixel)
        End If

        Dim rBase As New Bitmap(CInt(Br.Width), CInt(Br.Height))
        Dim C As Color
        For X As Integer = CInt(Br.Left) To CInt(Br.Left + Br.Width - 1)
            For Y As Integer = CInt(Br.Top) To CInt(Br.Top + Br.Height - 1)
                If Img.GetBounds(GraphicsUnit.Pixel).Contains(X, Y) Then
                    C = Img.GetPixel(X, Y)
                    C = Color.FromArgb(50, C.R, C.G, C.B)
                    rBase.SetPixel(X - Br.Left, Y - Br.Top, C)
                End If
            Next
        Next

        Dim G As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Img)

        Dim SeedNumber As Int32
        SeedNumber = Now.Millisecond

        Dim Generator As New Random(SeedNumber)
        For Pass As Integer = 0 To Intensity - 1

            Dim X As Int32 = Generator.Next(-3, 3) + Br.Left
            Dim Y As Int32 = Generator.Next(-3, 3) + Br.Top

            Dim B As Bitmap = CType(rBase.Clone, Bitmap)

            G.DrawImage(B, New PointF(X, Y))
            B.Dispose()
        Next
        rBase.Dispose()
        G.Dispose()
        Return Img
    End Function
    ''' <summary>
    ''' Returns a new bitmap the size of the path's bounding box that holds only the pixels inside
    ''' the path; everything outside the path stays transparent. Empty bounds return Img itself, and
    ''' any exception returns Nothing after a trace line.
    ''' </summary>
    Public Function Crop(ByVal Img As Bitmap, ByVal Path As GraphicsPath) As Bitmap
        Try
            Dim Br As RectangleF = Path.GetBounds
            If Br.IsEmpty OrElse Br.Width = 0 OrElse Br.Height = 0 Then Return Img

            Dim Result As Bitmap = New Bitmap(CInt(Br.Width), CInt(Br.Height))

            Dim G As System.Drawing.Graphics
            G = System.Drawing.Graphics.FromImage(Result)

            Dim RRegion As System.Drawing.Region
            Dim mMatrix As Drawing2D.Matrix

            RRegion = New System.Drawing.Region()
            mMatrix = New Drawing2D.Matrix
            ' Shifting by minus the top-left moves the path into the new bitmap's coordinates:
            ' with bounds at (20,30), a path point (25,35) maps to (5,5). Path.Transform changes
            ' the caller's path object, so it stays shifted after the call.
            mMatrix.Translate(-Br.Left, -Br.Top)

            Path.Transform(mMatrix)
            mMatrix.Dispose()
            ' MakeInfinite followed by Intersect leaves the region equal to the translated path,
            ' which then becomes the clip.
            RRegion.MakeInfinite()
            RRegion.Intersect(Path)
            G.Clip = RRegion
            ' Drawing at minus the top-left puts the bounding box's corner at (0,0), lining the
            ' image up with the translated clip.
            G.DrawImage(Img, -Br.Left, -Br.Top)

            G.Dispose()
            RRegion.Dispose()
            Return Result
        Catch ex As Exception
            ' Callers get Nothing; the reason goes to the trace.
            Trace.WriteLine("Could not crop: " & ex.ToString)
        End Try
    End Function
    ''' <summary> Convert the string extension into a .NET imageformat, throw an error if it is invalid
    ''' so you can catch it like this:
    ''' <pre> 
    ''' Try</pre>
    ''' <pre>     Img.Save("MyImage",tlImages.GetImageFormat("rabbit"))</pre>
    ''' <pre> Catch Ex as Exception<pre>
    ''' <pre>     msgbox(Ex.Message)</pre>
    ''' <pre>End Try<pre> 
    ''' </summary>
    Public Function GetImageFormat(ByVal FileExtension As String) As System.Drawing.Imaging.ImageFormat
        Dim Out As ImageFormat

        ' Lowercases the extension and removes every dot, so ".JPG", "jpg" and "j.pg" all map to
        ' Jpeg; any extension not listed throws.
        Select Case FileExtension.ToLower.Replace(".", "")
            Case "jpg", "jpeg" : Out = ImageFormat.Jpeg
            Case "gif" : Out = ImageFormat.Gif
            Case "png" : Out = ImageFormat.Png
            Case "tif", "tiff" : Out = ImageFormat.Tiff
            Case "ico" : Out = ImageFormat.Icon
            Case "bmp" : Out = ImageFormat.Bmp
            Case "wmf" : Out = ImageFormat.Wmf
            Case Else
                Throw New Exception("Unrecognised image format '" & FileExtension & "'")
        End Select

        Return Out
    End Function
    ''' <summary> Convert to greyscale using fastest method </summary>
    Public Function CreateGrayScale(ByVal Img As Image) As Image
        ' The conversion works on a copy, so the input image is left untouched; a Nothing input
        ' returns Nothing.
        If Img Is Nothing Then Return Nothing

        Dim Bmp As New Bitmap(Img)
        Dim GrayScale As Integer
        Dim C As Color
        Dim Alpha As Integer

        For Y As Integer = 0 To Bmp.Height - 1
            For X As Integer = 0 To Bmp.Width - 1
                C = Bmp.GetPixel(X, Y)
                Alpha = C.A

                ' Luminance weights 0.3, 0.59 and 0.11 sum to 1, so white stays 255.
                GrayScale = CInt((C.R * 0.3) + (C.G * 0.59) + (C.B * 0.11))

                ' Pure red (255,0,0) weighs to 76.5, which CInt rounds to the even 76; alpha is
                ' carried over unchanged.
                Bmp.SetPixel(X, Y, Color.FromArgb(Alpha, GrayScale, GrayScale, GrayScale))
            Next
        Next

        Return Bmp
    End Function
#End Region

End Module
