' Works as a floating tool palette whose buttons raise events instead of acting themselves. On
' load each of the six buttons gets its gray-scale image. Marquee, comment, pen and zoom raise
' ChangeTool with the matching PenStates value, Undo raises Undo, and Delete raises Delete with
' the form as sender and Nothing as the event arguments, so handlers must not read E. Closing is
' cancelled and the form only hidden, so the same instance and its event subscribers stay alive
' between uses and later Show calls do not hit a disposed form.
Partial Public Class ToolboxForm

    Private Sub ToolboxForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BtnMarquee.LoadGrayScaleImage()
        BtnComment.LoadGrayScaleImage()
        BtnPen.LoadGrayScaleImage()
        BtnUndo.LoadGrayScaleImage()
        BtnDelete.LoadGrayScaleImage()
        BtnZoom.LoadGrayScaleImage()
    End Sub

    Private Sub ToolboxForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub BtnMarquee_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMarquee.Click
        RaiseEvent ChangeTool(SydaRa.Graphics.Drawable.DrawablePicture.PenStates.marquee)
    End Sub

    Private Sub BtnComment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnComment.Click
        RaiseEvent ChangeTool(SydaRa.Graphics.Drawable.DrawablePicture.PenStates.comment)
    End Sub

    Private Sub BtnPen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPen.Click
        RaiseEvent ChangeTool(SydaRa.Graphics.Drawable.DrawablePicture.PenStates.pen)
    End Sub

    Private Sub BtnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnUndo.Click
        RaiseEvent Undo()
    End Sub

    Private Sub BtnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        RaiseEvent Delete(Me, Nothing)
    End Sub

    Event Delete(ByVal Obj As Object, ByVal E As System.EventArgs)

    Event Undo()

    Event ChangeTool(ByVal PenState As SydaRa.Graphics.Drawable.DrawablePicture.PenStates)

    Private Sub BtnZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnZoom.Click
        RaiseEvent ChangeTool(SydaRa.Graphics.Drawable.DrawablePicture.PenStates.zoom)
    End Sub
End Class
