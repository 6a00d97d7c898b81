Imports SydaRa.Forms

' Opens the SydaRa.Forms dialogs and controls that ScreenGrab does not: a typed, sortable ListView,
' the SystemWorking indicator, SendEmailForm, MDACPromptForm and a Highlight balloon.
Module Program

    Private WithEvents Mail As SendEmailForm
    Private Recipients As String = ""
    Private ReadOnly Window As New Form With {.Text = "SydaRa.Forms example", .ClientSize = New Size(420, 260)}
    Private ReadOnly List As New Controls.ListView With {.View = View.Details, .Bounds = New Rectangle(10, 10, 400, 110)}
    Private ReadOnly Working As New SystemWorking With {.Bounds = New Rectangle(10, 130, 400, 40), .Description = "Working..."}
    Private WithEvents BtnMail As New Button With {.Text = "Send email", .Bounds = New Rectangle(10, 190, 120, 28)}
    Private WithEvents BtnMDAC As New Button With {.Text = "MDAC", .Bounds = New Rectangle(140, 190, 120, 28)}
    Private WithEvents BtnTip As New Button With {.Text = "Show a tip", .Bounds = New Rectangle(270, 190, 120, 28)}

    <STAThread()>
    Sub Main()
        List.Columns.Add("Name", 120) : List.Columns.Add("Date", 120) : List.Columns.Add("Size", 120)
        List.ColumnTypes(1) = Controls.ListView.ColumnType.DateValue
        List.ColumnTypes(2) = Controls.ListView.ColumnType.NumberValue
        List.Items.Add(New ListViewItem(New String() {"report", "2024-03-01", "120"}))
        List.Items.Add(New ListViewItem(New String() {"archive", "2023-11-20", "9"}))
        List.Items.Add(New ListViewItem(New String() {"notes", "2024-01-15", "45"}))
        Window.Controls.AddRange(New Control() {List, Working, BtnMail, BtnMDAC, BtnTip})
        AddHandler Highlight.RequestHideTips, Sub() Highlight.HideTips = True
        AddHandler Window.Shown, Sub() Working.StartWorking()
        Application.Run(Window)
    End Sub

    Private Sub BtnMail_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnMail.Click
        Dim Attachment As String = IO.Path.Combine(IO.Path.GetTempPath, "sydara-attachment.txt")
        IO.File.WriteAllText(Attachment, "Attached by the SydaRa.Forms example.")
        Mail = New SendEmailForm("me@example.test", "", "127.0.0.1", "Hello", "A message from the example.", "The example", Recipients)
        Mail.AddAttachment(Attachment)
        Mail.ShowDialog(Window)
        Mail.Dispose()
    End Sub

    Private Sub Mail_SettingsChanged(ByVal FromEmail As String, ByVal Subject As String, ByVal Signature As String, ByVal SMTP As String, ByVal Recipients As String) Handles Mail.SettingsChanged
        Program.Recipients = Recipients
        Window.Text = "Recent recipients: " & Recipients
    End Sub

    Private Sub BtnMDAC_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnMDAC.Click
        Using Prompt As New MDACPromptForm("the example")
            Prompt.ShowDialog(Window)
        End Using
    End Sub

    Private Sub BtnTip_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnTip.Click
        Highlight.ShowTip(BtnTip, "This balloon points at its button and closes by itself.", Highlight.HighlightAlign.Top)
    End Sub

End Module
