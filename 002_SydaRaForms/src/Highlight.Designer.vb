Partial Class Highlight

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            Try
                If Not HighlightBrush Is Nothing Then
                    HighlightBrush.Dispose()
                End If

                If Not TextAreaBrush Is Nothing Then
                    TextAreaBrush.Dispose()
                End If
                If Not HighlightPath Is Nothing Then HighlightPath.Dispose()
                If Not TextAreaPath Is Nothing Then TextAreaPath.Dispose()
                If Not BorderPen Is Nothing Then BorderPen.Dispose()
                If Not TextBrush Is Nothing Then TextBrush.Dispose()
                If Not Me.Region Is Nothing Then Me.Region.Dispose()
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
    Friend WithEvents CMMain As System.Windows.Forms.ContextMenu
    Friend WithEvents MIHideTips As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Highlight))
        Me.CMMain = New System.Windows.Forms.ContextMenu()
        Me.MIHideTips = New System.Windows.Forms.MenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        '
        'CMMain
        '
        Me.CMMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MIHideTips})
        '
        'MIHideTips
        '
        Me.MIHideTips.Index = 0
        Me.MIHideTips.Text = "Stop showing me these tips"
        '
        'Highlight
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.BackColor = System.Drawing.Color.Gold
        Me.ClientSize = New System.Drawing.Size(312, 168)
        Me.ContextMenu = Me.CMMain
        Me.ControlBox = False
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Highlight"
        Me.Opacity = 0.95
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Highlight"

    End Sub

End Class
