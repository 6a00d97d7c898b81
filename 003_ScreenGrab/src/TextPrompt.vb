''' <summary>
''' Modal prompt for one line of text, prefilled with a default through EnteredText, which reads and
''' writes the text box directly. After the dialog closes, the caller reads IsSaved, which only Save
''' sets; Cancel leaves it False. SettingsHaveChanged tells the caller that settings were opened
''' from inside the prompt.
''' </summary>
Public Class TextPrompt

    Public Sub New(ByVal DefaultText As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.EnteredText = DefaultText
    End Sub

    Public Property EnteredText() As String
        Get
            Return TxtMessage.Text
        End Get
        Set(ByVal Value As String)
            TxtMessage.Text = Value
        End Set
    End Property


    Public IsSaved As Boolean = False
    Public SettingsHaveChanged As Boolean = False

    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        Me.IsSaved = True
        Me.Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub

    Private Sub BtnSettings_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles BtnSettings.LinkClicked
        Dim sf As SettingsForm

        Try
            sf = New SettingsForm(Main.Settings)
            sf.ShowDialog(Me)
            ' Set once the settings dialog closes, whether it was saved or cancelled.
            Me.SettingsHaveChanged = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            MsgBox("Your settings could not be saved: " & ex.Message)
        Finally
            If sf IsNot Nothing Then sf.Dispose()
        End Try
    End Sub
End Class
