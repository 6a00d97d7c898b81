' Stand-in for the vendor's web service, which can't be had. It answers the proxy in
' SydaRa.Web (com/sydarasoftware/www/Reference.vb) under the same names and namespace.
Imports System.Web.Services

<WebService([Namespace]:="http://www.vendor.example"), WebServiceBinding(Name:="FENSAREXWebServiceSoap")>
Public Class FENSAREXWebService
    Inherits WebService

    ''' <summary>
    ''' The menu is the text of App_Data/menu.xml.
    ''' </summary>
    <WebMethod()>
    Public Function GetMenu() As String
        Return IO.File.ReadAllText(Server.MapPath("~/App_Data/menu.xml"))
    End Function

    ''' <summary>
    ''' Each trace is appended to App_Data/traces.txt, where a run can read it.
    ''' </summary>
    <WebMethod()>
    Public Sub UploadTrace(ByVal Content As String)
        IO.File.AppendAllText(Server.MapPath("~/App_Data/traces.txt"), Content & vbNewLine)
    End Sub

    ''' <summary>
    ''' A plain sign-in stand-in: the user and password in Web.config's appSettings get the user's
    ''' name back, anything else an empty string.
    ''' </summary>
    <WebMethod()>
    Public Function Login(ByVal UserName As String, ByVal Password As String) As String
        Dim Settings As Specialized.NameValueCollection = System.Configuration.ConfigurationManager.AppSettings
        If UserName = Settings("UserName") AndAlso Password = Settings("Password") Then Return UserName
        Return ""
    End Function

End Class
