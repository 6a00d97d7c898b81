' Stand-in for the maker's licence library, which is not to be had. It makes no keys.

''' <summary>
''' Asks for the name a key was made for and the key. OK stores a key that validates under the
''' validator's RegistryKey, through the RegistryEditor it is given, and closes.
''' </summary>
Public Class EnterKeyForm
    Inherits System.Windows.Forms.Form

    Public TxtName As New TextBox With {.Location = New Point(100, 12), .Width = 260}
    Public TxtKey As New TextBox With {.Location = New Point(100, 42), .Width = 260}
    Public WithEvents BtnOK As New Button With {.Text = "OK", .Location = New Point(204, 76)}
    Public WithEvents BtnCancel As New Button With {.Text = "Cancel", .Location = New Point(285, 76), .DialogResult = DialogResult.Cancel}
    Private Registry As SydaRa.RegistryEditor
    Private Validator As KeyValidator

    Public Sub New(ByVal Registry As SydaRa.RegistryEditor, ByVal Validator As KeyValidator)
        Me.Registry = Registry
        Me.Validator = Validator
        Me.Text = "Register"
        Me.ClientSize = New Size(372, 110)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(New Label With {.Text = "Licensed to", .Location = New Point(12, 15), .AutoSize = True})
        Me.Controls.Add(New Label With {.Text = "Key", .Location = New Point(12, 45), .AutoSize = True})
        Me.Controls.AddRange(New Control() {TxtName, TxtKey, BtnOK, BtnCancel})
        Me.AcceptButton = BtnOK
        Me.CancelButton = BtnCancel
        TxtName.Text = Validator.ExpectedLicensedTo
    End Sub

    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOK.Click
        Validator.ExpectedLicensedTo = TxtName.Text.Trim
        If Validator.Validate(TxtKey.Text.Trim) Then Registry.SetKey(Validator.RegistryKey, TxtKey.Text.Trim)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
