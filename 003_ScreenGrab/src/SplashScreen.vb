Public Class SplashScreen

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub SplashScreen_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ProductVersion comes from the assembly version attributes and is shown with a "v"
        ' prefix.
        LblVersion.Text = "v" & System.Windows.Forms.Application.ProductVersion.ToString
    End Sub

    Private Sub Label2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label2.Click
        ' Opens the vendor site through the shell in the default browser.
        System.Diagnostics.Process.Start("http://www.trayvendor.example")
    End Sub
End Class
