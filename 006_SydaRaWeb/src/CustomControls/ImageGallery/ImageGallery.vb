' Renders an image gallery: a large preview image above a menu of group names, with each group's
' thumbnail table beside the menu. ImageGallery holds GalleryGroup children, which hold
' GalleryItem children, each stored by 0-based parse order. At pre-render the gallery makes or
' reuses a default preview PNG, then hands each group its number, the preview element ID and the
' script function name. Groups then create captioned thumbnail files beside the source images, and
' emit buttons that swap the preview's src. Client script shows one group at a time, and only
' group 0 starts visible.
Option Explicit On 

Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace CustomControls.ImageGallery


    ''' <summary>
    ''' An item is described only by its Alt and URL fields, because AddParsedSubObject discards any
    ''' inner content.
    ''' </summary>
    <ParseChildren(False)> Public Class GalleryItem
        Inherits System.Web.UI.Control
        Implements INamingContainer

        Public Alt As String = "", URL As String = ""

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub AddParsedSubObject(ByVal obj As Object)
        End Sub
    End Class

    Public Class GalleryGroupControlBuilder
        Inherits System.Web.UI.ControlBuilder

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Public Overrides Function GetChildControlType(ByVal tagName As String, ByVal attribs As System.Collections.IDictionary) As System.Type
            ' Any tag whose name ends in "item", in any case, becomes a GalleryItem. Every other
            ' child tag stops parsing with an exception, and the empty AppendLiteralString drops
            ' text between tags.
            If tagName.ToLower.EndsWith("item") Then Return GetType(GalleryItem)
            Throw New Exception("Unrecognised child control " & tagName)
        End Function

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Public Overrides Sub AppendLiteralString(ByVal s As String)
        End Sub
    End Class

    <ControlBuilder(GetType(GalleryGroupControlBuilder))> Public Class GalleryGroup
        Inherits Control
        Implements INamingContainer

        Private _Table As New Table
        Public Name As String = ""
        ''' <summary>
        ''' GalleryItems is keyed by 0-based parse order. ImageGallery fills in
        ''' JSShowImgFunctionName, GroupNumber and ImgPreviewID before this group enters the control
        ''' tree.
        ''' </summary>
        Public GalleryItems As New Hashtable, JSShowImgFunctionName As String, GroupNumber As Integer = 0, ImgPreviewID As String

        Public ReadOnly Property HtmlID() As String
            Get
                ' Replaces each colon in the table's UniqueID with an underscore, e.g.
                ' "gal:grp:_imggallerygroup1" becomes "gal_grp__imggallerygroup1".
                Return _Table.UniqueID.Replace(":", "_")
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when the source file does not exist, so OnPreRender leaves that item
        ''' out. Otherwise it creates a "tn_" copy in the same folder the first time, e.g.
        ''' shots/a.jpg gives shots/tn_a.jpg. An existing thumbnail file is reused as it is, so
        ''' later changes to Alt do not redraw it.
        ''' </summary>
        Private Function AppendGalleryItem(ByVal GalleryItemNumber As Integer) As TableCell
            Dim GalleryItem As GalleryItem = GalleryItems(GalleryItemNumber), IB As ImageButton

            Dim TD As New TableCell
            TD.HorizontalAlign = HorizontalAlign.Center

            Dim ImgPath As String = System.Web.HttpContext.Current.Server.MapPath(GalleryItem.URL)
            Dim fi As New FileInfo(ImgPath)
            If Not fi.Exists Then Return Nothing

            Dim tnpath As String = System.IO.Path.Combine(fi.DirectoryName, "tn_" & fi.Name)
            Dim tnfi As New System.IO.FileInfo(tnpath)

            If Not tnfi.Exists Then

                Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(fi.FullName)
                ' Width is fixed at 100 and height scales with it, e.g. 800x600 gives 600 / (800 /
                ' 100) = 75. An image taller than it is wide is fitted to 100 high instead, so its
                ' caption keeps 50px.
                Dim thumb As System.Drawing.Image, g As System.Drawing.Graphics, w As Integer = 100, h As Integer = img.Height / (img.Width / w)
                Dim bmp As System.Drawing.Bitmap, size As System.Drawing.RectangleF
                Dim brush As System.Drawing.Drawing2D.LinearGradientBrush
                Dim pen As System.Drawing.Pen, font As System.Drawing.Font, stringformat As System.Drawing.StringFormat, solidbrush As System.Drawing.SolidBrush


                ' For a tall 600x800 image, h is 133, so the width becomes 600 / (800 / 100) = 75
                ' and the height becomes Math.Min(133, 100) = 100. A wide image keeps width 100
                ' and height h.
                thumb = img.GetThumbnailImage(If(h > w, CInt(img.Width / (img.Height / w)), w), Math.Min(h, w), Nothing, Nothing)
                img.Dispose()

                ' The canvas height is always 150 (w * 1.5). The strip below the thumbnail, 75px for
                ' a 75px thumbnail, holds the caption.
                bmp = New System.Drawing.Bitmap(thumb.Width, CInt(w * 1.5))
                g = System.Drawing.Graphics.FromImage(bmp)
                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
                size = New System.Drawing.RectangleF(0, 0, bmp.Width, bmp.Height)
                ' A diagonal white-to-gainsboro gradient fills the whole canvas, under both the
                ' thumbnail and the caption strip.
                brush = New System.Drawing.Drawing2D.LinearGradientBrush(size, System.Drawing.Color.White, System.Drawing.Color.Gainsboro, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
                g.FillRectangle(brush, size)
                brush.Dispose()
                g.DrawImage(thumb, 0, 0, thumb.Width, thumb.Height)

                font = New System.Drawing.Font("Arial", 8)
                solidbrush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
                stringformat = New System.Drawing.StringFormat
                stringformat.Alignment = System.Drawing.StringAlignment.Center
                ' The caption box is inset 3px on each side and runs from the bottom of the
                ' thumbnail to the bottom of the canvas. With a 100-wide, 75-high thumbnail, this
                ' gives a 94x75 box.
                size = New System.Drawing.RectangleF(3, thumb.Height, size.Width - 6, bmp.Height - thumb.Height)

                g.DrawString(GalleryItem.Alt, font, solidbrush, size, stringformat)
                font.Dispose()
                stringformat.Dispose()
                solidbrush.Dispose()

                pen = New System.Drawing.Pen(System.Drawing.Color.Black, 3)
                g.DrawRectangle(pen, 0, 0, bmp.Width, bmp.Height)
                pen.Dispose()
                g.Dispose()
                thumb.Dispose()

                bmp.Save(tnfi.FullName)
                bmp.Dispose()
            End If

            IB = New ImageButton
            IB.AlternateText = GalleryItem.Alt
            ' Swaps the file name for the thumbnail's name inside the lower-cased URL, e.g.
            ' "Shots/A.JPG" becomes "shots/tn_a.jpg".
            IB.ImageUrl = GalleryItem.URL.ToLower.Replace(fi.Name.ToLower, tnfi.Name.ToLower)

            ' Produces, for example, onclick="ViewImg('galImgPreview','shots/a.jpg');return
            ' false;". This shows the full image in the preview, and return false stops the
            ' ImageButton from posting the form back.
            IB.Attributes.Add("onclick", JSShowImgFunctionName & "('" & ImgPreviewID & "','" & GalleryItem.URL & "');return false;")
            TD.Controls.Add(IB)
            TD.Width = New Unit(100)
            Return TD
        End Function

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
            Dim TR As New TableRow, TD As TableCell, i As Integer

            ' Keys 0 to Count-1 are read in parse order, and missing files leave no cell. The row
            ' is added only when it has cells, so a group with no usable items renders an empty
            ' table.
            For i = 0 To GalleryItems.Count - 1
                TD = AppendGalleryItem(i)
                If Not TD Is Nothing Then TR.Cells.Add(TD)
            Next

            If TR.Cells.Count > 0 Then
                _Table.Rows.Add(TR)
            End If
        End Sub

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub CreateChildControls()
            _Table = New Table
            _Table.CellPadding = 0
            _Table.CellSpacing = 0

            ' The id ending in "_imggallerygroup" plus the number is what ShowThumbnails matches
            ' on the client. Every group after 0 starts hidden.
            _Table.ID = "_imggallerygroup" & GroupNumber
            If GroupNumber > 0 Then _Table.Style.Add("display", "none")

            Me.Controls.Add(_Table)
        End Sub

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub AddParsedSubObject(ByVal obj As Object)
            ' Each group keeps its own counter, so its items are numbered from 0, the same as the
            ' keys AppendGalleryItem reads.
            Static ItemCounter As Integer = 0

            If TypeOf obj Is GalleryItem Then
                Dim Item As GalleryItem = CType(obj, GalleryItem)
                GalleryItems.Add(ItemCounter, Item)
                ItemCounter += 1
            End If
        End Sub
    End Class

    Public Class ImageGalleryControlBuilder
        Inherits System.Web.UI.ControlBuilder

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Public Overrides Function GetChildControlType(ByVal tagName As String, ByVal attribs As System.Collections.IDictionary) As System.Type
            ' Any tag ending in "group" becomes a GalleryGroup, and every other child tag throws
            ' during parsing.
            If tagName.ToLower.EndsWith("group") Then Return GetType(GalleryGroup)
            Throw New Exception("Unrecognised child control " & tagName)
        End Function

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Public Overrides Sub AppendLiteralString(ByVal s As String)
        End Sub
    End Class

    <ControlBuilder(GetType(ImageGalleryControlBuilder))> Public Class ImageGallery
        Inherits Control
        Implements INamingContainer

        Private _Table As Table
        ''' <summary>
        ''' GalleryGroups is keyed by parse order. DefaultImgPreviewPath and Heading are required by
        ''' CreateDefaultImage.
        ''' </summary>
        Public Align As String = "", GalleryGroups As New Hashtable, DefaultImgPreviewPath As String = ""
        ''' <summary>
        ''' PreviewImgWidth is the side of the square default image and also the pixel height of the
        ''' preview cell.
        ''' </summary>
        Public PreviewImgWidth As Integer = 450, JSShowImgFunctionName As String = "ViewImg", Heading As String = "", SubHeading As String = ""
        Public MenuStyle1 As String = "rpt1", MenuStyle2 As String = "rpt2", MenuTableStyle As String = "rpt"

        Private ReadOnly Property ImgPreviewID() As String
            Get
                ' For example, UniqueID "gal" gives "galImgPreview". This value is both the id and
                ' the name of the preview img, and every group's onclick passes it to the script
                ' function.
                Return Me.UniqueID.Replace(":", "_") & "ImgPreview"
            End Get
        End Property

        ''' <summary>
        ''' Throws when DefaultImgPreviewPath or Heading is empty. The file name joins Heading and
        ''' SubHeading, turns spaces into underscores and drops apostrophes, e.g. "My App" + "Shots"
        ''' gives "My_AppShots.png". An existing file is reused; otherwise a new one is drawn and
        ''' saved. Errors while building or mapping the path are rethrown with the path and heading
        ''' in the message.
        ''' </summary>
        Private Function CreateDefaultImage() As String
            If DefaultImgPreviewPath = "" Then
                Throw New Exception("Please specify a DefaultImgPreviewPath")
            End If
            If Heading = "" Then
                Throw New Exception("Please specify a Heading")
            End If

            Dim path As String, map As String

            Try
                path = System.IO.Path.Combine(DefaultImgPreviewPath, (Me.Heading & Me.SubHeading).Replace(" ", "_").Replace("'", "") & ".png")
                map = System.Web.HttpContext.Current.Server.MapPath(path)
                Dim file As New FileInfo(map)

                If file.Exists Then
                    Return path
                End If
            Catch ex As Exception
                Throw New System.Exception("The default image could not be created with the DefaultImgPreviewPath of '" & DefaultImgPreviewPath & "' and the heading of '" & Me.Heading & "'")
            End Try

            ' For the default PreviewImgWidth of 450, the heading band starts at y = 112.5 and is
            ' 30px high. The subheading starts 20px lower, and the instruction text starts at y =
            ' 225 in a band 112.5px high.
            Dim bitmap As New System.Drawing.Bitmap(Me.PreviewImgWidth, Me.PreviewImgWidth)
            Dim graphic As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)

            Dim stringformat As New System.Drawing.StringFormat
            stringformat.Alignment = System.Drawing.StringAlignment.Center


            Dim font As New System.Drawing.Font("Arial", 16)
            Dim solidBrush As New System.Drawing.SolidBrush(System.Drawing.Color.DarkRed)
            Dim size As New System.Drawing.RectangleF(3, Me.PreviewImgWidth / 4, bitmap.Width - 6, 30)

            graphic.DrawString(Me.Heading, font, solidBrush, size, stringformat)

            If Not SubHeading = "" Then
                font.Dispose()
                solidBrush.Dispose()
                font = New System.Drawing.Font("Arial", 12, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
                solidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
                size = New System.Drawing.RectangleF(3, (Me.PreviewImgWidth / 4) + 20, bitmap.Width - 6, 50)
                graphic.DrawString(SubHeading, font, solidBrush, size, stringformat)
            End If

            font.Dispose()
            solidBrush.Dispose()
            font = New System.Drawing.Font("Arial", 8)
            solidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
            size = New System.Drawing.RectangleF(3, Me.PreviewImgWidth / 2, bitmap.Width - 6, Me.PreviewImgWidth / 4)
            graphic.DrawString("Select a menu item below to load the screenshots, or click on an image to enlarge in this panel", font, solidBrush, size, stringformat)

            font.Dispose()
            stringformat.Dispose()
            solidBrush.Dispose()
            graphic.Dispose()
            ' Saves to the mapped path, so later requests with the same headings return at the
            ' existence check.
            bitmap.Save(map)
            bitmap.Dispose()

            Return path
        End Function

        Private Sub CreateImgPreviewJavascript()
            Dim Script As New SydaRa.Text.StringBuilder(vbNewLine, 100, True)
            Script.Append("<script language=javascript>")

            'Function to change the images src property to a new url
            Script.Append("function " & JSShowImgFunctionName & "(imgpreviewid, url){")
            Script.Append("var ImgPreview = document.getElementById(imgpreviewid);")
            Script.Append("ImgPreview.src=url;")
            Script.Append("}")

            'A Function that will hide any visible thumbnails then display the thumbnails for the group selected
            Script.Append("function ShowThumbnails(groupnumber){")
            Script.Append("var s = document.getElementsByTagName('table');")
            Script.Append("for (var i=0; i<s.length; i++) {")
            Script.Append("var id = s[i].id;")
            Script.Append("if (id.indexOf('_imggallerygroup') != -1){")
            ' Compares only the tail of the id from its last "_imggallerygroup", so group 1 does
            ' not also match "_imggallerygroup11". Setting display to an empty string shows the
            ' table, and "none" hides it.
            Script.Append("if (id.substring(id.lastIndexOf('_imggallerygroup')) == '_imggallerygroup' + groupnumber){")
            Script.Append("document.getElementById(id).style.display=""" & """;")
            Script.Append("} else {")
            Script.Append("document.getElementById(id).style.display=""none"";")
            Script.Append("}")
            Script.Append("}")
            Script.Append("}")
            Script.Append("}")
            Script.Append("</script>")
            ' Registered under the fixed key "imgpreview", so the block is written once per page.
            Page.RegisterClientScriptBlock("imgpreview", Script.ToString())
        End Sub

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
            Dim TR As New TableRow, TD As TableCell, i As Integer


            ' Runs first, so a missing DefaultImgPreviewPath or Heading throws before any rows are
            ' built.
            Dim DefaultImg As String = CreateDefaultImage()


            TD = New TableCell
            Dim ImgPreview As New LiteralControl("<img src=""" & DefaultImg & """ id=""" & Me.ImgPreviewID & """ name=""" & Me.ImgPreviewID & """>")
            TD.Controls.Add(ImgPreview)
            TD.Style.Add("height", Me.PreviewImgWidth.ToString & "px")
            ' Spans both columns of the row below, the menu column and the thumbnail column.
            TD.ColumnSpan = 2
            TD.HorizontalAlign = HorizontalAlign.Center
            TD.VerticalAlign = VerticalAlign.Middle
            TR.Cells.Add(TD)
            _Table.Rows.Add(TR)


            Dim groupmenutd As New TableCell
            Dim menutable As New Table
            menutable.CssClass = MenuTableStyle


            Dim gg As GalleryGroup, NextMenuStyle As String, TD2 As TableCell, tr2 As TableRow
            ' Menu rows alternate styles: group 0 gets MenuStyle1, group 1 gets MenuStyle2, group
            ' 2 gets MenuStyle1 again.
            NextMenuStyle = MenuStyle1

            For i = 0 To Me.GalleryGroups.Count - 1
                gg = DirectCast(Me.GalleryGroups(i), GalleryGroup)

                gg.JSShowImgFunctionName = JSShowImgFunctionName
                gg.GroupNumber = i
                gg.ImgPreviewID = Me.ImgPreviewID

                ' The group was never added to Controls during parsing, so it enters the tree only
                ' here, after its number and IDs are set. Its own CreateChildControls and
                ' OnPreRender therefore see these values.
                groupmenutd.Controls.Add(gg)

                tr2 = New TableRow

                TD2 = New TableCell
                TD2.CssClass = NextMenuStyle
                If NextMenuStyle = MenuStyle1 Then
                    NextMenuStyle = MenuStyle2
                Else
                    NextMenuStyle = MenuStyle1
                End If

                TD2.Text = gg.Name
                ' Produces, for example, ShowThumbnails('2'). The script joins this string to
                ' "_imggallerygroup", so quoting the number does not change the id it matches.
                TD2.Attributes.Add("onclick", "ShowThumbnails('" & gg.GroupNumber & "')")
                TD2.Style.Add("cursor", "pointer")

                tr2.Cells.Add(TD2)
                menutable.Rows.Add(tr2)
            Next

            TR = New TableRow
            TR.VerticalAlign = VerticalAlign.Top
            TR.HorizontalAlign = HorizontalAlign.Left

            TD = New TableCell
            TD.Controls.Add(menutable)
            TR.Cells.Add(TD)

            ' The second column holds every group's table stacked in one cell, and only the
            ' selected group is displayed.
            TR.Cells.Add(groupmenutd)
            _Table.Rows.Add(TR)

            CreateImgPreviewJavascript()
        End Sub

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub CreateChildControls()
            _Table = New Table
            _Table.CellPadding = 0
            _Table.CellSpacing = 0
            _Table.Style.Add("width", "95%")
            Me.Controls.Add(_Table)
        End Sub

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub AddParsedSubObject(ByVal obj As Object)
            ' Each gallery keeps its own counter, so group keys, and with them GroupNumber, start
            ' at 0.
            Static ItemCounter As Integer = 0

            If TypeOf obj Is GalleryGroup Then
                Dim Group As GalleryGroup = CType(obj, GalleryGroup)
                GalleryGroups.Add(ItemCounter, Group)
                ItemCounter += 1
            End If
        End Sub
    End Class
End Namespace
