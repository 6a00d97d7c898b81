Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Xml
Imports SydaRa.Comparers


Partial Public Class LoadScreenshotForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
        ' KeyPreview lets the form see Delete and Backspace even while a child preview has focus.
        KeyPreview = True
        ' Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' This is raised with the chosen preview's XML just before the form closes.
    ''' </summary>
    Public Event LoadPicture(ByVal XML As XmlDocument)
    Private SelectedItem As FilePreview

    Private Sub LoadScreenshotForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BindData()
    End Sub

    ''' <summary>
    ''' This reads every .fensarex file in the save directory and sorts them with the date comparer
    ''' in descending order. It then lays out one preview per file in rows and selects the first. It
    ''' runs on load and again after each delete.
    ''' </summary>
    Private Sub BindData()
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim di As New System.IO.DirectoryInfo(Main.GetFileSaveDirectory())
            Dim x As Integer = 0
            Dim y As Integer = 0

            'transfer all the incoming files to an arraylist so that
            'we can easily sort them by date
            Dim Files As New ArrayList
            ' A missing or unreadable directory throws here, and the outer Catch only traces it.
            For Each FI As System.IO.FileInfo In di.GetFiles("*.fensarex")
                Files.Add(FI)
            Next
            ' The previews of an earlier binding are disposed, which also takes them off the panel.
            Do While PnlFiles.Controls.Count > 0 : PnlFiles.Controls(0).Dispose() : Loop

            ' Invalidate makes the panel repaint, so PnlFiles_Paint shows the no-screenshots
            ' message.
            If Files.Count = 0 Then
                BtnOkay.Enabled = False
                PnlFiles.Controls.Clear()
                SelectedItem = Nothing
                PnlFiles.Invalidate()
            Else

                Dim FIDC As New FileInfoByDateComparer
                FIDC.SortOrder = SortOrder.Descending
                Files.Sort(FIDC)

                PnlFiles.Controls.Clear()

                For Each FI As System.IO.FileInfo In Files

                    ' Each file has its own Try, so a file that fails to parse as XML is traced
                    ' and skipped while the rest still load.
                    Try
                        Dim xml As New Xml.XmlDocument
                        xml.Load(FI.FullName)

                        Dim fp As New FilePreview
                        fp.FileName = FI.FullName
                        fp.BindData(xml)

                        fp.Left = x
                        fp.Top = y
                        AddHandler fp.ItemDoubleClicked, AddressOf OnFilePreviewDoubleClick
                        AddHandler fp.SelectItem, AddressOf OnSelectItem
                        PnlFiles.Controls.Add(fp)

                        x += fp.Width
                        ' This wraps to a new row once the next preview would pass the panel edge.
                        ' With a 500 px panel and 120 px previews, x goes 120, 240, 360, then 480
                        ' > 380, so four fit per row.
                        If x > PnlFiles.Width - fp.Width Then
                            y += fp.Height
                            x = 0
                        End If

                    Catch ex As Exception
                        Trace.WriteLine("Could not load xml: " & ex.ToString)
                    End Try
                Next

                ' The first control is the first file after the descending sort. If every file
                ' failed to load, nothing is selected and OK is disabled.
                If PnlFiles.Controls.Count > 0 Then
                    OnSelectItem(CType(PnlFiles.Controls(0), FilePreview))
                Else
                    SelectedItem = Nothing
                    BtnOkay.Enabled = False
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine("Could not list the saved screenshots: " & ex.ToString)
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try

    End Sub

    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Delete, Keys.Back
                If Not SelectedItem Is Nothing Then
                    ' The position is kept before rebinding. After the delete, the preview that
                    ' slides into the same slot is selected; if the last one was deleted, the
                    ' first one selected by BindData stays selected.
                    Dim Index As Integer = PnlFiles.Controls.IndexOf(SelectedItem)

                    If MsgBox("Are you sure you wish to delete this image?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        Try
                            Dim FI As New IO.FileInfo(SelectedItem.FileName)
                            FI.Delete()
                            BindData()

                            If PnlFiles.Controls.Count > Index Then
                                OnSelectItem(CType(PnlFiles.Controls(Index), FilePreview))
                            End If
                        Catch ex As Exception
                            MsgBox("Your file could not be deleted: " & ex.Message)
                        End Try
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Exactly one preview is marked selected, and each one is repainted so the old highlight
    ''' clears.
    ''' </summary>
    Private Sub OnSelectItem(ByVal Item As FilePreview)
        SelectedItem = Item

        For Each FP As FilePreview In PnlFiles.Controls
            FP.IsSelected = (FP Is Item)
            FP.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' The XML sent is that of SelectedItem, not of the FP argument.
    ''' </summary>
    Private Sub OnFilePreviewDoubleClick(ByVal FP As FilePreview)
        RaiseEvent LoadPicture(SelectedItem.DataSource)
        Me.Close()
    End Sub

    Private Sub BtnOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOkay.Click
        RaiseEvent LoadPicture(SelectedItem.DataSource)
        Me.Close()
    End Sub

    Private Sub PnlFiles_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PnlFiles.Paint
        Try
            Dim lgb As New Drawing2D.LinearGradientBrush(PnlFiles.ClientRectangle, Color.White, Color.Gainsboro, Drawing2D.LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(lgb, PnlFiles.ClientRectangle)
            lgb.Dispose()

            ' This message appears only when the panel holds no previews, as after BindData's
            ' empty case.
            If PnlFiles.Controls.Count = 0 Then
                Dim txt As String = "You do not have any previously created screenshots.  Use the Print Screen button on your keyboard, or 'Grab Screen' from your System Tray to create your first screenshot"
                Dim fnt As System.Drawing.Font = Me.Font
                Dim clr As New SolidBrush(Color.Black)
                Dim sf As New StringFormat
                sf.Alignment = StringAlignment.Center
                e.Graphics.DrawString(txt, fnt, clr, New RectangleF(0, 150, PnlFiles.Width, 400), sf)
                clr.Dispose()
            End If
        Catch ex As Exception
            Trace.WriteLine("Could not paint file panel: " & ex.ToString)
        End Try

    End Sub
End Class
