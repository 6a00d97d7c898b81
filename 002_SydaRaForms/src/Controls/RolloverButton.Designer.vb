Namespace Controls
Partial Class RolloverButton

    'RolloverButton overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            Try
                If Not CurrentPen Is Nothing Then
                    CurrentPen.Dispose()
                End If
                If Not OffPen Is Nothing Then
                    OffPen.Dispose()
                End If
                If Not OnPen Is Nothing Then
                    OnPen.Dispose()
                End If
                If Not CurrentBrush Is Nothing Then
                    CurrentBrush.Dispose()
                End If
                If Not BGBrush Is Nothing Then
                    BGBrush.Dispose()
                End If
                If Not BGBrushOver Is Nothing Then
                    BGBrushOver.Dispose()
                End If
                If Not TextBrush Is Nothing Then
                    TextBrush.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
End Namespace
