' Page-parser child control for a bordered table cell: ParseChildren(False) routes inner content
' to AddParsedSubObject, which keeps the last literal's text in Text and drops other children.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Permissions

Namespace CustomControls
<ParseChildren(False)>
Public Class BorderCell
    Inherits Control
    Implements INamingContainer


    Public Text As String = ""
    Public BGColor As String = ""
    Public Align As HorizontalAlign = HorizontalAlign.Center

    <PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
    Protected Overrides Sub AddParsedSubObject(ByVal obj As Object)
        If TypeOf obj Is LiteralControl Then
            Text = CType(obj, LiteralControl).Text
        End If
    End Sub

End Class
End Namespace
