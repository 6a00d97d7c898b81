' Defines a menu entry whose label is its tag's literal content, together with the builder that
' lets MainMenu accept child tags ending in "menuitem".
Option Explicit On 

Imports System.Web.UI
Imports System.Web.UI.WebControls


Namespace CustomControls.MainMenu


    <ParseChildren(False)> Public Class MenuItem
        Inherits Control
        Implements INamingContainer

        Public Text As String = "", CssClass As String = "", Selected As Boolean, NavigateURL As String = ""

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub AddParsedSubObject(ByVal obj As Object)
            ' Only literal text is kept, and each literal replaces the previous one, so the last
            ' text block becomes the label.
            If TypeOf obj Is LiteralControl Then Me.Text = CType(obj, LiteralControl).Text
        End Sub
    End Class

    Public Class MainMenuControlBuilder
        Inherits System.Web.UI.ControlBuilder

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Public Overrides Function GetChildControlType(ByVal tagName As String, ByVal attribs As System.Collections.IDictionary) As System.Type
            If tagName.ToLower.EndsWith("menuitem") Then Return GetType(MenuItem)
            Return Nothing
        End Function

        ''' <summary>
        ''' The empty override drops literal text between the menu item tags.
        ''' </summary>
        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Public Overrides Sub AppendLiteralString(ByVal s As String)
        End Sub
    End Class
End Namespace
