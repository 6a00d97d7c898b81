' Renders a one-row navigation bar from MenuItem children. Each visible item becomes a cell that
' sends the parent window to the item's target on click and swaps CSS classes on hover.
' AddParsedSubObject collects the items in parse order, CreateChildControls creates the table, and
' OnPreRender fills the row. OnPreRender also adds a filler cell whose position follows Align.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace CustomControls.MainMenu
<System.Web.UI.ControlBuilderAttribute(GetType(SydaRa.Web.CustomControls.MainMenu.MainMenuControlBuilder))> _
Public Class MainMenu
    Inherits Control
    Implements INamingContainer

#Region " Web Form Designer Generated Code "

    Private Sub MainMenu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

#End Region

    Private _Table As Table

    ''' <summary>
    ''' Contains child web form objects that we add into the page with our own builder.
    ''' </summary>
    Public MenuItems As New Hashtable()

    ''' <summary>
    ''' An item's own CssClass takes precedence over both CssClassSelected and CssClassUnSelected.
    ''' </summary>
    Public CssClassSelected As String = "menuon" ' css style
    Public CssClassBufferCell As String = "menubuffercell" ' css style
    Public CssClassUnSelected As String = "menuoff" ' css style
    Public CssClassHover As String = "menuhover" ' css style
    Public Align As String = "" ' style
    Public Style As String = "" ' style
    Public CssClass As String = "menu" ' css style
    Public PadText As Boolean = False 'Default is false

    Protected Function AppendMenuItem(ByVal MenuItemNumber As Integer) As TableCell
        Dim MI As MenuItem = CType(MenuItems.Item(MenuItemNumber), MenuItem)
        If MI.Visible = False Then Return Nothing
        Dim TD As New TableCell
        If MI.CssClass <> "" Then
            TD.CssClass = MI.CssClass
        Else
            If MI.Selected Then
                TD.CssClass = CssClassSelected
            Else
                TD.CssClass = CssClassUnSelected
            End If
        End If

        ' validate the "navigateto" for physical pathing
        Dim lNavigateTo As String = MI.NavigateURL.ToLower()
        Dim lNavigateToHtml As String = ""
        ' Targets not starting with "http" are made root-relative. For example, with application
        ' path "/site", both "~/about.aspx" and "about.aspx" become "/site/about.aspx".
        If Not lNavigateTo.StartsWith("http") Then

            lNavigateToHtml = System.Web.HttpContext.Current.Request.ApplicationPath
            ' An application at the site root already has "/" as its path, so no second slash is
            ' added.
            If Not lNavigateToHtml.EndsWith("/") Then lNavigateToHtml += "/"

            lNavigateToHtml += MI.NavigateURL.Replace("~/", "")
        Else
            ' Absolute targets are emitted as given; only the test above ignores case.
            lNavigateToHtml = MI.NavigateURL
        End If

        TD.Text = MI.Text

        If PadText Then
            TD.Text = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & TD.Text & "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"
        End If

        TD.Attributes.Add("onclick", "javascript:parent.location='" & lNavigateToHtml & "'")
        ' Only unselected items get hover swapping, and only when CssClassHover is set. The
        ' onmouseout handler restores the class the cell was given above.
        If Not CssClassHover = "" And MI.Selected = False Then
            TD.Attributes.Add("onmouseover", "javascript:this.className='" & CssClassHover & "'")
            If MI.CssClass <> "" Then
                TD.Attributes.Add("onmouseout", "javascript:this.className='" & MI.CssClass & "'")
            Else
                TD.Attributes.Add("onmouseout", "javascript:this.className='" & CssClassUnSelected & "'")
            End If
        End If
        Return TD
    End Function


    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
    Protected Overrides Sub AddParsedSubObject(ByVal obj As Object)
        ' Each menu keeps its own counter, so item keys start at 0 and match the OnPreRender loop.
        Static i As Integer = 0
        If TypeOf obj Is MenuItem Then
            Dim Item As MenuItem = CType(obj, MenuItem)
            MenuItems.Add(i, Item)
            i += 1
        End If
    End Sub

    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        MyBase.OnPreRender(e)
        ' access the webform controls and modify their extra properties here.
        Dim lRow As New TableRow
        Dim iMenuItem As Integer
        For iMenuItem = 0 To MenuItems.Count - 1
            Dim lNewCell As TableCell = AppendMenuItem(iMenuItem)
            If Not lNewCell Is Nothing Then lRow.Cells.Add(lNewCell)
        Next

        Dim lTd As New TableCell()
        lTd.Text = "&nbsp;"
        lTd.Attributes.Add("style", "width:*")
        lTd.CssClass = CssClassBufferCell
        ' Align is compared without regard to case. "right" puts the filler cell first, pushing
        ' the items right, and "left" puts it last. Any other value adds no filler cell.
        If Align.ToLower() = "right" Then
            lRow.Cells.AddAt(0, lTd)
        ElseIf Align.ToLower() = "left" Then
            lRow.Cells.AddAt(lRow.Cells.Count, lTd)
        Else
            'do nothing
        End If

        _Table.Rows.Add(lRow)


    End Sub
    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
    Protected Overrides Sub CreateChildControls()
        _Table = New Table()
        ' The same Align value also becomes the table's own align attribute.
        If Not Align = "" Then
            _Table.Attributes.Add("align", Align)
        End If
        If Not Style = "" Then
            _Table.Attributes.Add("style", Style)
        End If
        If Not CssClass = "" Then
            _Table.CssClass = CssClass
        End If

        _Table.CellPadding = 0
        _Table.CellSpacing = 0
        Controls.Add(_Table)
    End Sub
End Class
End Namespace
