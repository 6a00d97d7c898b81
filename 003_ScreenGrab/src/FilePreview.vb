Imports System.Xml

''' <summary>
''' One saved .fensarex document in the Load form: a thumbnail of its picture and when it was
''' saved. A click raises SelectItem and a double-click ItemDoubleClicked.
''' </summary>
Public Class FilePreview
    Inherits System.Windows.Forms.UserControl

    Public FileName As String = ""
    Public DataSource As XmlDocument
    Public IsSelected As Boolean
    Private Thumbnail As Image
    Private WhenSaved As String = ""

    Public Event SelectItem(ByVal Item As FilePreview)
    Public Event ItemDoubleClicked(ByVal Item As FilePreview)

    Public Sub New()
        MyBase.New()
        Me.Size = New Size(160, 150)
        Me.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
    End Sub

    ''' <summary>
    ''' Reads the document as Canvas2.SaveToDisk writes it.
    ''' </summary>
    Public Sub BindData(ByVal Doc As XmlDocument)
        DataSource = Doc
        WhenSaved = Doc.SelectSingleNode("screenshot/metadata/@whensaved").Value
        Dim El As XmlElement = CType(Doc.SelectSingleNode("screenshot/DrawablePicture"), XmlElement)
        Dim Pic As SydaRa.Graphics.Drawable.DrawablePicture = CType(SydaRa.Objects.Serialization.Deserialize(El, GetType(SydaRa.Graphics.Drawable.DrawablePicture)), SydaRa.Graphics.Drawable.DrawablePicture)
        Thumbnail = Pic.GenerateThumbnail(Me.Width - 10, Me.Height - 30)
        Pic.Dispose()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If IsSelected Then
            e.Graphics.FillRectangle(SystemBrushes.Highlight, Me.ClientRectangle)
        End If
        If Not Thumbnail Is Nothing Then
            e.Graphics.DrawImage(Thumbnail, (Me.Width - Thumbnail.Width) \ 2, 5 + (Me.Height - 30 - Thumbnail.Height) \ 2, Thumbnail.Width, Thumbnail.Height)
        End If
        Dim SF As New StringFormat With {.Alignment = StringAlignment.Center}
        Dim TextBrush As Brush = If(IsSelected, SystemBrushes.HighlightText, Brushes.Black)
        e.Graphics.DrawString(WhenSaved, Me.Font, TextBrush, New RectangleF(0, Me.Height - 22, Me.Width, 20), SF)
        SF.Dispose()
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        RaiseEvent SelectItem(Me)
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)
        RaiseEvent ItemDoubleClicked(Me)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not Thumbnail Is Nothing Then Thumbnail.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
