' Collects a sender, SMTP server, recipients, subject, body and signature, then sends one HTML
' message per recipient through System.Web.Mail's SmtpMail. The constructor fills the fields and
' loads the recipient dropdown from a history string. AddAttachment has to be called before the
' user sends, so the attachments go on each message. Send checks the settings, mails each address
' in turn, rebuilds the history with the addresses just used placed first, and raises
' SettingsChanged so the caller can store it. Success tells the caller whether the whole send
' finished.
Imports System.Windows.Forms, SydaRa.Forms, SydaRa, System.Web.Mail, System.ComponentModel, Microsoft.VisualBasic
Partial Public Class SendEmailForm

    Sub New(ByVal From As String, ByVal ToEmail As String, ByVal SMTP As String, ByVal Subject As String, ByVal Body As String, ByVal Signature As String, ByVal PreviousRecipients As String)
        MyBase.new()
        Me.InitializeComponent()
        ' KeyPreview lets the form's KeyDown handler see Alt+S and Escape before the focused
        ' control does.
        Me.KeyPreview = True
        TxtFrom.Text = From
        TxtSMTP.Text = SMTP
        DrpRecipient.Text = ToEmail
        TxtSubject.Text = Subject
        TxtBody.Text = Body
        TxtSignature.Text = Signature
        Me.BindRecipients(PreviousRecipients)
    End Sub

    ''' <summary>
    ''' Filled by AddAttachment and added to every message, so each recipient gets the same
    ''' attachments.
    ''' </summary>
    Private Attachments As New ArrayList
    ''' <summary>
    ''' Raised only after every message was sent. Recipients is the rebuilt history, separated by
    ''' semicolons, with the most recent first.
    ''' </summary>
    Event SettingsChanged(ByVal FromEmail As String, ByVal Subject As String, ByVal Signature As String, ByVal SMTP As String, ByVal Recipients As String)
    ''' <summary>
    ''' Send resets this at its start and sets it only at its end, so it is True only when no send
    ''' failed.
    ''' </summary>
    Public Success As Boolean = False

    Public Sub AddAttachment(ByVal FileName As String)
        Dim ma As MailAttachment
        ma = New MailAttachment(FileName)
        Attachments.Add(ma)
    End Sub

    Private Sub SendEmailForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If TxtFrom.Text = "" Then
                TxtFrom.Focus()
            ElseIf TxtSMTP.Text = "" Then
                TxtSMTP.Focus()
            ElseIf DrpRecipient.Text = "" Then
                DrpRecipient.Focus()
            ElseIf TxtSubject.Text = "" Then
                TxtSubject.Focus()
            ElseIf TxtBody.Text = "" Then
                TxtBody.Focus()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Splits on semicolons, commas and carriage returns, trims each piece, and adds it only if no
    ''' item matches it exactly. For example, "a; b,a" gives the items a and b. A Nothing history
    ''' fails at Split.
    ''' </summary>
    Private Sub BindRecipients(ByVal Recipients As String)
        Dim SingleRecipient As String

        DrpRecipient.Items.Clear()

        For Each SingleRecipient In Recipients.Split(New Char() {";"c, ","c, ControlChars.Cr})
            SingleRecipient = Trim(SingleRecipient)
            If SingleRecipient <> "" AndAlso (Not DrpRecipient.Items.Contains(SingleRecipient)) Then DrpRecipient.Items.Add(SingleRecipient)
        Next
    End Sub

    Private Sub Send()
        Success = False
        ToolTip1.SetToolTip(LblMessage, "")
        Dim sb As Text.StringBuilder
        Dim Body As String
        Dim i As Integer
        Dim Checklist As New ArrayList
        Dim UnFilteredRecipient As String = DrpRecipient.Text
        Dim Recipient As String
        Dim Recipients As String

        ' Blank entries are dropped; the others are not trimmed, and duplicates are dropped only
        ' when they match exactly. So "a; a" gives "a" and " a".
        For Each Recipient In UnFilteredRecipient.Split(New Char() {";"c, ","c, ControlChars.Cr})
            If Recipient.Trim <> "" And (Not Checklist.Contains(Recipient)) Then Checklist.Add(Recipient)
        Next

        ' Each failed check below appends a message. A Length above zero stops the send before
        ' anything goes out.
        sb = New Text.StringBuilder(ControlChars.NewLine, 100, True)

        TxtFrom.Text = TxtFrom.Text.TrimEnd
        If TxtFrom.Text = "" Then sb.Append("Please specify a FROM address")

        ' Checklist was already built from the untrimmed text, so this trim only tidies the box.
        DrpRecipient.Text = DrpRecipient.Text.Trim
        If Checklist.Count = 0 Then sb.Append("Please specify a recipient")

        TxtSMTP.Text = TxtSMTP.Text.TrimEnd
        If TxtSMTP.Text = "" Then sb.Append("Please specify an SMTP server. This may be obtained from your existing email client (e.g. Outlook, Thunderbird, Eudora etc)")

        If sb.Length > 0 Then
            MsgBox(sb.ToString, , "Please check your settings")
            Exit Sub
        End If

        ' The signature follows a blank line. Each CR then becomes <br>, and the LF of a CR+LF
        ' pair stays in the text.
        Body = TxtBody.Text & ControlChars.NewLine & ControlChars.NewLine & TxtSignature.Text
        Body = "<html><body><font face=arial size=3>" & Body.Replace(ControlChars.Cr, "<br>") & "</font></body></html>"

        Try
            Cursor.Current = Cursors.WaitCursor
            BtnOK.Enabled = False
            ' SmtpServer is a shared SmtpMail setting, so it is set once for the whole loop.
            SmtpMail.SmtpServer = TxtSMTP.Text
            i = 0
            For Each Recipient In Checklist
                i += 1
                LblMessage.Text = "Sending to " & Recipient & " (" & i & "/" & Checklist.Count & ")"
                ' Lets the label repaint between sends. BtnOK is disabled, so a click can't start
                ' a second Send meanwhile.
                Application.DoEvents()
                ' A separate message per recipient means each one sees only their own address in
                ' To. A failure partway through leaves the earlier recipients already mailed and
                ' skips the rest.
                Dim Message As System.Web.Mail.MailMessage = New System.Web.Mail.MailMessage
                Message.To = Recipient
                Message.From = TxtFrom.Text
                Message.Subject = TxtSubject.Text
                Message.Body = Body
                Message.BodyFormat = MailFormat.Html
                For Each attach As System.Web.Mail.MailAttachment In Attachments
                    Message.Attachments.Add(attach)
                Next
                SmtpMail.Send(Message)
            Next

            LblMessage.Text = "Message sent"
            ToolTip1.SetToolTip(LblMessage, "Your message has been sent successfully")

        Catch ex As Exception
            ' Any failure ends Send with Success still False and leaves the history unchanged.
            LblMessage.Text = "Message failed"
            ToolTip1.SetToolTip(LblMessage, ex.Message)
            MsgBox("The mail message object could not be created (" & ex.Message & ")", , "Email Failure")
            Exit Sub
        Finally
            ' Finally runs even after the Exit Sub in Catch, so the button and cursor are restored
            ' in every case.
            BtnOK.Enabled = True
            Cursor.Current = Cursors.Default
        End Try

        ' Remove dupes
        Recipients = ""
        For Each Recipient In DrpRecipient.Items
            Recipient = Trim(Recipient).ToLower
            ' History entries are lowercased. An entry is skipped if it is already kept as a
            ' whole address.
            If Recipient <> "" AndAlso (Recipients & ";").IndexOf(";" & Recipient & ";") = -1 Then Recipients &= ";" & Recipient
        Next

        ' Place recently used addresses first
        For Each Recipient In Checklist
            Recipient = Trim(Recipient).ToLower
            ' Each address just sent is taken out of the history as a whole entry and put in
            ' front, so the last one sent ends up first. For example, ";a;b" with b sent gives
            ' "b;;a;", and the steps below turn that into "b;a".
            Recipients = Recipient & (";" & Recipients & ";").Replace(";" & Recipient & ";", ";")
        Next

        ' Collapses the doubled separators left where an address was removed, and drops leading
        ' ones.
        Recipients = Recipients.Replace(";;", ";").TrimStart(New Char() {";"c})

        Recipients = Recipients.TrimEnd(New Char() {";"c})

        Try
            ' Handlers run here before Send returns, so an exception from one is reported but the
            ' send still counts as successful.
            RaiseEvent SettingsChanged(TxtFrom.Text, TxtSubject.Text, TxtSignature.Text, TxtSMTP.Text, Recipients)
        Catch ex As Exception
            MsgBox("The email was sent, however the settings could not be saved (" & ex.Message & ")", , "Email")
        End Try

        Success = True
    End Sub

    Private Sub BtnSend_Click(ByVal Obj As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Send()
        ' The form closes only after a full send. On failure it stays open with what was typed.
        If Success = True Then Me.Close()
    End Sub

    Private Sub TxtSubject_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtSubject.TextChanged
        Me.Text = TxtSubject.Text
        If Me.Text = "" Then Me.Text = "Untitled Message"
    End Sub

    Private Sub SendEmailForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' While a send runs, BtnOK is disabled and Alt+S waits for it like a click would.
        If e.Alt And e.KeyCode = Keys.S AndAlso BtnOK.Enabled Then
            BtnSend_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape Then
            ' Clears Success so the caller sees the dialog as cancelled.
            Me.Success = False
            Me.Close()
        End If
    End Sub

    Private Sub DrpRecipient_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DrpRecipient.KeyDown
        ' Delete removes the highlighted entry only while the list is dropped down. The change
        ' reaches the stored history only through the next successful Send.
        If DrpRecipient.SelectedItem Is Nothing Then Exit Sub
        Try
            If e.KeyCode = Keys.Delete AndAlso DrpRecipient.DroppedDown = True Then
                DrpRecipient.Items.Remove(DrpRecipient.SelectedItem)
            End If
        Catch ex As Exception
            Trace.WriteLine("The selected recipient could not be removed (" & ex.Message & ")", "error")
        End Try
    End Sub

End Class
