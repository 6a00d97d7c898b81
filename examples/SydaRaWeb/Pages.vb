Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports SydaRa.Web

' The example site's pages. Their markup is in the .aspx files beside this one.

Public Enum Groups
    ''' <summary>
    ''' UserPage lists every value of this enum with its IsInGroup answer, so a value added here
    ''' shows there with no other change.
    ''' </summary>
    Editors
    Authors
    SuperAdmin
End Enum

''' <summary>
''' The site's user. WebFormsUser keeps it in the forms ticket under the element name FormsUser.
''' </summary>
Public Class FormsUser
    Inherits WebFormsUser
End Class

''' <summary>
''' Calls each Admin helper on every load, against the controls the markup declares.
''' </summary>
Public Class AdminPage
    Inherits Page

    ''' <summary>
    ''' ASP.NET binds these protected fields to the markup's server controls whose IDs match their
    ''' names, so renaming one means renaming the control in the .aspx file as well.
    ''' </summary>
    Protected TxtName As TextBox
    Protected BtnGo As Button
    Protected DrpSize As DropDownList
    Protected LitContent As Literal

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' QueryString gives Nothing for an absent key, and in Visual Basic Nothing <> "" is False,
        ' so both an absent and an empty kill value skip the call.
        If Request.QueryString("kill") <> "" Then Admin.Kill("Stopped by Kill")
        Admin.Debug("Debug: shown on localhost only")
        Admin.Alert("Saved 'draft'", "Default.aspx")
        Admin.SetFocus(TxtName)
        Admin.TieTextBoxToButton(TxtName, BtnGo)
        Admin.SetDropDown(DrpSize, "2")
        Admin.LogError("Logged from Admin.aspx")
        Admin.Email("site@example.test", "From the site", "Line one" & vbCrLf & "Line two", "admin@example.test", "127.0.0.1")
        ' Content.aspx is resolved against the current request's URL, so a request for
        ' /site/Admin.aspx fetches /site/Content.aspx. The result is HTML-encoded, so it shows as
        ' text, not markup.
        LitContent.Text = Server.HtmlEncode(Admin.GetPageContent(Context, New Uri(Request.Url, "Content.aspx").ToString))
    End Sub
End Class

Public Class SessionPage
    Inherits Page

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' The query value replaces what the session held. Without either, CStr gives Nothing,
        ' which the concatenation treats as empty text.
        If Request.QueryString("visitor") <> "" Then Session("Visitor") = Request.QueryString("visitor")
        Response.Write("Visitor: " & Server.HtmlEncode(CStr(Session("Visitor"))))
    End Sub
End Class

Public Class LoginPage
    Inherits Page

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim User As New FormsUser With {.Email = Request.QueryString("email"), .SecurityKeys = Request.QueryString("keys")}
        User.SaveToFormsAuthentication()
        Response.Write("Signed in: " & Server.HtmlEncode(User.Email))
    End Sub
End Class

Public Class UserPage
    Inherits Page

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Current is given FormsUser's type so the ticket is read back as the type LoginPage
        ' saved. It gives Nothing when nobody is signed in.
        Dim User As WebFormsUser = WebFormsUser.Current(GetType(FormsUser))
        If User Is Nothing Then
            Response.Write("Nobody is signed in")
            Exit Sub
        End If
        Response.Write("User: " & Server.HtmlEncode(User.Email))
        ' GetValues returns the values in numeric order: Editors, Authors, SuperAdmin. A Boolean
        ' joined with & prints as True or False.
        For Each Group As Groups In [Enum].GetValues(GetType(Groups))
            Response.Write("<br>" & Group.ToString & ": " & User.IsInGroup(Group))
        Next
    End Sub
End Class

Public Class LogoutPage
    Inherits Page

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim User As WebFormsUser = WebFormsUser.Current(GetType(FormsUser))
        ' With nobody signed in there is nothing to sign out, and the page still answers "Signed
        ' out".
        If Not User Is Nothing Then User.SignOutOfFormsAuthentication()
        Response.Write("Signed out")
    End Sub
End Class

Public Class ServicePage
    Inherits Page

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim Service As New SydaRa.Web.com.sydarasoftware.www.FENSAREXWebService
        ' The "s" format gives a sortable date and time to the second, so this run's trace text
        ' can be told apart when the trace file is searched.
        Dim Trace As String = "Trace from the site at " & Date.Now.ToString("s")
        Service.UploadTrace(Trace)
        Response.Write("<p>GetMenu: " & Server.HtmlEncode(Service.GetMenu()) & "</p>")
        Response.Write("<p>Login demo/demo: " & Server.HtmlEncode(Service.Login("demo", "demo")) & "</p>")
        Response.Write("<p>Login demo/wrong: " & Server.HtmlEncode(Service.Login("demo", "wrong")) & "</p>")
        ' The VendorTraceFile setting is taken relative to the application's folder. The check
        ' passes only if the service appended this trace, followed by a newline, to that same
        ' file.
        Dim Traces As String = IO.File.ReadAllText(IO.Path.Combine(Request.PhysicalApplicationPath, System.Configuration.ConfigurationManager.AppSettings("VendorTraceFile")))
        Response.Write("<p>Uploaded trace at the service: " & Server.HtmlEncode(Trace) & " " & Traces.Contains(Trace) & "</p>")
    End Sub
End Class
