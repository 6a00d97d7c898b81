Namespace Trace

    ''' <summary>
    ''' Shows a listener's current trace, uploads it to the vendor's web service and clears it, and
    ''' hands back the user's "never notify" choice in NeverNotifyErrorLog.
    ''' </summary>
    Public Class UploadTraceForm
        Inherits System.Windows.Forms.Form

        Public NeverNotifyErrorLog As Boolean
        ''' <summary>
        ''' The log, a line an item. Mono takes minutes to lay out a megabyte of text in a multiline
        ''' TextBox, and a ListBox shows it at once.
        ''' </summary>
        Public LstTrace As New ListBox With {.HorizontalScrollbar = True, .IntegralHeight = False, .Location = New Point(8, 40), .Size = New Size(484, 300), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        Public LblMessage As New Label With {.Location = New Point(8, 8), .Size = New Size(484, 30)}
        Public WithEvents ChkNeverNotify As New CheckBox With {.Text = "Never notify me when the error log is full", .Location = New Point(8, 348), .Width = 300, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}
        Public WithEvents BtnUpload As New Button With {.Text = "Upload", .Location = New Point(336, 346), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        Public WithEvents BtnClose As New Button With {.Text = "Close", .Location = New Point(417, 346), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        Private Listener As BaseTraceListener
        Private LogIsFull As Boolean

        Public Sub New(ByVal Listener As BaseTraceListener, ByVal LogIsFull As Boolean, ByVal NeverNotifyErrorLog As Boolean)
            Me.Listener = Listener
            Me.LogIsFull = LogIsFull
            Me.NeverNotifyErrorLog = NeverNotifyErrorLog
            Me.Text = "Error log"
            Me.ClientSize = New Size(500, 380)
            Me.Controls.AddRange(New Control() {LblMessage, LstTrace, ChkNeverNotify, BtnUpload, BtnClose})
            Me.CancelButton = BtnClose
            If LogIsFull Then
                LblMessage.Text = "The error log is full. Please upload it so that the errors can be looked into."
            Else
                LblMessage.Text = "The error log so far:"
            End If
            ChkNeverNotify.Checked = NeverNotifyErrorLog
            ' The log is HTML, its lines ending in <br>, or in a line break that was written without one, such as Mono's bare line feed.
            LstTrace.Items.AddRange(Listener.GetCurrentTrace().Split(New String() {"<br>", vbNewLine, vbLf}, StringSplitOptions.None))
        End Sub

        Private Sub ChkNeverNotify_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkNeverNotify.CheckedChanged
            NeverNotifyErrorLog = ChkNeverNotify.Checked
        End Sub

        ''' <summary>
        ''' The log is cleared only once the service has taken it.
        ''' </summary>
        Private Sub BtnUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnUpload.Click
            Try
                Cursor.Current = Cursors.WaitCursor
                Dim Service As New SydaRa.Web.com.sydarasoftware.www.FENSAREXWebService
                Service.UploadTrace(Listener.GetCurrentTrace())
                Listener.ClearLog()
                LstTrace.Items.Clear()
                LblMessage.Text = "The error log has been uploaded. Thank you."
                BtnUpload.Enabled = False
            Catch ex As Exception
                LblMessage.Text = "The error log could not be uploaded: " & ex.Message
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' A full log that was shown is cleared on close, so it does not ask again at the next line.
        ''' </summary>
        Private Sub BtnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnClose.Click
            If LogIsFull Then Listener.ClearLog()
            Me.Close()
        End Sub

    End Class

End Namespace
