Partial Class Canvas2
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        IsRunning = False
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            For Each m As MenuItem In New ArrayList(CMSelectedItem.MenuItems)
                If Not m Is Nothing Then
                    m.Dispose()
                    m = Nothing
                End If
            Next

            For Each m As MenuItem In New ArrayList(CMToolbox.MenuItems)
                If Not m Is Nothing Then
                    m.Dispose()
                    m = Nothing
                End If
            Next

            If Not Me.Undo Is Nothing Then
                Me.Undo.Dispose()
                Me.Undo = Nothing
            End If
            If Not Me.FrmToolbox Is Nothing Then
                Me.RemoveOwnedForm(Me.FrmToolbox)
                Me.FrmToolbox.Dispose()
            End If
            If Not Me.Pic Is Nothing Then
                Me.Pic.Dispose()
                Me.Pic = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents PBCanvas As System.Windows.Forms.PictureBox
    Friend WithEvents CMToolbox As System.Windows.Forms.ContextMenu
    Friend WithEvents MIDelete As System.Windows.Forms.MenuItem
    Friend WithEvents MIDraw As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MIFinish As System.Windows.Forms.MenuItem
    Friend WithEvents MIUndo As System.Windows.Forms.MenuItem
    Friend WithEvents MISpacer1 As System.Windows.Forms.MenuItem
    Friend WithEvents MIFullScreen As System.Windows.Forms.MenuItem
    Friend WithEvents MIPen As System.Windows.Forms.MenuItem
    Friend WithEvents MISaveToFile As System.Windows.Forms.MenuItem
    Friend WithEvents MIBringToFront As System.Windows.Forms.MenuItem
    Friend WithEvents MISendToBack As System.Windows.Forms.MenuItem
    Friend WithEvents MISpacer2 As System.Windows.Forms.MenuItem
    Friend WithEvents MIExit As System.Windows.Forms.MenuItem
    Friend WithEvents MIReloadScreenshot As System.Windows.Forms.MenuItem
    Friend WithEvents EditNotification1 As EditNotification
    Friend WithEvents MIBreakSpecialised As System.Windows.Forms.MenuItem
    Friend WithEvents MIAddArrow As System.Windows.Forms.MenuItem
    Friend WithEvents MIRemoveArrow As System.Windows.Forms.MenuItem
    Friend WithEvents MICommentTypeArrow As System.Windows.Forms.MenuItem
    Friend WithEvents MICommentTypeSpeechBubble As System.Windows.Forms.MenuItem
    Friend WithEvents MIChangeCommentStyle As System.Windows.Forms.MenuItem
    Friend WithEvents MICropSelection As System.Windows.Forms.MenuItem
    Friend WithEvents MIBlurSelection As System.Windows.Forms.MenuItem
    Friend WithEvents MIViewToolbox As System.Windows.Forms.MenuItem
    Friend WithEvents CMSelectedItem As System.Windows.Forms.ContextMenu
    Friend WithEvents MIEditSelectedItem As System.Windows.Forms.MenuItem
    Friend WithEvents MIMarquee As System.Windows.Forms.MenuItem
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents MIZoom As System.Windows.Forms.MenuItem
    Friend WithEvents MIZoomLevel As System.Windows.Forms.MenuItem
    Friend WithEvents MIZoom150 As System.Windows.Forms.MenuItem
    Friend WithEvents MiZoom200 As System.Windows.Forms.MenuItem
    Friend WithEvents MiZoom300 As System.Windows.Forms.MenuItem
    Friend WithEvents MiZoom500 As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim Resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Canvas2))
        Me.PBCanvas = New System.Windows.Forms.PictureBox
        Me.CMToolbox = New System.Windows.Forms.ContextMenu
        Me.MIMarquee = New System.Windows.Forms.MenuItem
        Me.MIDraw = New System.Windows.Forms.MenuItem
        Me.MIPen = New System.Windows.Forms.MenuItem
        Me.MIZoom = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MIUndo = New System.Windows.Forms.MenuItem
        Me.MIFullScreen = New System.Windows.Forms.MenuItem
        Me.MIReloadScreenshot = New System.Windows.Forms.MenuItem
        Me.MISpacer2 = New System.Windows.Forms.MenuItem
        Me.MIEditSelectedItem = New System.Windows.Forms.MenuItem
        Me.MIViewToolbox = New System.Windows.Forms.MenuItem
        Me.MISpacer1 = New System.Windows.Forms.MenuItem
        Me.MIFinish = New System.Windows.Forms.MenuItem
        Me.MISaveToFile = New System.Windows.Forms.MenuItem
        Me.MIExit = New System.Windows.Forms.MenuItem
        Me.MIDelete = New System.Windows.Forms.MenuItem
        Me.MIBringToFront = New System.Windows.Forms.MenuItem
        Me.MISendToBack = New System.Windows.Forms.MenuItem
        Me.MIBreakSpecialised = New System.Windows.Forms.MenuItem
        Me.MIAddArrow = New System.Windows.Forms.MenuItem
        Me.MIRemoveArrow = New System.Windows.Forms.MenuItem
        Me.MIChangeCommentStyle = New System.Windows.Forms.MenuItem
        Me.MICommentTypeArrow = New System.Windows.Forms.MenuItem
        Me.MICommentTypeSpeechBubble = New System.Windows.Forms.MenuItem
        Me.MICropSelection = New System.Windows.Forms.MenuItem
        Me.MIBlurSelection = New System.Windows.Forms.MenuItem
        Me.EditNotification1 = New ScreenGrab.EditNotification
        Me.CMSelectedItem = New System.Windows.Forms.ContextMenu
        Me.MIZoomLevel = New System.Windows.Forms.MenuItem
        Me.MIZoom150 = New System.Windows.Forms.MenuItem
        Me.MiZoom200 = New System.Windows.Forms.MenuItem
        Me.MiZoom300 = New System.Windows.Forms.MenuItem
        Me.MiZoom500 = New System.Windows.Forms.MenuItem
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.SuspendLayout()
        '
        'PBCanvas
        '
        Me.PBCanvas.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.PBCanvas.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PBCanvas.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PBCanvas.ContextMenu = Me.CMToolbox
        Me.PBCanvas.Location = New System.Drawing.Point(0, 0)
        Me.PBCanvas.Name = "PBCanvas"
        Me.PBCanvas.Size = New System.Drawing.Size(416, 400)
        Me.PBCanvas.TabIndex = 1
        Me.PBCanvas.TabStop = False
        '
        'CMToolbox
        '
        Me.CMToolbox.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MIMarquee, Me.MIDraw, Me.MIPen, Me.MIZoom, Me.MenuItem1, Me.MIUndo, Me.MIFullScreen, Me.MIReloadScreenshot, Me.MISpacer2, Me.MIEditSelectedItem, Me.MIViewToolbox, Me.MISpacer1, Me.MIFinish, Me.MISaveToFile, Me.MIExit})
        '
        'MIMarquee
        '
        Me.MIMarquee.Index = 0
        Me.MIMarquee.Text = "Select / &Marquee Tool"
        '
        'MIDraw
        '
        Me.MIDraw.Index = 1
        Me.MIDraw.Text = "C&omment Tool"
        '
        'MIPen
        '
        Me.MIPen.Index = 2
        Me.MIPen.Text = "&Pen Tool"
        '
        'MIZoom
        '
        Me.MIZoom.Index = 3
        Me.MIZoom.Text = "&Magnify Tool"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 4
        Me.MenuItem1.Text = "-"
        '
        'MIUndo
        '
        Me.MIUndo.Index = 5
        Me.MIUndo.Text = "&Undo"
        '
        'MIFullScreen
        '
        Me.MIFullScreen.Index = 6
        Me.MIFullScreen.Text = "Full S&creen Mode"
        '
        'MIReloadScreenshot
        '
        Me.MIReloadScreenshot.Index = 7
        Me.MIReloadScreenshot.Text = "&Reload original screenshot"
        '
        'MISpacer2
        '
        Me.MISpacer2.Index = 8
        Me.MISpacer2.Text = "-"
        '
        'MIEditSelectedItem
        '
        Me.MIEditSelectedItem.Index = 9
        Me.MIEditSelectedItem.Text = "&Edit selected item"
        '
        'MIViewToolbox
        '
        Me.MIViewToolbox.Index = 10
        Me.MIViewToolbox.Text = "View &Toolbox"
        '
        'MISpacer1
        '
        Me.MISpacer1.Index = 11
        Me.MISpacer1.Text = "-"
        '
        'MIFinish
        '
        Me.MIFinish.Index = 12
        Me.MIFinish.Text = "Exit and copy to c&lipboard"
        '
        'MISaveToFile
        '
        Me.MISaveToFile.Index = 13
        Me.MISaveToFile.Text = "Exit and &save to file"
        '
        'MIExit
        '
        Me.MIExit.Index = 14
        Me.MIExit.Text = "E&xit"
        '
        'MIDelete
        '
        Me.MIDelete.Index = 0
        Me.MIDelete.Text = "&Delete"
        '
        'MIBringToFront
        '
        Me.MIBringToFront.Index = 1
        Me.MIBringToFront.Text = "Bring to &Front"
        '
        'MISendToBack
        '
        Me.MISendToBack.Index = 2
        Me.MISendToBack.Text = "Send to &Back"
        '
        'MIBreakSpecialised
        '
        Me.MIBreakSpecialised.Index = 3
        Me.MIBreakSpecialised.Text = "-"
        '
        'MIAddArrow
        '
        Me.MIAddArrow.Index = 4
        Me.MIAddArrow.Text = "Add Point"
        '
        'MIRemoveArrow
        '
        Me.MIRemoveArrow.Index = 5
        Me.MIRemoveArrow.Text = "Remove Point"
        '
        'MIChangeCommentStyle
        '
        Me.MIChangeCommentStyle.Index = 6
        Me.MIChangeCommentStyle.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MICommentTypeArrow, Me.MICommentTypeSpeechBubble})
        Me.MIChangeCommentStyle.Text = "Comment Style"
        '
        'MICommentTypeArrow
        '
        Me.MICommentTypeArrow.Index = 0
        Me.MICommentTypeArrow.Text = "Arrow"
        '
        'MICommentTypeSpeechBubble
        '
        Me.MICommentTypeSpeechBubble.Index = 1
        Me.MICommentTypeSpeechBubble.Text = "Speech Bubble"
        '
        'MICropSelection
        '
        Me.MICropSelection.Index = 7
        Me.MICropSelection.Text = "Crop selected area"
        '
        'MIBlurSelection
        '
        Me.MIBlurSelection.Index = 8
        Me.MIBlurSelection.Text = "Blur selected area"
        '
        'EditNotification1
        '
        Me.EditNotification1.BackColor = System.Drawing.Color.Transparent
        Me.EditNotification1.Font = New System.Drawing.Font("Century Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EditNotification1.Location = New System.Drawing.Point(8, 8)
        Me.EditNotification1.Name = "EditNotification1"
        Me.EditNotification1.Size = New System.Drawing.Size(336, 32)
        Me.EditNotification1.TabIndex = 2
        '
        'CMSelectedItem
        '
        Me.CMSelectedItem.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MIDelete, Me.MIBringToFront, Me.MISendToBack, Me.MIBreakSpecialised, Me.MIAddArrow, Me.MIRemoveArrow, Me.MIChangeCommentStyle, Me.MICropSelection, Me.MIBlurSelection, Me.MIZoomLevel})
        '
        'MIZoomLevel
        '
        Me.MIZoomLevel.Index = 9
        Me.MIZoomLevel.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MIZoom150, Me.MiZoom200, Me.MiZoom300, Me.MiZoom500})
        Me.MIZoomLevel.Text = "Zoom"
        '
        'MIZoom150
        '
        Me.MIZoom150.Index = 0
        Me.MIZoom150.Text = "150%"
        '
        'MiZoom200
        '
        Me.MiZoom200.Index = 1
        Me.MiZoom200.Text = "200%"
        '
        'MiZoom300
        '
        Me.MiZoom300.Index = 2
        Me.MiZoom300.Text = "300%"
        '
        'MiZoom500
        '
        Me.MiZoom500.Index = 3
        Me.MiZoom500.Text = "500%"
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VScrollBar1.Location = New System.Drawing.Point(415, 0)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 400)
        Me.VScrollBar1.TabIndex = 3
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 404)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(416, 17)
        Me.HScrollBar1.TabIndex = 4
        '
        'Canvas2
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(432, 420)
        Me.Controls.Add(Me.HScrollBar1)
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.EditNotification1)
        Me.Controls.Add(Me.PBCanvas)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(Resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Canvas2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "  SydaRa Screen Grabber"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
