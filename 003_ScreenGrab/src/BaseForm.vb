''' <summary>
''' A form that fades its Opacity in up to MaxOpacity, and out again.
''' </summary>
Public Class BaseForm
    Inherits System.Windows.Forms.Form

    Public MaxOpacity As Double = 1
    Private Const FadeStep As Double = 0.1
    Private WithEvents FadeTimer As New Timer With {.Interval = 40}

    ''' <summary>
    ''' Returns at once; the timer raises Opacity one step a tick until it reaches MaxOpacity.
    ''' </summary>
    Public Sub FadeIn()
        FadeTimer.Start()
    End Sub

    ''' <summary>
    ''' Lowers Opacity to 0 before returning, so a closing form fades before it goes.
    ''' </summary>
    Public Sub FadeOut()
        FadeTimer.Stop()
        Do While Me.Opacity > 0
            Me.Opacity = Math.Max(Me.Opacity - FadeStep, 0)
            Me.Refresh()
            Threading.Thread.Sleep(FadeTimer.Interval)
        Loop
    End Sub

    Private Sub FadeTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles FadeTimer.Tick
        Me.Opacity = Math.Min(Me.Opacity + FadeStep, MaxOpacity)
        If Me.Opacity >= MaxOpacity Then FadeTimer.Stop()
    End Sub

End Class
