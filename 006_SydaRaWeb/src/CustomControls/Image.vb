Option Explicit On 

Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace CustomControls
    ''' <summary>
    ''' An image that never renders wider than Width. A larger source is swapped for a cached
    ''' thumbnail, and a smaller one narrows Width to its natural size. Without a Width the
    ''' image renders as it is.
    ''' </summary>
    <ParseChildren(False)> Public Class Image
        Inherits System.Web.UI.WebControls.Image

        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

            Dim path As String, ext As String, newname As String, height As Double
            Dim thumbnail As System.Drawing.Bitmap

            path = System.Web.HttpContext.Current.Server.MapPath(ImageUrl)
            ' A missing file renders only an HTML comment and no img tag.
            If Not File.Exists(path) Then
                writer.Write("<!-- There is no image at '" & ImageUrl & "' -->")
                Exit Sub
            End If

            Dim image As System.Drawing.Image = System.Drawing.Image.FromFile(path)
            Dim imgWidth As Double = image.Width

            If Not Width.IsEmpty AndAlso imgWidth > Width.Value Then
                writer.Write("<!-- " & Width.Value & "px thumbnail required for " & image.Width & "px image -->")

                path = System.Web.HttpContext.Current.Server.MapPath(ImageUrl)
                ext = System.IO.Path.GetExtension(path)
                ' The thumbnail sits beside the original, e.g. Width 200 and photo.jpg gives
                ' photo_200px.jpg. Once that file exists it is reused and not regenerated.
                newname = "_" & Width.Value & "px" & ext

                path = path.Replace(ext, newname)
                If Not File.Exists(path) Then
                    ' Keeps the aspect ratio, e.g. an 800x600 image at Width 200 gives a height of
                    ' 150.
                    height = Width.Value * (image.Height / image.Width)
                    thumbnail = image.GetThumbnailImage(Width.Value, height, Nothing, Nothing)
                    Try
                        thumbnail.Save(path)
                        ' ImageUrl changes only after a successful save. On failure the full-size
                        ' URL is rendered at Width.
                        Me.ImageUrl = Me.ImageUrl.Replace(ext, newname)
                    Catch exio As Exception
                        writer.Write("<!-- Thumbnail failed '" & exio.Message & "' -->")
                    End Try
                    thumbnail.Dispose()
                Else
                    Me.ImageUrl = Me.ImageUrl.Replace(ext, newname)
                End If

            ElseIf image.Width < Width.Value Then
                writer.Write("<!-- Fixed image width shrunk from " & Width.Value & "px to " & image.Width & "px -->")
                ' Narrowing Width to the natural size means the image is never stretched.
                Me.Width = New Unit(image.Width, UnitType.Pixel)
            End If
            ' The file is released before the img tag is written.
            image.Dispose()
            MyBase.Render(writer)
        End Sub
    End Class
End Namespace
