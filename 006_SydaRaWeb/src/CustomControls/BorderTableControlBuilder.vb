' Control builder that turns child tags ending in bordercell, in any case, into BorderCell
' controls and discards literal text between them through the empty AppendLiteralString; other
' tags get no type from it.
Imports System.Web
Imports System.Web.UI
Imports System.Security.Permissions

Namespace CustomControls
Public Class BorderTableControlBuilder
    Inherits ControlBuilder

    <PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
    Public Overrides Function GetChildControlType(ByVal tagName As String, ByVal attribs As IDictionary) As Type
        If tagName.ToLower.EndsWith("bordercell") Then
            Return GetType(BorderCell)
        Else
            Return Nothing
        End If
    End Function

    <PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
    Public Overrides Sub AppendLiteralString(ByVal s As String)

    End Sub

End Class
End Namespace
