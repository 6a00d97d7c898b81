Partial Public Class ToolboxForm
    Inherits System.Windows.Forms.Form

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

    Friend WithEvents BtnMarquee As SydaRa.Forms.Controls.RolloverButton
    Friend WithEvents BtnComment As SydaRa.Forms.Controls.RolloverButton
    Friend WithEvents BtnPen As SydaRa.Forms.Controls.RolloverButton
    Friend WithEvents BtnUndo As SydaRa.Forms.Controls.RolloverButton
    Friend WithEvents BtnDelete As SydaRa.Forms.Controls.RolloverButton
    Friend WithEvents BtnZoom As SydaRa.Forms.Controls.RolloverButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ToolboxForm))
        Me.BtnMarquee = New SydaRa.Forms.Controls.RolloverButton
        Me.BtnComment = New SydaRa.Forms.Controls.RolloverButton
        Me.BtnPen = New SydaRa.Forms.Controls.RolloverButton
        Me.BtnUndo = New SydaRa.Forms.Controls.RolloverButton
        Me.BtnDelete = New SydaRa.Forms.Controls.RolloverButton
        Me.BtnZoom = New SydaRa.Forms.Controls.RolloverButton
        Me.SuspendLayout()
        '
        'BtnMarquee
        '
        Me.BtnMarquee.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnMarquee.Image = CType(resources.GetObject("BtnMarquee.Image"), System.Drawing.Image)
        Me.BtnMarquee.Location = New System.Drawing.Point(8, 8)
        Me.BtnMarquee.Name = "BtnMarquee"
        Me.BtnMarquee.Size = New System.Drawing.Size(60, 60)
        Me.BtnMarquee.TabIndex = 0
        Me.BtnMarquee.Text = "ToolBarButton1"
        '
        'BtnComment
        '
        Me.BtnComment.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnComment.Image = CType(resources.GetObject("BtnComment.Image"), System.Drawing.Image)
        Me.BtnComment.Location = New System.Drawing.Point(8, 76)
        Me.BtnComment.Name = "BtnComment"
        Me.BtnComment.Size = New System.Drawing.Size(60, 60)
        Me.BtnComment.TabIndex = 1
        Me.BtnComment.Text = "ToolBarButton1"
        '
        'BtnPen
        '
        Me.BtnPen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnPen.Image = CType(resources.GetObject("BtnPen.Image"), System.Drawing.Image)
        Me.BtnPen.Location = New System.Drawing.Point(7, 144)
        Me.BtnPen.Name = "BtnPen"
        Me.BtnPen.Size = New System.Drawing.Size(60, 60)
        Me.BtnPen.TabIndex = 2
        Me.BtnPen.Text = "ToolBarButton1"
        '
        'BtnUndo
        '
        Me.BtnUndo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnUndo.Image = CType(resources.GetObject("BtnUndo.Image"), System.Drawing.Image)
        Me.BtnUndo.Location = New System.Drawing.Point(7, 312)
        Me.BtnUndo.Name = "BtnUndo"
        Me.BtnUndo.Size = New System.Drawing.Size(60, 60)
        Me.BtnUndo.TabIndex = 3
        Me.BtnUndo.Text = "ToolBarButton1"
        '
        'BtnDelete
        '
        Me.BtnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnDelete.Image = CType(resources.GetObject("BtnDelete.Image"), System.Drawing.Image)
        Me.BtnDelete.Location = New System.Drawing.Point(8, 380)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(60, 60)
        Me.BtnDelete.TabIndex = 4
        Me.BtnDelete.Text = "ToolBarButton1"
        '
        'BtnZoom
        '
        Me.BtnZoom.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnZoom.Image = CType(resources.GetObject("BtnZoom.Image"), System.Drawing.Image)
        Me.BtnZoom.Location = New System.Drawing.Point(7, 212)
        Me.BtnZoom.Name = "BtnZoom"
        Me.BtnZoom.Size = New System.Drawing.Size(60, 60)
        Me.BtnZoom.TabIndex = 5
        Me.BtnZoom.Text = "ToolBarButton1"
        '
        'ToolboxForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(74, 450)
        Me.Controls.Add(Me.BtnZoom)
        Me.Controls.Add(Me.BtnDelete)
        Me.Controls.Add(Me.BtnUndo)
        Me.Controls.Add(Me.BtnPen)
        Me.Controls.Add(Me.BtnComment)
        Me.Controls.Add(Me.BtnMarquee)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ToolboxForm"
        Me.ShowInTaskbar = False
        Me.Text = "Toolbox"
        Me.ResumeLayout(False)

    End Sub

End Class
