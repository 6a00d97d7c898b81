Partial Public Class WelcomeForm
    Inherits BaseForm

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PBbr As System.Windows.Forms.PictureBox
    Friend WithEvents ChkHideDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents PBtr As System.Windows.Forms.PictureBox
    Friend WithEvents PBbl As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(WelcomeForm))
        Me.Label1 = New System.Windows.Forms.Label
        Me.PBbr = New System.Windows.Forms.PictureBox
        Me.ChkHideDisplay = New System.Windows.Forms.CheckBox
        Me.PBtr = New System.Windows.Forms.PictureBox
        Me.PBbl = New System.Windows.Forms.PictureBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(8, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(304, 60)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Screen Grabber is installed and ready for use.  Click the icon in the system tray" & _
        ", or use your Print Screen button on your keyboard to begin using Screen Grabber" & _
        ""
        '
        'PBbr
        '
        Me.PBbr.BackColor = System.Drawing.Color.Transparent
        Me.PBbr.Image = CType(resources.GetObject("PBbr.Image"), System.Drawing.Image)
        Me.PBbr.Location = New System.Drawing.Point(244, 8)
        Me.PBbr.Name = "PBbr"
        Me.PBbr.Size = New System.Drawing.Size(64, 64)
        Me.PBbr.TabIndex = 1
        Me.PBbr.TabStop = False
        '
        'ChkHideDisplay
        '
        Me.ChkHideDisplay.BackColor = System.Drawing.Color.Transparent
        Me.ChkHideDisplay.Location = New System.Drawing.Point(8, 136)
        Me.ChkHideDisplay.Name = "ChkHideDisplay"
        Me.ChkHideDisplay.Size = New System.Drawing.Size(292, 20)
        Me.ChkHideDisplay.TabIndex = 2
        Me.ChkHideDisplay.Text = "Do not display this message again"
        '
        'PBtr
        '
        Me.PBtr.BackColor = System.Drawing.Color.Transparent
        Me.PBtr.Image = CType(resources.GetObject("PBtr.Image"), System.Drawing.Image)
        Me.PBtr.Location = New System.Drawing.Point(244, 8)
        Me.PBtr.Name = "PBtr"
        Me.PBtr.Size = New System.Drawing.Size(64, 64)
        Me.PBtr.TabIndex = 3
        Me.PBtr.TabStop = False
        '
        'PBbl
        '
        Me.PBbl.BackColor = System.Drawing.Color.Transparent
        Me.PBbl.Image = CType(resources.GetObject("PBbl.Image"), System.Drawing.Image)
        Me.PBbl.Location = New System.Drawing.Point(244, 8)
        Me.PBbl.Name = "PBbl"
        Me.PBbl.Size = New System.Drawing.Size(64, 64)
        Me.PBbl.TabIndex = 4
        Me.PBbl.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Location = New System.Drawing.Point(4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(312, 160)
        Me.Panel1.TabIndex = 5
        '
        'WelcomeForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(320, 168)
        Me.Controls.Add(Me.ChkHideDisplay)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PBbl)
        Me.Controls.Add(Me.PBtr)
        Me.Controls.Add(Me.PBbr)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "WelcomeForm"
        Me.Text = "Fabrikam Screen Grabber"
        Me.ResumeLayout(False)

    End Sub

End Class
