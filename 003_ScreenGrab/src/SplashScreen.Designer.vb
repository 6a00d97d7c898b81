Partial Class SplashScreen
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

    Friend WithEvents LblVersion As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LblMessage As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SplashScreen))
        Me.LblVersion = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.LblMessage = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'LblVersion
        '
        Me.LblVersion.BackColor = System.Drawing.Color.White
        Me.LblVersion.Location = New System.Drawing.Point(80, 72)
        Me.LblVersion.Name = "LblVersion"
        Me.LblVersion.Size = New System.Drawing.Size(168, 23)
        Me.LblVersion.TabIndex = 0
        Me.LblVersion.Text = "version"
        Me.LblVersion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Font = New System.Drawing.Font("Century Gothic", 7.25!)
        Me.Label1.Location = New System.Drawing.Point(328, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Copyright 2004"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LblMessage
        '
        Me.LblMessage.BackColor = System.Drawing.Color.White
        Me.LblMessage.Location = New System.Drawing.Point(24, 120)
        Me.LblMessage.Name = "LblMessage"
        Me.LblMessage.Size = New System.Drawing.Size(168, 23)
        Me.LblMessage.TabIndex = 3
        Me.LblMessage.Text = "Initialising..."
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.Font = New System.Drawing.Font("Century Gothic", 7.25!)
        Me.Label2.ForeColor = System.Drawing.Color.MediumBlue
        Me.Label2.Location = New System.Drawing.Point(288, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(144, 23)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "www.trayvendor.example"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'SplashScreen
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(448, 222)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LblMessage)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LblVersion)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SplashScreen"
        Me.Text = "SplashScreen"
        Me.ResumeLayout(False)

    End Sub

End Class
