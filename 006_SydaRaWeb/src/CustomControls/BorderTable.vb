' Draws a frame of images around a stack of content rows, using a three-column table. The top and
' bottom rows hold the corner and edge images. Each middle row holds one parsed BorderCell between
' tiled left and right edge backgrounds. AddParsedSubObject collects the BorderCell children in
' parse order, CreateChildControls builds and styles the empty table, and OnPreRender fills it.
' This means every cell must be parsed before pre-render, and _Table must exist when rows are
' added.
Option Explicit On 

Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace CustomControls
    ''' <summary>
    ''' Child tags are resolved through BorderTableControlBuilder, and AddParsedSubObject keeps only
    ''' the results that are BorderCell objects.
    ''' </summary>
    <ControlBuilder(GetType(BorderTableControlBuilder))> _
    Public Class BorderTable
        Inherits System.Web.UI.Control
        Implements INamingContainer

        Private _Table As Table
        ''' <summary>
        ''' BorderCell children keyed by their 0-based parse position. AppendRow and the pre-render
        ''' loop read keys 0 to Count-1, so the keys must stay contiguous.
        ''' </summary>
        Private TableCells As New Hashtable
        ''' <summary>
        ''' An empty Align, Style, BGColor or CssClass is skipped, and an empty corner or edge image
        ''' gives an empty cell. ImgLeft and ImgRight are always written into the side cells'
        ''' background style, even when empty.
        ''' </summary>
        Public ImgTopRight, ImgTopLeft, ImgTop, ImgRight, ImgBottomRight, ImgBottom, ImgBottomLeft, ImgLeft, BGColor, CssClass, ImgRoot, Align, Style As String

        ''' <summary>
        ''' Builds the middle row for the cell stored under CellNumber: a 25px left cell tiled
        ''' downward with ImgLeft, the content cell, and a 25px right cell tiled with ImgRight. This
        ''' matches the three columns of the top and bottom rows.
        ''' </summary>
        Protected Function AppendRow(ByVal CellNumber As Integer) As TableRow
            Dim TR As New TableRow
            Dim TC As TableCell

            TC = New TableCell
            TC.Attributes.Add("style", "background-POSITION: left; background-image:url(" & ImgLeft & "); background-repeat: repeat-y")
            TC.Width = Unit.Pixel(25)
            TR.Cells.Add(TC)

            Dim BC As BorderCell
            BC = CType(TableCells(CellNumber), BorderCell)

            TC = New TableCell
            TC.Text = BC.Text
            TC.HorizontalAlign = BC.Align
            ' A cell without its own BGColor keeps no back colour of its own, so the table's
            ' colour shows through.
            If Not BC.BGColor = "" Then
                TC.BackColor = System.Drawing.Color.FromName(BC.BGColor)
            End If
            TR.Cells.Add(TC)

            TC = New TableCell
            TC.Attributes.Add("style", "background-POSITION: right; background-image:url(" & ImgRight & "); background-repeat: repeat-y")
            TC.Width = Unit.Pixel(25)
            TR.Cells.Add(TC)

            Return TR
        End Function

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub AddParsedSubObject(ByVal obj As Object)
            ' A Static local in an instance method belongs to each control, so every BorderTable
            ' numbers its cells from 0. Any other parsed object is dropped without using up a
            ' number.
            Static ItemCounter As Integer = 0

            If TypeOf obj Is BorderCell Then
                Dim Cell As BorderCell = CType(obj, BorderCell)
                TableCells.Add(ItemCounter, Cell)
                ItemCounter += 1
            End If
        End Sub

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
            MyBase.OnPreRender(e)
            ' ImgRoot overrides any individually set image paths with fixed file names. For
            ' example, "/img/frame/" gives "/img/frame/left.gif", "/img/frame/topleft.gif" and so
            ' on, so the root needs its trailing slash.
            If ImgRoot <> "" Then
                ImgLeft = ImgRoot & "left.gif"
                ImgRight = ImgRoot & "right.gif"
                ImgTop = ImgRoot & "top.gif"
                ImgBottom = ImgRoot & "bottom.gif"
                ImgTopLeft = ImgRoot & "topleft.gif"
                ImgBottomLeft = ImgRoot & "bottomleft.gif"
                ImgTopRight = ImgRoot & "topright.gif"
                ImgBottomRight = ImgRoot & "bottomright.gif"
            End If

            Dim TR As New TableRow, TC As TableCell, i As Integer

            TC = New TableCell
            ' The corner cells are given a 1pt width so they stay as narrow as their 25px image,
            ' while the 100% edge image in the middle column takes the remaining width.
            TC.Width = Unit.Point(1)
            TC.Text = CreateImage(ImgTopLeft, "25", "25")
            TR.Cells.Add(TC)

            TC = New TableCell
            TC.Text = CreateImage(ImgTop, "100%", "25")
            TR.Cells.Add(TC)

            TC = New TableCell
            TC.Width = Unit.Point(1)
            TC.Text = CreateImage(ImgTopRight, "25", "25")
            TR.Cells.Add(TC)

            _Table.Rows.Add(TR)

            ' Adds one row per parsed cell in parse order. With no cells, the frame is only the
            ' top and bottom rows.
            For i = 0 To TableCells.Count - 1
                _Table.Rows.Add(AppendRow(i))
            Next


            TR = New TableRow

            TC = New TableCell
            TC.Width = Unit.Point(1)
            TC.Text = CreateImage(ImgBottomLeft, "25", "25")
            TR.Cells.Add(TC)

            TC = New TableCell
            TC.Text = CreateImage(ImgBottom, "100%", "25")
            TR.Cells.Add(TC)

            TC = New TableCell
            TC.Width = Unit.Point(1)
            TC.Text = CreateImage(ImgBottomRight, "25", "25")
            TR.Cells.Add(TC)

            _Table.Rows.Add(TR)
        End Sub

        ''' <summary>
        ''' Returns an img tag only when a name is given, adding width and height only when they are
        ''' non-empty. For example, ("/img/top.gif", "100%", "25") gives &lt;img src="/img/top.gif"
        ''' width = "100%" height = "25"&gt;, and an empty name gives "".
        ''' </summary>
        Private Function CreateImage(ByVal ImageName As String, Optional ByVal ImageWidth As String = "", Optional ByVal ImageHeight As String = "") As String
            Dim ImgText As String
            ImgText = ""

            If Not ImageName = "" Then
                ImgText = "<img src=""" & ImageName & """"
                If Not ImageWidth = "" Then
                    ImgText = ImgText & " width = """ & ImageWidth & """"
                End If

                If Not ImageHeight = "" Then
                    ImgText = ImgText & " height = """ & ImageHeight & """"
                End If

                ImgText = ImgText & ">"
            End If

            CreateImage = ImgText
        End Function

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub CreateChildControls()
            ' Runs before pre-render, because the framework ensures child controls exist before
            ' OnPreRender. OnPreRender therefore always finds this table ready to receive rows.
            _Table = New System.Web.UI.WebControls.Table

            If Not Align = "" Then
                _Table.Attributes.Add("align", Align)
            End If

            If Not Style = "" Then
                _Table.Attributes.Add("style", Style)
            End If

            _Table.CellPadding = 0
            _Table.CellSpacing = 0
            ' Without BGColor the table has no back colour.
            If Not BGColor = "" Then
                _Table.BackColor = System.Drawing.Color.FromName(BGColor)
            End If
            If Not CssClass = "" Then
                _Table.CssClass = CssClass
            End If

            Me.Controls.Add(_Table)
        End Sub
    End Class
End Namespace
