Imports Xunit
Imports SydaRa.Graphics.Drawable

''' <summary>
''' With no Collection attribute, these tests may run in parallel with other classes. They open no
''' forms.
''' </summary>
Public Class GraphicsTests

    <Fact>
    Public Sub SelectionTakesTheTopmostItemAndKeepsOneSelected()
        Dim Pic As New DrawablePicture
        Dim Bottom As New DrawableMarquee(10, 10, 100, 100)
        Dim Top As New DrawableMarquee(50, 50, 150, 150)
        Pic.Add(Bottom)
        Pic.Add(Top)
        ' Both marquees cover (60, 60). Top was added last, so it wins as the topmost item. Only
        ' Bottom covers (20, 20).
        Assert.Same(Top, Pic.SelectObjectAt(60, 60))
        Assert.Same(Bottom, Pic.SelectObjectAt(20, 20))
        Assert.True(Bottom.IsSelected)
        Assert.False(Top.IsSelected)
        ' A click on empty space returns Nothing and also clears the current selection.
        Assert.Null(Pic.SelectObjectAt(300, 300))
        Assert.False(Bottom.IsSelected)
    End Sub

    <Fact>
    Public Sub RemovingALabelRenumbersTheOnesAbove()
        Dim Pic As New DrawablePicture
        For i As Integer = 1 To 3
            ' Three labels numbered 1 to 3 at x = 40, 80 and 120.
            Pic.Add(New DrawableLabel(i * 40, 10, i * 40, 10, Color.Red.ToArgb) With {.LabelNumber = i})
        Next
        ' Removing label 2 renumbers label 3 down to 2, so the numbers stay 1..n with no gap.
        Pic.Remove(CType(Pic.Drawables(1), Drawable))
        Assert.Equal(New Integer() {1, 2}, Pic.Drawables.Cast(Of DrawableLabel).Select(Function(L) L.LabelNumber).ToArray)
        Assert.Equal(2, Pic.MaximumLabelNumber)
        ' A new label is a Medium circle centred on the point it is given.
        Assert.Equal(New Rectangle(28, -2, 24, 24), New DrawableLabel(40, 10, 40, 10, Color.Red.ToArgb).GetBounds)
    End Sub

    <Fact>
    Public Sub BoundsCoverEveryItemPaddedByOnePixel()
        Dim Pic As New DrawablePicture
        Pic.Add(New DrawableMarquee(20, 30, 120, 80))
        ' A marquee from (20, 30) to (120, 80) is 100 x 50 in size. Padding it by one pixel on
        ' each side gives (19, 29, 102, 52).
        Assert.Equal(New Rectangle(19, 29, 102, 52), Pic.GetBounds)
        Pic.Add(New DrawableMarquee(0, 100, 50, 150))
        ' With a second marquee from (0, 100) to (50, 150), the padded left edge would be -1 but
        ' comes out as 0. The right edge is 121 and the bottom 151, so the bounds are 121 wide and
        ' 122 high from y = 29.
        Assert.Equal(New Rectangle(0, 29, 121, 122), Pic.GetBounds)
    End Sub

    <Fact>
    Public Sub APictureOfEveryItemTypeSurvivesSerialization()
        Dim Pic As New DrawablePicture
        Dim Bmp As New Bitmap(30, 20)
        Bmp.SetPixel(5, 5, Color.Blue)
        Pic.Add(New DrawableImg(Bmp, True))
        Pic.Add(New DrawableComment("note", 10, 10, 80, 60, Color.Black.ToArgb) With {.CommentType = DrawableComment.CommentTypes.SpeechBubble})
        Pic.Add(New DrawableMarquee(1, 2, 3, 4) With {.SelectionType = DrawableMarquee.SelectionTypes.blur})
        Pic.Add(New DrawablePen(5, 6, 7, 8, Color.Red.ToArgb))
        Pic.Add(New DrawableZoom(10, 10, 50, 50) With {.Scale = 3})
        Pic.Add(New DrawableLabel(40, 40, 40, 40, Color.Red.ToArgb) With {.LabelNumber = 4})

        ' A round trip through the library's serializer, giving the type to rebuild.
        Dim Back As DrawablePicture = CType(SydaRa.Objects.Serialization.Deserialize(SydaRa.Objects.Serialization.Serialize(Pic), GetType(DrawablePicture)), DrawablePicture)
        ' Item types must come back in the same order, because order sets drawing and selection
        ' order.
        Assert.Equal(Pic.Drawables.Cast(Of Object).Select(Function(D) D.GetType).ToArray, Back.Drawables.Cast(Of Object).Select(Function(D) D.GetType).ToArray)
        ' The blue pixel comes back, so the image's pixels are stored and not only its size.
        Assert.Equal(Color.Blue.ToArgb, CType(CType(Back.Drawables(0), DrawableImg).Img, Bitmap).GetPixel(5, 5).ToArgb)
        Dim Comment As DrawableComment = CType(Back.Drawables(1), DrawableComment)
        Assert.Equal("note", Comment.Text)
        Assert.Equal(DrawableComment.CommentTypes.SpeechBubble, Comment.CommentType)
        Assert.Equal(DrawableMarquee.SelectionTypes.blur, CType(Back.Drawables(2), DrawableMarquee).SelectionType)
        ' The pen keeps its colour as the ARGB integer in text, hence CStr.
        Assert.Equal(CStr(Color.Red.ToArgb), CType(Back.Drawables(3), DrawablePen).BorderPen.ColorARG)
        Assert.Equal(3.0, CType(Back.Drawables(4), DrawableZoom).Scale)
        Assert.Equal(4, CType(Back.Drawables(5), DrawableLabel).LabelNumber)
        ' A font wrapper left at its defaults gives a 10 point Arial.
        Assert.Equal(10.0F, New SydaRa.Graphics.Serializable.SerializableFont().GetFont.SizeInPoints)
    End Sub

    <Fact>
    Public Sub CropKeepsThePathsAreaAndFormatsFollowTheExtension()
        Dim Bmp As New Bitmap(100, 100)
        Bmp.SetPixel(30, 40, Color.Red)
        Dim Path As New Drawing2D.GraphicsPath
        Path.AddRectangle(New Rectangle(25, 35, 20, 10))
        Dim Cropped As Bitmap = SydaRa.Graphics.Library.Crop(Bmp, Path)
        Assert.Equal(New Size(20, 10), Cropped.Size)
        ' The path's rectangle starts at (25, 35), so the red pixel at (30, 40) lands at (5, 5) in
        ' the 20 x 10 crop.
        Assert.Equal(Color.Red.ToArgb, Cropped.GetPixel(5, 5).ToArgb)

        ' Case does not matter and the leading dot is optional.
        Assert.Equal(Imaging.ImageFormat.Png, SydaRa.Graphics.Library.GetImageFormat(".PNG"))
        Assert.Equal(Imaging.ImageFormat.Jpeg, SydaRa.Graphics.Library.GetImageFormat("jpeg"))
        ' Assert.Throws demands exactly Exception, not a subclass, for an extension with no image
        ' format.
        Assert.Throws(Of Exception)(Function() SydaRa.Graphics.Library.GetImageFormat("txt"))

        ' Distance to a segment is measured to the nearest point on it.
        Assert.Equal(5.0, SydaRa.Graphics.Library.DistToSegment(5, 5, 0, 0, 10, 0))
        ' Greyscale keeps white white.
        Dim White As New Bitmap(1, 1)
        White.SetPixel(0, 0, Color.White)
        ' CreateGrayScale returns an Image, so it is cast to read a pixel.
        Assert.Equal(Color.White.ToArgb, CType(SydaRa.Graphics.Library.CreateGrayScale(White), Bitmap).GetPixel(0, 0).ToArgb)
    End Sub

End Class
