' Shows a welcome panel in a corner of the working area that closes on a click on the form, its
' panel, its label or three corner pictures. Load copies the HideWelcome setting into the checkbox
' and places the form at the left or top edge when that edge is past zero, else at the right or
' bottom (a 1920-wide area at 0 puts a 300-wide form at Left 1620), hiding some corner pictures;
' load errors are only traced. Clicking the checkbox stores True for HideWelcome, whatever its
' state, and closes. Closing runs FadeOut, then blocks the thread one second.
Partial Public Class WelcomeForm

    Private Sub WelcomeForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PBtr.Click, PBbr.Click, PBbl.Click, Panel1.Click, Label1.Click, MyBase.Click
        Me.Close()
    End Sub


    Private Sub WelcomeForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ChkHideDisplay.Checked = SydaRa.Conversion.ToBoolean(Main.Settings.GetSetting(ScreenGrabSettings.Keys.HideWelcome))
            Dim workLeft As Integer = SystemInformation.WorkingArea.Left
            If (workLeft > 0) Then
                Me.Left = workLeft
                PBbr.Visible = False
            Else
                Me.Left = SystemInformation.WorkingArea.Width - Me.Width
                PBbl.Visible = False
            End If
            Dim workTop As Integer = SystemInformation.WorkingArea.Top
            If (workTop > 0) Then
                Me.Top = workTop
                PBbr.Visible = False
            Else
                Me.Top = SystemInformation.WorkingArea.Height - Me.Height
                PBtr.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub ChkHideDisplay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkHideDisplay.Click
        Main.Settings.SetSetting(ScreenGrabSettings.Keys.HideWelcome, True.ToString)
        Me.Close()
    End Sub

    Private Sub WelcomeForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        FadeOut()
        System.Threading.Thread.Sleep(1000)
    End Sub

End Class
