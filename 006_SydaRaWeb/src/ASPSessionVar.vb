Imports System.Web
Imports System.Web.Configuration

''' <summary>
''' Hands back the name and value of the current request's ASP.NET session cookie.
''' </summary>
Public Class ASPSessionVar

    Public Shared Function GetSessionCookie(ByVal Context As HttpContext, ByRef Name As String, ByRef Value As String) As Boolean
        Name = CType(WebConfigurationManager.GetSection("system.web/sessionState"), SessionStateSection).CookieName
        Dim Cookie As HttpCookie = Context.Request.Cookies(Name)
        If Cookie Is Nothing Then Return False
        Value = Cookie.Value
        Return True
    End Function

End Class
