' Shared helpers for ASP.NET pages working through HttpContext.Current: localhost-only debug
' output, Enter-key, focus and alert scripts, fetching a page on the server with the visitor's
' session, file logging and HTML email. Debug relies on IsInDeveloperMode; the other members work
' independently, and Admin holds no fields.
Imports System.Web
Imports System.Web.HttpContext

Public Class Admin

    Public Shared Sub Debug(ByVal S As String)
        ' Only requests to localhost see this output, and the text is written unencoded.
        If IsInDeveloperMode() Then
            Current.Response.Write("<span style=""background-color:white;color:black""><font face=verdana size=1>" & S & "</font></span><br>")
        End If
    End Sub

    ''' <summary>
    ''' On Enter (13 in event.which or event.keyCode) the handler can set the loading caption, then
    ''' clicks the button and returns false to cancel the browser's default action; an empty
    ''' SetLoadingText skips the caption change.
    ''' </summary>
    Public Shared Sub TieTextBoxToButton(ByRef ControlToTie As System.Web.UI.WebControls.WebControl, ByRef ButtonToTie As System.Web.UI.WebControls.Button, Optional ByVal SetLoadingText As String = "Please wait...")
        Dim JS As String = "if ((event.which && event.which == 13) || (event.keyCode && event.keyCode == 13)) {" & _
        CType(IIf(SetLoadingText <> "", "document.getElementById('" & ButtonToTie.ClientID & "').value='" & SetLoadingText & "';", ""), String) & _
        "document.getElementById('" & ButtonToTie.ClientID & "').click();return false;} else return true;"
        ButtonToTie.Width = New System.Web.UI.WebControls.Unit(80)
        ControlToTie.Attributes.Add("onkeydown", JS)
    End Sub

    Public Shared Sub SetFocus(ByRef ControlToTie As System.Web.UI.WebControls.WebControl)
        Dim JS As String = "<script language=javascript>document.getElementById('" & ControlToTie.ClientID & "').focus()</script>"
        ' A page keeps only the first startup script for each key, so with the fixed key Focus a
        ' second call in the same request has no effect.
        ControlToTie.Page.RegisterStartupScript("Focus", JS)
    End Sub

    Public Shared Function GetPageContent(ByVal Context As HttpContext, ByVal URL As String) As String
        Dim ASPX As Net.WebRequest = Net.WebRequest.Create(URL)
        Dim CookieName, SessionID As String
        CookieName = ""
        SessionID = ""
        ' Forwarding the session cookie makes the fetched page run in the visitor's session.
        If ASPSessionVar.GetSessionCookie(Context, CookieName, SessionID) = True Then
            ASPX.Headers.Add("Cookie: " & CookieName & "=" & SessionID)
        End If
        Using WebResp As Net.WebResponse = ASPX.GetResponse(), SR As New IO.StreamReader(WebResp.GetResponseStream)
            Return SR.ReadToEnd()
        End Using
    End Function

    Public Shared Sub LogError(ByVal Msg As String, Optional ByVal Path As String = "")
        Try
            ' The DataFolder setting is joined directly to log.txt, so it must end with a
            ' separator; any failure in this block is swallowed.
            If Path = "" Then Path = System.Configuration.ConfigurationSettings.AppSettings("DataFolder") & "log.txt"
            Dim SW As IO.StreamWriter = IO.File.AppendText(Path)
            SW.WriteLine(vbCrLf & vbCrLf & "------------------ " & Date.Now & " ------------------")
            SW.WriteLine(Msg)
            SW.Flush()
            SW.Close()
        Catch
        End Try
    End Sub

    Public Shared Sub Alert(ByVal S As String, Optional ByVal Redirect As String = "")
        Dim JS As String
        ' Backslashes are escaped first so the ones added before quotes aren't doubled: It's
        ' becomes It\'s. Escaping / stops a </script> in the text from closing the block.
        JS = "<script language=javascript>alert('" & S.Replace("\", "\\").Replace("'", "\'").Replace("/", "\/").Replace(vbCrLf, "\n") & "');"

        If Redirect <> "" Then
            JS = JS & "window.location = '" & Redirect & "';"
        End If
        JS = JS & "</script>"
        Current.Response.Write(JS)
    End Sub

    Public Shared Sub Kill(ByVal S As String)
        Current.Response.Write("<font face=verdana size=1>" & S & "</font><br>")
        ' Response.End raises ThreadAbortException, so nothing after a call to Kill runs.
        Current.Response.End()
    End Sub

    Public Shared Function IsInDeveloperMode() As Boolean
        If Not Current.Request.Url Is Nothing Then
            If String.Compare(Current.Request.Url.Host, "localhost", StringComparison.OrdinalIgnoreCase) = 0 Then Return True
        End If
    End Function

    Public Shared Sub SetDropDown(ByVal Drp As System.Web.UI.WebControls.ListControl, ByVal Value As Object)
        Try
            ' A value that is not in the list throws; the exception is swallowed and the selection
            ' stays as it was.
            Drp.SelectedValue = CStr(Value)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' An empty sender, server or recipient, or a bad or missing attachment, throws before anything
    ''' is sent; a send failure also throws, so whenever this returns, it returns True.
    ''' </summary>
    Public Shared Function Email(ByVal Sender As String, ByVal Subject As String, ByVal Body As String, ByVal Recipient As String, ByVal SMTPServer As String, Optional ByVal ReplaceLineBreaks As Boolean = True, Optional ByVal AttachmentFileName As String = "") As Boolean
        Dim M As New System.Web.Mail.MailMessage
        If Sender = "" Then Throw New Exception("No sender has been specified")
        If SMTPServer = "" Then Throw New Exception("No SMTP server has been specified")
        If Recipient = "" Then Throw New Exception("No recipient has been specified")
        M.Body = "<font face=arial size=2>"
        If ReplaceLineBreaks = True Then
            M.Body = M.Body & Body.Replace(vbCrLf, "<br>")
        Else
            M.Body = M.Body & Body
        End If
        M.Body = M.Body & "</font>"
        M.To = Recipient
        M.From = Sender
        M.Subject = Subject
        M.BodyFormat = System.Web.Mail.MailFormat.Html

        If AttachmentFileName <> "" Then
            Dim AttachFI As IO.FileInfo

            Try
                AttachFI = New IO.FileInfo(AttachmentFileName)
            Catch attachEx As Exception
                Throw New Exception("Attachment '" & AttachmentFileName & "' is not valid")
            End Try
            If AttachFI.Exists = True Then
                Dim attachment As New System.Web.Mail.MailAttachment(AttachFI.FullName)
                M.Attachments.Add(attachment)
            Else
                Throw New Exception("Attachment '" & AttachFI.FullName & "' does not exist")
            End If
        End If

        ' SmtpServer is process-wide, so it is set on every call.
        System.Web.Mail.SmtpMail.SmtpServer = SMTPServer
        System.Web.Mail.SmtpMail.Send(M)
        Return True
    End Function

End Class
