Partial Class SettingsForm
    Inherits BaseForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ChkFullScreen As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents BtnOkay As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadCropTool As System.Windows.Forms.RadioButton
    Friend WithEvents RadCommentTool As System.Windows.Forms.RadioButton
    Friend WithEvents ChkNotifyErrorLog As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents RadPenTool As System.Windows.Forms.RadioButton
    Friend WithEvents BtnViewLog As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RadShiftAndPrintScreen As System.Windows.Forms.RadioButton
    Friend WithEvents RadPrintScreenOnly As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LblFont As System.Windows.Forms.Label
    Friend WithEvents BtnFont As System.Windows.Forms.Button
    Friend WithEvents ChkBorder As System.Windows.Forms.CheckBox
    Friend WithEvents PnlColor As System.Windows.Forms.Panel
    Friend WithEvents RadZoomTool As System.Windows.Forms.RadioButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SettingsForm))
        Me.Label1 = New System.Windows.Forms.Label
        Me.ChkFullScreen = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.RadPenTool = New System.Windows.Forms.RadioButton
        Me.RadCommentTool = New System.Windows.Forms.RadioButton
        Me.RadCropTool = New System.Windows.Forms.RadioButton
        Me.ChkNotifyErrorLog = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.RadShiftAndPrintScreen = New System.Windows.Forms.RadioButton
        Me.RadPrintScreenOnly = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.PnlColor = New System.Windows.Forms.Panel
        Me.ChkBorder = New System.Windows.Forms.CheckBox
        Me.BtnOkay = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.BtnViewLog = New System.Windows.Forms.LinkLabel
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.BtnFont = New System.Windows.Forms.Button
        Me.LblFont = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.RadZoomTool = New System.Windows.Forms.RadioButton
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Century Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(200, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "System Settings"
        '
        'ChkFullScreen
        '
        Me.ChkFullScreen.BackColor = System.Drawing.Color.Transparent
        Me.ChkFullScreen.Location = New System.Drawing.Point(16, 48)
        Me.ChkFullScreen.Name = "ChkFullScreen"
        Me.ChkFullScreen.Size = New System.Drawing.Size(216, 24)
        Me.ChkFullScreen.TabIndex = 2
        Me.ChkFullScreen.Text = "Show canvas in full screen"
        Me.ToolTip1.SetToolTip(Me.ChkFullScreen, "Allow the canvas to take over the entire screen - including your taskbar - or dis" & _
                "play as a normal window")
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.RadZoomTool)
        Me.GroupBox1.Controls.Add(Me.RadPenTool)
        Me.GroupBox1.Controls.Add(Me.RadCommentTool)
        Me.GroupBox1.Controls.Add(Me.RadCropTool)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 120)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 96)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Default tool on startup"
        Me.ToolTip1.SetToolTip(Me.GroupBox1, "Please select the tool which you would like the application to default to when st" & _
                "arting")
        '
        'RadPenTool
        '
        Me.RadPenTool.BackColor = System.Drawing.Color.Transparent
        Me.RadPenTool.Location = New System.Drawing.Point(96, 24)
        Me.RadPenTool.Name = "RadPenTool"
        Me.RadPenTool.Size = New System.Drawing.Size(96, 24)
        Me.RadPenTool.TabIndex = 2
        Me.RadPenTool.Text = "Pen"
        '
        'RadCommentTool
        '
        Me.RadCommentTool.BackColor = System.Drawing.Color.Transparent
        Me.RadCommentTool.Location = New System.Drawing.Point(8, 48)
        Me.RadCommentTool.Name = "RadCommentTool"
        Me.RadCommentTool.Size = New System.Drawing.Size(80, 24)
        Me.RadCommentTool.TabIndex = 1
        Me.RadCommentTool.Text = "Comment"
        '
        'RadCropTool
        '
        Me.RadCropTool.BackColor = System.Drawing.Color.Transparent
        Me.RadCropTool.Location = New System.Drawing.Point(8, 24)
        Me.RadCropTool.Name = "RadCropTool"
        Me.RadCropTool.Size = New System.Drawing.Size(80, 24)
        Me.RadCropTool.TabIndex = 0
        Me.RadCropTool.Text = "Crop"
        '
        'ChkNotifyErrorLog
        '
        Me.ChkNotifyErrorLog.BackColor = System.Drawing.Color.Transparent
        Me.ChkNotifyErrorLog.Location = New System.Drawing.Point(16, 72)
        Me.ChkNotifyErrorLog.Name = "ChkNotifyErrorLog"
        Me.ChkNotifyErrorLog.Size = New System.Drawing.Size(232, 24)
        Me.ChkNotifyErrorLog.TabIndex = 6
        Me.ChkNotifyErrorLog.Text = "Notify me when the error log is full"
        Me.ToolTip1.SetToolTip(Me.ChkNotifyErrorLog, "Prompt when the error log reaches its capacity")
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.RadShiftAndPrintScreen)
        Me.GroupBox2.Controls.Add(Me.RadPrintScreenOnly)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 224)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(368, 96)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Key combination"
        Me.ToolTip1.SetToolTip(Me.GroupBox2, "Please select the tool which you would like the application to default to when st" & _
                "arting")
        '
        'RadShiftAndPrintScreen
        '
        Me.RadShiftAndPrintScreen.BackColor = System.Drawing.Color.Transparent
        Me.RadShiftAndPrintScreen.Location = New System.Drawing.Point(8, 72)
        Me.RadShiftAndPrintScreen.Name = "RadShiftAndPrintScreen"
        Me.RadShiftAndPrintScreen.Size = New System.Drawing.Size(260, 24)
        Me.RadShiftAndPrintScreen.TabIndex = 2
        Me.RadShiftAndPrintScreen.Text = "The Print Screen key and the Shift key"
        '
        'RadPrintScreenOnly
        '
        Me.RadPrintScreenOnly.BackColor = System.Drawing.Color.Transparent
        Me.RadPrintScreenOnly.Location = New System.Drawing.Point(8, 48)
        Me.RadPrintScreenOnly.Name = "RadPrintScreenOnly"
        Me.RadPrintScreenOnly.Size = New System.Drawing.Size(176, 24)
        Me.RadPrintScreenOnly.TabIndex = 1
        Me.RadPrintScreenOnly.Text = "The Print Screen (PrtSc) key"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(244, 32)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Activate Screen Grabber when I press..."
        '
        'PnlColor
        '
        Me.PnlColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlColor.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PnlColor.Location = New System.Drawing.Point(216, 56)
        Me.PnlColor.Name = "PnlColor"
        Me.PnlColor.Size = New System.Drawing.Size(32, 24)
        Me.PnlColor.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.PnlColor, "Click to change border color")
        '
        'ChkBorder
        '
        Me.ChkBorder.BackColor = System.Drawing.Color.Transparent
        Me.ChkBorder.Location = New System.Drawing.Point(8, 56)
        Me.ChkBorder.Name = "ChkBorder"
        Me.ChkBorder.Size = New System.Drawing.Size(200, 24)
        Me.ChkBorder.TabIndex = 5
        Me.ChkBorder.Text = "Draw border around final image"
        Me.ToolTip1.SetToolTip(Me.ChkBorder, "Show a border around your final image")
        '
        'BtnOkay
        '
        Me.BtnOkay.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnOkay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnOkay.Location = New System.Drawing.Point(224, 430)
        Me.BtnOkay.Name = "BtnOkay"
        Me.BtnOkay.TabIndex = 3
        Me.BtnOkay.Text = "OK"
        '
        'BtnCancel
        '
        Me.BtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnCancel.Location = New System.Drawing.Point(304, 430)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.TabIndex = 4
        Me.BtnCancel.Text = "Cancel"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(224, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(162, 208)
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'BtnViewLog
        '
        Me.BtnViewLog.Location = New System.Drawing.Point(80, 96)
        Me.BtnViewLog.Name = "BtnViewLog"
        Me.BtnViewLog.Size = New System.Drawing.Size(128, 23)
        Me.BtnViewLog.TabIndex = 8
        Me.BtnViewLog.TabStop = True
        Me.BtnViewLog.Text = "View Current Log"
        Me.BtnViewLog.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.ChkBorder)
        Me.GroupBox3.Controls.Add(Me.PnlColor)
        Me.GroupBox3.Controls.Add(Me.BtnFont)
        Me.GroupBox3.Controls.Add(Me.LblFont)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Location = New System.Drawing.Point(16, 328)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(358, 88)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Display"
        '
        'BtnFont
        '
        Me.BtnFont.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnFont.Location = New System.Drawing.Point(326, 26)
        Me.BtnFont.Name = "BtnFont"
        Me.BtnFont.Size = New System.Drawing.Size(24, 23)
        Me.BtnFont.TabIndex = 2
        Me.BtnFont.Text = "..."
        '
        'LblFont
        '
        Me.LblFont.Location = New System.Drawing.Point(64, 24)
        Me.LblFont.Name = "LblFont"
        Me.LblFont.Size = New System.Drawing.Size(264, 32)
        Me.LblFont.TabIndex = 1
        Me.LblFont.Text = "Font"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 23)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Font"
        '
        'RadZoomTool
        '
        Me.RadZoomTool.BackColor = System.Drawing.Color.Transparent
        Me.RadZoomTool.Location = New System.Drawing.Point(96, 48)
        Me.RadZoomTool.Name = "RadZoomTool"
        Me.RadZoomTool.Size = New System.Drawing.Size(96, 24)
        Me.RadZoomTool.TabIndex = 3
        Me.RadZoomTool.Text = "Magnify"
        '
        'SettingsForm
        '
        Me.AcceptButton = Me.BtnOkay
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(384, 460)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.BtnViewLog)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.ChkNotifyErrorLog)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOkay)
        Me.Controls.Add(Me.ChkFullScreen)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SettingsForm"
        Me.Text = "Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
