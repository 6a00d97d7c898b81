' Runs an editor that covers the whole virtual screen and sits over a captured screenshot.
' LoadCanvas wraps the image as the first drawable of a DrawablePicture, one that can't be
' selected; mouse, keyboard, toolbox and menu events then add, move, resize and edit comments,
' marquees, pen strokes and zooms on top of it. The PenState setter stores the current tool and
' swaps the cursor. A left press saves a snapshot into UndoRedo and attaches drag handlers, and
' the release detaches them and finishes the drawable. InitialiseCanvas must run before
' LoadCanvas, because it sizes the canvas and creates the undo store. Finishing renders the
' picture to the clipboard or to an image file, and every close writes a .fensarex XML file.
Imports SydaRa.Conversion
Imports SydaRa.Forms
Imports SydaRa.Comparers
Imports SydaRa.Graphics.Drawable
Imports SydaRa.Graphics.Serializable
Imports SydaRa.Objects

Partial Public Class Canvas2
    Inherits System.Windows.Forms.Form

#Region " Properties "

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses for the toolbox's Delete, ChangeTool and Undo
    ''' events work. It is created once, in InitialiseCanvas.
    ''' </summary>
    Private WithEvents FrmToolbox As ToolboxForm
    ''' <summary>
    ''' The tool starts as comment, and UpdateSettings replaces it with the stored default tool when
    ''' that setting is present.
    ''' </summary>
    Private _PenState As DrawablePicture.PenStates = DrawablePicture.PenStates.comment
    ''' <summary>
    ''' By the convention of LoadCanvas and ReloadOriginalScreenshot, Drawables(0) is the
    ''' screenshot. RunAction, MagnifyScreenshotThread and the Send to Back rule all read that index
    ''' as the base image.
    ''' </summary>
    Public Pic As DrawablePicture
    ''' <summary>
    ''' Stays Nothing until InitialiseCanvas runs. SaveState and RevertState catch the resulting
    ''' exception, and the toolbox menu checks for Nothing before reading Stack.
    ''' </summary>
    Private Undo As UndoRedo
    Private IsRunning As Boolean
    ''' <summary>
    ''' A clone of the screenshot taken in LoadCanvas. Later crops and blurs replace the base
    ''' drawable's bitmap but never this copy, so ReloadOriginalScreenshot and SaveToDisk can always
    ''' reach the unedited capture.
    ''' </summary>
    Public OriginalImage As Image
    ''' <summary>
    ''' Used for every new comment in PBCanvas_MouseDown. It is read from settings in UpdateSettings
    ''' and overwritten whenever the user picks a comment style.
    ''' </summary>
    Private DefaultCommentType As DrawableComment.CommentTypes = DrawableComment.CommentTypes.Arrow
    ''' <summary>
    ''' Decides whether RunAction crops or blurs, through the marquee's SelectionType. New marquees
    ''' copy it, and the crop and blur menu items both update and persist it.
    ''' </summary>
    Private DefaultSelectionType As DrawableMarquee.SelectionTypes = DrawableMarquee.SelectionTypes.crop

    ''' <summary>
    ''' Assigning the value the property already holds is not a no-op: the setter runs again and
    ''' reloads the tool's cursor. SetCursor and InitialiseCanvas rely on this to restore the tool
    ''' cursor.
    ''' </summary>
    Private Property PenState() As DrawablePicture.PenStates
        Get
            Return Me._PenState
        End Get
        Set(ByVal Value As DrawablePicture.PenStates)
            Me._PenState = Value
            ' Each tool's cursor is loaded by resource name from this assembly. Any other
            ' PenStates value falls back to the default arrow.
            Select Case Value
                Case DrawablePicture.PenStates.pen
                    Me.PBCanvas.Cursor = SydaRa.Forms.Library.LoadCursor(Me.GetType.Assembly, "pen.cur")
                Case DrawablePicture.PenStates.marquee
                    Me.PBCanvas.Cursor = SydaRa.Forms.Library.LoadCursor(Me.GetType.Assembly, "cross.cur")
                Case DrawablePicture.PenStates.comment
                    Me.PBCanvas.Cursor = SydaRa.Forms.Library.LoadCursor(Me.GetType.Assembly, "text2.cur")
                Case DrawablePicture.PenStates.zoom
                    Me.PBCanvas.Cursor = SydaRa.Forms.Library.LoadCursor(Me.GetType.Assembly, "magnify.cur")
                Case Else
                    Me.PBCanvas.Cursor = Cursors.Default
            End Select
        End Set
    End Property

#End Region


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The canvas is sized to the screen in pixels, so font scaling must not stretch it.
        Me.AutoScale = False
        ' The edit notice holds the focus, so the form previews the keys for PBCanvas_KeyDown.
        Me.KeyPreview = True
        ' Turns on double buffering for the form, which reduces flicker while the canvas is
        ' redrawn during drags.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
    End Sub

    ''' <summary>
    ''' The arrow keys move the selected drawable in PBCanvas_KeyDown rather than the focus.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' keyData carries modifier bits, so only the bare arrow keys fall in the Left..Down range.
        ' Shift+Left, for instance, is far above Down and still goes to the base class.
        If keyData >= Keys.Left AndAlso keyData <= Keys.Down Then Return False
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' Empty on purpose: setup happens in InitialiseCanvas and LoadCanvas, which the caller invokes
    ''' after construction.
    ''' </summary>
    Private Sub Canvas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

#Region " Cursor "

    ''' <summary>
    ''' Shows a hand cursor for a drag and diagonal resize cursors for corner scaling, matching the
    ''' corner pairs. Every other state puts the current tool's cursor back.
    ''' </summary>
    Private Sub SetCursor(ByVal State As DrawablePicture.DrawableState)
        Select Case State
            Case DrawablePicture.DrawableState.dragging
                Cursor.Current = Cursors.Hand
            Case DrawablePicture.DrawableState.scaletl, DrawablePicture.DrawableState.scalebr
                Cursor.Current = Cursors.SizeNWSE
            Case DrawablePicture.DrawableState.scaletr, DrawablePicture.DrawableState.scalebl
                Cursor.Current = Cursors.SizeNESW
            Case Else
                ' Re-applies the tool cursor through the PenState setter, as noted on the
                ' property.
                Me.PenState = Me.PenState
        End Select
    End Sub

#End Region
#Region " Screenshot "
    ''' <summary>
    ''' Swaps the first layer back to the unedited capture and leaves every drawable above it in
    ''' place. This undoes crops and blurs without losing the annotations.
    ''' </summary>
    Private Sub ReloadOriginalScreenshot()
        If Not Me.OriginalImage Is Nothing Then
            ' Built from OriginalImage itself rather than a fresh clone, so a later crop or blur
            ' replaces only the drawable's Img reference.
            Dim Img As New DrawableImg(Me.OriginalImage, True)
            Img.IsSelectable = False
            ' Centres the image on the canvas with integer division. A 1920x1080 canvas and a
            ' 1600x900 image give X1=160, Y1=90, X2=1760 and Y2=990.
            Img.X1 = (Me.PBCanvas.Width - Me.OriginalImage.Width) \ 2
            Img.Y1 = (Me.PBCanvas.Height - Me.OriginalImage.Height) \ 2
            Img.X2 = Img.X1 + Me.OriginalImage.Width
            Img.Y2 = Img.Y1 + Me.OriginalImage.Height

            ' Replaces index 0 in place so the layer order of the other drawables stays unchanged.
            ' Add is used only when the picture is empty.
            If Me.Pic.Drawables.Count > 0 Then
                Me.Pic.Drawables(0) = Img
            Else
                Me.Pic.Add(Img)
            End If
            Me.PBCanvas.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Sizes the form and the canvas to the whole virtual screen and creates the toolbox and the
    ''' undo store. The ScreenShot argument is not read here; LoadCanvas places the image
    ''' afterwards, using the canvas size set here.
    ''' </summary>
    Public Sub InitialiseCanvas(ByVal ScreenShot As Image)
        ' Re-applies the current tool's cursor to PBCanvas.
        Me.PenState = Me.PenState
        If Me.FrmToolbox Is Nothing Then
            Me.FrmToolbox = New ToolboxForm
            ' The toolbox becomes an owned form, so it stays above the canvas and is minimised and
            ' closed with it.
            Me.AddOwnedForm(Me.FrmToolbox)
        End If
        Dim Shown As String = Main.Settings.GetSetting(ScreenGrabSettings.Keys.ShowToolbox)
        ' An empty ShowToolbox setting counts as shown, so the toolbox appears on first use until
        ' the user hides it.
        If Shown = "" OrElse ToBoolean(Shown) Then
            Me.FrmToolbox.Show()
        End If

        ' The virtual screen spans all monitors, and its Left and Top can be negative when a
        ' monitor sits left of or above the primary one.
        Me.Left = SystemInformation.VirtualScreen.Left
        Me.Top = SystemInformation.VirtualScreen.Top
        Me.Width = SystemInformation.VirtualScreen.Width
        Me.Height = SystemInformation.VirtualScreen.Height
        Me.PBCanvas.Width = Me.Width
        Me.PBCanvas.Height = Me.Height
        Me.PBCanvas.Left = 0
        Me.PBCanvas.Top = 0

        ' The toolbox sits 10 right of and 50 below the canvas's top-left, in screen coordinates.
        Dim Pt As New Point(Me.Left, Me.Top)
        ' A canvas whose top-left is at (-1920, 0) places the toolbox at (-1910, 50).
        Me.FrmToolbox.Left = Pt.X + 10
        Me.FrmToolbox.Top = Pt.Y + 50

        ' A fresh UndoRedo for each initialisation, so undo history never crosses from one capture
        ' to the next.
        Me.Undo = New UndoRedo
    End Sub

    ''' <summary>
    ''' A Nothing screenshot leaves the current Pic and OriginalImage untouched.
    ''' </summary>
    Public Sub LoadCanvas(ByVal ScreenShot As Image)
        If ScreenShot Is Nothing Then
            Exit Sub
        End If
        ' OriginalImage keeps a clone, while the drawable holds the passed image itself. Edits to
        ' the layer therefore can't reach the copy that Reload and SaveToDisk use.
        Me.OriginalImage = DirectCast(ScreenShot.Clone, Image)

        ' Starting a new DrawablePicture drops any annotations from an earlier capture.
        Me.Pic = New DrawablePicture()
        Dim Img As New DrawableImg(ScreenShot, True)
        Img.IsSelectable = False
        ' Same centring as ReloadOriginalScreenshot. It uses PBCanvas's size, which is correct
        ' only after InitialiseCanvas has run.
        Img.X1 = (Me.PBCanvas.Width - ScreenShot.Width) \ 2
        Img.Y1 = (Me.PBCanvas.Height - ScreenShot.Height) \ 2
        Img.X2 = Img.X1 + ScreenShot.Width
        Img.Y2 = Img.Y1 + ScreenShot.Height
        Me.Pic.Add(Img)

        ' Applies the tool, border and default-type settings, including the border on the image
        ' added just above.
        UpdateSettings()
        Me.PBCanvas.Refresh()
    End Sub

    ''' <summary>
    ''' Reloads user settings into the form and into the existing image drawables. Each setting is
    ''' parsed on its own, so one bad value is traced and the others still apply. RunAction calls
    ''' this again after the text prompt changes settings.
    ''' </summary>
    Public Sub UpdateSettings()
        Try
            Dim ToolSetting As String = Main.Settings.GetSetting(ScreenGrabSettings.Keys.DefaultTool)
            ' The stored tool is an enum name such as "marquee". A name that can't be parsed keeps
            ' the current tool; only an empty setting resets it to comment.
            If ToolSetting <> "" Then
                Try
                    Me.PenState = CType([Enum].Parse(GetType(DrawablePicture.PenStates), ToolSetting), DrawablePicture.PenStates)
                Catch Ex As Exception
                    Trace.WriteLine("Could not load penstate '" & ToolSetting & "': " & Ex.ToString)
                End Try
            Else
                Me.PenState = DrawablePicture.PenStates.comment
            End If

        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try

        ' Full window means no border, the same state that MIFullScreen_Click toggles and saves as
        ' "True" or "False".
        If ToBoolean(Main.Settings.GetSetting(ScreenGrabSettings.Keys.DisplayFullWindow)) = True Then
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Else
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        End If

        Try
            Dim ShowBorder As Boolean
            Dim ShowBorderSetting As String = Main.Settings.GetSetting(ScreenGrabSettings.Keys.ShowBorder)
            ' An empty ShowBorder setting means the border is shown.
            If ShowBorderSetting = "" Then
                ShowBorder = True
            Else
                ShowBorder = ToBoolean(ShowBorderSetting)
            End If

            Dim BorderColour As Color = Color.Black
            Try
                Dim S As String = Main.Settings.GetSetting(ScreenGrabSettings.Keys.BorderColor)
                If S = "" Then
                    BorderColour = Color.Black
                    ' Exit Try leaves the inner block with black already set. A value that can't
                    ' be converted to an integer ARGB also lands in the empty Catch and stays
                    ' black.
                    Exit Try
                End If
                ' The colour is stored as a signed ARGB integer. Color.Black.ToArgb, for example,
                ' round-trips through FromArgb to black.
                BorderColour = Color.FromArgb(CInt(S))
            Catch
            End Try

            Dim CommentType As String = Main.Settings.GetSetting(ScreenGrabSettings.Keys.DefaultCommentType)
            If CommentType <> "" Then
                Try
                    Me.DefaultCommentType = CType([Enum].Parse(GetType(DrawableComment.CommentTypes), CommentType), DrawableComment.CommentTypes)
                Catch Ex As Exception
                    Trace.WriteLine("Could not parse comment type '" & CommentType & "'", "error")
                End Try
            End If

            Dim SelectionType As String = Main.Settings.GetSetting(ScreenGrabSettings.Keys.DefaultSelectionType)
            If SelectionType <> "" Then
                Try
                    Me.DefaultSelectionType = CType([Enum].Parse(GetType(DrawableMarquee.SelectionTypes), SelectionType), DrawableMarquee.SelectionTypes)
                Catch Ex As Exception
                    Trace.WriteLine("Could not parse selection type '" & SelectionType & "'", "error")
                End Try
            End If

            ' Only drawables whose exact type is DrawableImg get the border: the type check uses
            ' Is, so a subclass would be skipped. Each one gets a new 2-pixel pen in the chosen
            ' colour.
            For Each Img As Drawable In Me.Pic.Drawables
                If Img.GetType Is GetType(DrawableImg) Then
                    Dim D As DrawableImg = DirectCast(Img, DrawableImg)
                    D.ShowBorder = ShowBorder
                    D.BorderPen.Pen = New Pen(BorderColour, 2)
                End If
            Next

            Me.PBCanvas.Refresh()
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a labelled banner across the top of the image in place, using a Graphics taken from
    ''' it. SaveScreenshot calls this on the cropped result when CheckLicense(False) returns False.
    ''' </summary>
    Private Sub AddWaterMark(ByVal Img As Image)
        Dim WMFontSize As Single = 40
        Dim WMFont As New Font("Century Gothic", WMFontSize, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        Dim g As Graphics = System.Drawing.Graphics.FromImage(Img)
        Dim Text As String = "This screenshot was created using Screen Grabber, free from www.screen-grabber.example"

        Dim TextBounds As SizeF = g.MeasureString(Text, WMFont)
        ' Starts at 40pt and shrinks one point at a time until the single-line text fits inside
        ' the image minus a 5-pixel margin each side. It stops once the size drops below 11, which
        ' leaves a 10pt font that may still be too wide.
        While TextBounds.Width > Img.Width - 10
            WMFont = New Font("Century Gothic", WMFont.Size - 1, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))

            TextBounds = g.MeasureString(Text, WMFont)
            If WMFont.Size < 11 Then
                'font is too small - get out
                Exit While
            End If
        End While

        Dim BackBounds As New RectangleF(5, 5, Img.Width - 10, Img.Height - 10)
        ' Measuring again with a wrap width lets text that is still too wide flow onto several
        ' lines. The box then grows in height instead of running off the image.
        TextBounds = g.MeasureString(Text, WMFont, CInt(BackBounds.Width))
        ' Centres the box horizontally at y=5. An 800-pixel image with text 600 wide gives a box
        ' from x=100 to x=700.
        Dim FinalBounds As New Rectangle(CInt((Img.Width / 2) - (TextBounds.Width / 2)), 5, CInt(TextBounds.Width), CInt(TextBounds.Height))
        ' A diagonal gradient between two colours with alpha 200, so the screenshot still shows
        ' faintly behind the banner.
        Dim BackBrush As New Drawing2D.LinearGradientBrush(BackBounds, Color.FromArgb(200, 255, 255, 255), Color.FromArgb(200, 157, 189, 241), Drawing2D.LinearGradientMode.ForwardDiagonal)
        Dim OutlinePen As New System.Drawing.Pen(Color.Black, 1)

        g.FillRectangle(BackBrush, FinalBounds)
        g.DrawRectangle(OutlinePen, FinalBounds)
        BackBrush.Dispose()
        OutlinePen.Dispose()

        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        Dim myBrush As New System.Drawing.SolidBrush(Color.FromArgb(255, 0, 0, 0))
        ' The text is drawn centred within the full inset bounds, so it lines up with the centred
        ' box.
        g.DrawString(Text, WMFont, myBrush, BackBounds, sf)
        WMFont.Dispose()
        myBrush.Dispose()

        g.Dispose()
    End Sub

    ''' <summary>
    ''' Pic draws every drawable, screenshot first. Before LoadCanvas, Pic is Nothing and the canvas
    ''' stays blank.
    ''' </summary>
    Private Sub PBCanvas_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PBCanvas.Paint
        Try
            If Not Me.Pic Is Nothing Then
                ' Any exception from drawing is dropped, so the paint handler never throws.
                Me.Pic.Draw(e.Graphics)
            End If
        Catch Ex As Exception

        End Try
    End Sub

#End Region

#Region " Undo Redo "

    ''' <summary>
    ''' Pushes a snapshot of the current picture onto the undo stack. Callers run it before any
    ''' change they want Ctrl+Z to reverse.
    ''' </summary>
    Private Sub SaveState()
        Try
            Undo.Save(Me.Pic)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub RevertState()
        Try
            ' Passes the picture's runtime type so UndoRedo can rebuild an object of that type.
            ' When it returns Nothing, the current picture stays as it is.
            Dim Previous As DrawablePicture = CType(Undo.Undo(Me.Pic.GetType), DrawablePicture)
            If Not Previous Is Nothing Then
                ' Replaces Pic entirely. References to drawables from the old picture no longer
                ' belong to the picture being painted.
                Me.Pic = Previous
                Me.PBCanvas.Refresh()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Mouse "

    ''' <summary>
    ''' Begins every left-button edit. It selects what lies under the pointer, saves an undo
    ''' snapshot, then resizes or moves the selection, or creates a new drawable for the current
    ''' tool. It finishes by attaching the drag handlers that PBCanvas_MouseUp removes.
    ''' </summary>
    Private Sub PBCanvas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PBCanvas.MouseDown
        If Not Me.Pic Is Nothing Then
            ' Reads the live cursor position rather than e.Location, converted to canvas
            ' coordinates.
            Dim Pt As Point = Me.PBCanvas.PointToClient(Cursor.Position)

            Try
                ' While a drag is under way, the hover-only handler is detached; PBCanvas_MouseUp
                ' re-attaches it in its Finally.
                RemoveHandler PBCanvas.MouseMove, AddressOf Me.PBCanvas_MouseMoveNotEdit
                ' Selection happens for any button, so a right click also selects the drawable
                ' under the pointer before a context menu opens.
                Me.Pic.SelectObjectAt(Pt.X, Pt.Y, True)
                Me.PBCanvas.Refresh()
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            If e.Button = MouseButtons.Left Then
                ' The snapshot comes before the change, so undo returns to the picture as it was
                ' before this press.
                SaveState()

                Try
                    Dim D As Drawable
                    If Not Pic.SelectedDrawable Is Nothing Then
                        'edit

                        ' check if mouse is over edit button
                        If Pic.SelectedDrawable.EditButtonIsAt(Pt.X, Pt.Y) Then
                            ' Opens the selected item's menu at the press point and skips starting
                            ' a transform.
                            Me.CMSelectedItem.Show(Me.PBCanvas, Pt)
                            Exit Sub
                        End If

                    Else

                        Select Case Me.PenState
                            Case DrawablePicture.PenStates.comment
                                ' A new drawable starts as a zero-size box at the press point. The
                                ' drag then grows it from there.
                                D = New DrawableComment("[double click to edit text]", e.X, e.Y, e.X, e.Y, Color.Black.ToArgb)
                                DirectCast(D, DrawableComment).CommentType = Me.DefaultCommentType

                                Dim NewFont As Font
                                ' The fallback font, used when no document font is stored or the
                                ' stored XML can't be read.
                                Dim _defaultFont As New System.Drawing.Font("Century Gothic", 8.5, FontStyle.Regular, GraphicsUnit.Point)

                                Try
                                    Dim FontXml As String = Main.Settings.GetSetting(ScreenGrabSettings.Keys.DocumentFont)
                                    If FontXml = "" Then
                                        NewFont = _defaultFont
                                        Exit Try
                                    End If

                                    Dim doc As New Xml.XmlDocument
                                    Dim Font As SerializableFont
                                    doc.LoadXml(FontXml)
                                    ' The setting holds an XML-serialised SerializableFont. Its
                                    ' first child node is deserialised and turned into a Font; any
                                    ' failure falls back to the default.
                                    Font = DirectCast(Serialization.Deserialize(doc.ChildNodes(0), GetType(SerializableFont)), SerializableFont)
                                    NewFont = Font.GetFont
                                Catch ex As Exception
                                    NewFont = _defaultFont
                                End Try
                                D.Font = NewFont

                            Case DrawablePicture.PenStates.marquee
                                D = New DrawableMarquee(e.X, e.Y, e.X, e.Y)
                                DirectCast(D, DrawableMarquee).SelectionType = Me.DefaultSelectionType
                            Case DrawablePicture.PenStates.pen
                                D = New DrawablePen(e.X, e.Y, e.X, e.Y, Color.Red.ToArgb)
                            Case DrawablePicture.PenStates.zoom
                                D = New DrawableZoom(e.X, e.Y, e.X, e.Y)
                        End Select

                        ' Starting in scalebr means the drag moves the bottom-right corner while
                        ' the press point stays as the top-left.
                        D.CurrentState = DrawablePicture.DrawableState.scalebr

                        Pic.Add(D)
                        ' Selects the new drawable, so the code below transforms it just as it
                        ' would an existing selection.
                        Pic.SelectedDrawable = D

                    End If

                    Dim Pt2 As Point = Me.PBCanvas.PointToClient(Cursor.Position)
                    ' Records the start point that later Transform calls measure the drag from.
                    Pic.SelectedDrawable.StartTransform(Pt2)

                    ' Both handlers are attached only for the duration of the drag.
                    ' PBCanvas_MouseUp removes them again.
                    AddHandler PBCanvas.MouseMove, AddressOf PBCanvas_MouseMoveEdit
                    AddHandler PBCanvas.MouseUp, AddressOf PBCanvas_MouseUp
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only while a button is held, between PBCanvas_MouseDown and PBCanvas_MouseUp. It moves
    ''' or resizes the selection toward the pointer, then updates the cursor for whatever lies under
    ''' it.
    ''' </summary>
    Private Sub PBCanvas_MouseMoveEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim D As Drawable = Pic.SelectedDrawable
            If Not D Is Nothing Then
                Dim Pt As New Point(e.X, e.Y)
                D.Transform(Pt)

                'Do not draw zoomed image until we are finished!
                If D.GetType Is GetType(DrawableZoom) Then
                    ' Clears the magnified image on every move, so the old patch is never drawn at
                    ' the new size. PBCanvas_MouseUp builds it afresh.
                    DirectCast(D, DrawableZoom).ImgToMagnify = Nothing
                End If
            End If
            Dim Pt2 As Point = Me.PBCanvas.PointToClient(Cursor.Position)
            Dim State As DrawablePicture.DrawableState = Pic.ObjectIsAt(Pt2.X, Pt2.Y)
            SetCursor(State)
            ' Invalidate only queues a repaint, which lets several quick moves merge into one
            ' redraw.
            Me.PBCanvas.Invalidate()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Hover handler attached only by PBCanvas_MouseUp. It changes the cursor when the pointer is
    ''' over a drawable's handle or body.
    ''' </summary>
    Private Sub PBCanvas_MouseMoveNotEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim Pt As Point = Me.PBCanvas.PointToClient(Cursor.Position)
            Dim State As DrawablePicture.DrawableState = Pic.ObjectIsAt(Pt.X, Pt.Y)
            SetCursor(State)
            Me.PBCanvas.Invalidate()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Ends a drag. It detaches the drag handlers, throws away a drawable that ended up empty,
    ''' finishes the selection's bounds and state, and builds the magnified patch for a zoom.
    ''' </summary>
    Private Sub PBCanvas_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            RemoveHandler PBCanvas.MouseMove, AddressOf Me.PBCanvas_MouseMoveEdit
            RemoveHandler PBCanvas.MouseUp, AddressOf Me.PBCanvas_MouseUp

            Dim D As Drawable = Pic.SelectedDrawable
            ' A click without movement leaves a zero-size drawable. Removing it and then restoring
            ' the snapshot from MouseDown leaves the picture as it was before the click.
            If Not D Is Nothing AndAlso D.IsEmpty Then
                Me.Pic.Remove(D)
                RevertState()
            End If
            If Not D Is Nothing Then
                ' NormalizeBounds runs before the state returns to none, once the drag has
                ' finished.
                D.NormalizeBounds()
                D.CurrentState = DrawablePicture.DrawableState.none

                If D.GetType Is GetType(DrawableZoom) Then
                    ' A zoom is magnified only when its drag ends, because building the patch
                    ' clones and scales the base bitmap.
                    Me.MagnifyScreenshot(DirectCast(D, DrawableZoom))
                End If
            End If

            Me.PBCanvas.Invalidate()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' In Finally so the hover handler comes back even when finishing throws. Removing it
            ' in MouseDown keeps it from stacking up over repeated presses.
            AddHandler PBCanvas.MouseMove, AddressOf Me.PBCanvas_MouseMoveNotEdit
        End Try
    End Sub

    Private Sub PBCanvas_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PBCanvas.DoubleClick
        RunAction()
    End Sub

#End Region

#Region " Objects "

    ''' <summary>
    ''' Runs the default action of the selection: edit a comment's text, or crop or blur the
    ''' screenshot with a marquee. Reached from double-click, Enter and the crop and blur menu
    ''' items.
    ''' </summary>
    Private Sub RunAction()
        If Me.Pic Is Nothing Then
            Exit Sub
        End If
        If Not Me.Pic.SelectedDrawable Is Nothing Then
            If Me.Pic.SelectedDrawable.GetType Is GetType(DrawableComment) Then
                'Text. Display prompt
                Dim TextPrompt As TextPrompt = Nothing
                Try
                    Try
                        ' The prompt opens with the comment's current text.
                        TextPrompt = New TextPrompt(DirectCast(Me.Pic.SelectedDrawable, DrawableComment).Text)
                        TextPrompt.StartPosition = FormStartPosition.Manual
                        ' Positions the prompt at the cursor but keeps it inside the working area.
                        ' With a 1920-wide area, a 400-wide prompt and the cursor at x=1800, Left
                        ' becomes 1520.
                        TextPrompt.Left = Math.Min(Cursor.Position.X, SystemInformation.WorkingArea.Width - TextPrompt.Width)
                        TextPrompt.Top = Math.Min(Cursor.Position.Y, SystemInformation.WorkingArea.Height - TextPrompt.Height)
                        TextPrompt.ShowDialog()
                        If TextPrompt.SettingsHaveChanged Then
                            Dim NewFont As Font
                            ' Same font source and fallback as in PBCanvas_MouseDown, so the
                            ' edited comment takes on the updated document font.
                            Dim _defaultFont As New System.Drawing.Font("Century Gothic", 8.5, FontStyle.Regular, GraphicsUnit.Point)

                            Try
                                Dim FontXml As String = Main.Settings.GetSetting(ScreenGrabSettings.Keys.DocumentFont)
                                If FontXml = "" Then
                                    NewFont = _defaultFont
                                    Exit Try
                                End If

                                Dim doc As New Xml.XmlDocument
                                Dim Font As SerializableFont
                                doc.LoadXml(FontXml)
                                Font = DirectCast(Serialization.Deserialize(doc.ChildNodes(0), GetType(SerializableFont)), SerializableFont)
                                NewFont = Font.GetFont
                            Catch ex As Exception
                                NewFont = _defaultFont
                            End Try

                            DirectCast(Me.Pic.SelectedDrawable, DrawableComment).Font = NewFont
                            ' The prompt may have changed other settings too, so those are
                            ' reloaded.
                            UpdateSettings()
                        End If
                        If TextPrompt.IsSaved Then
                            ' The snapshot is taken only when the text is saved, and before it
                            ' changes, so undo brings back the old text.
                            SaveState()
                            DirectCast(Me.Pic.SelectedDrawable, DrawableComment).Text = TextPrompt.EnteredText
                        End If
                    Catch ex As Exception
                        MsgBox("Your text could not be altered: " & ex.Message, MsgBoxStyle.OKOnly, Main.ApplicationTitle)
                    End Try
                Finally
                    If Not TextPrompt Is Nothing Then
                        ' Disposed in the outer Finally, so the prompt is freed even when the
                        ' inner Catch has already shown an error.
                        TextPrompt.Dispose()
                    End If
                End Try
            ElseIf Me.Pic.SelectedDrawable.GetType Is GetType(DrawableMarquee) Then
                Select Case DirectCast(Me.Pic.SelectedDrawable, DrawableMarquee).SelectionType
                    Case DrawableMarquee.SelectionTypes.blur
                        ' Both blur and crop work on the first layer, cast as DrawableImg, and
                        ' remove the marquee afterwards.
                        Me.BlurScreenshot(Me.Pic.SelectedDrawable, DirectCast(Me.Pic.Drawables(0), DrawableImg))
                    Case DrawableMarquee.SelectionTypes.crop
                        Me.CropScreenshot(Me.Pic.SelectedDrawable, DirectCast(Me.Pic.Drawables(0), DrawableImg))
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the magnification straight away on the calling thread; nothing else is scheduled.
    ''' </summary>
    Public Sub MagnifyScreenshot(ByVal Zoom As DrawableZoom)
        Me.MagnifyScreenshotThread(Zoom)
    End Sub

    ''' <summary>
    ''' Builds a magnified patch of the screenshot for the zoom's ellipse. It cuts the ellipse out
    ''' of the base image, scales that up by Zoom.Scale, then cuts out the centre of the result at
    ''' the ellipse's original size. Exceptions aren't caught here: a call from PBCanvas_MouseUp
    ''' ends in its Catch.
    ''' </summary>
    Private Sub MagnifyScreenshotThread(ByVal state As Object)
        Try
            Dim Zoom As DrawableZoom = DirectCast(state, DrawableZoom)

            Dim Original As Bitmap = CType(DirectCast(Me.Pic.Drawables(0), DrawableImg).Img, Bitmap)
            Dim OgBounds As Rectangle = DirectCast(Me.Pic.Drawables(0), DrawableImg).GetBounds

            Cursor.Current = Cursors.WaitCursor
            ' Works on a clone, so the screenshot layer's own bitmap is never changed.
            Dim bmp As Bitmap = DirectCast(Original.Clone, Bitmap)

            Dim GPath As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Alternate)
            GPath.AddEllipse(Zoom.GetBounds)
            GPath.CloseAllFigures()

            Dim Matrix As New Drawing2D.Matrix
            ' Moves the ellipse from canvas to image coordinates. A base image at (160,90) and a
            ' zoom at (300,200) put the path at (140,110).
            Matrix.Translate(-OgBounds.Left, -OgBounds.Top)
            GPath.Transform(Matrix)

            'Crop out only the ellipsed area
            Dim Whole As Bitmap = bmp
            bmp = SydaRa.Graphics.Library.Crop(bmp, GPath)
            ' Crop may hand back a new bitmap; in that case the full clone is no longer needed and
            ' is disposed.
            If Not bmp Is Whole Then Whole.Dispose()
            Dim OriginalW, OriginalH As Integer
            Dim NewWidth, NewHeight As Double
            OriginalW = bmp.Width
            OriginalH = bmp.Height
            ' With a 100x80 crop and Scale 2, the target size is 200x160.
            NewWidth = bmp.Width * Zoom.Scale
            NewHeight = bmp.Height * Zoom.Scale


            'Enlarge cropped image
            Dim Cropped As Bitmap = bmp
            ' GetThumbnailImage is used here to resample the crop to the larger size.
            bmp = DirectCast(bmp.GetThumbnailImage(CInt(NewWidth), CInt(NewHeight), Nothing, Nothing), Bitmap)
            Cropped.Dispose()
            bmp.MakeTransparent(Color.Empty)

            'Crop into enlarged image so we can paste it back onto the original screenshot
            Matrix = New Drawing2D.Matrix
            ' First moves the path back to the origin of the cropped image.
            Matrix.Translate(-GPath.GetBounds.X, -GPath.GetBounds.Y)
            ' Then shifts it by half of the growth, (200-100)/2=50 and (160-80)/2=40, so the
            ' window lies at the centre of the enlarged image.
            Matrix.Translate(CSng((NewWidth - OriginalW) / 2), CSng((NewHeight - OriginalH) / 2))
            GPath.Transform(Matrix)
            Dim Enlarged As Bitmap = bmp
            ' The result keeps the size of the original ellipse but shows its content enlarged
            ' about its centre.
            bmp = SydaRa.Graphics.Library.Crop(bmp, GPath)
            If Not bmp Is Enlarged Then Enlarged.Dispose()

            ' Stored on the zoom drawable for painting. PBCanvas_MouseMoveEdit clears it again as
            ' soon as the next resize starts.
            Zoom.ImgToMagnify = bmp

            Me.PBCanvas.Refresh()
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

#Region " Disk Saving "

    ''' <summary>
    ''' Writes the picture and a copy of the original capture to a .fensarex XML file in the save
    ''' folder, first trimming older files. Canvas_Closing and Ctrl+S call it; every failure is
    ''' traced and never reaches the user.
    ''' </summary>
    Private Sub SaveToDisk()

        If Me.Pic Is Nothing Then
            Exit Sub
        End If

        Dim Doc As New System.Xml.XmlDocument
        Try
            'refresh list of fensarex documents
            Dim DI As New IO.DirectoryInfo(Main.GetFileSaveDirectory)
            Dim Files As New ArrayList
            ' Only files with the .fensarex extension are counted, so other files in the folder
            ' never count toward the limit or get deleted.
            For Each FI As IO.FileInfo In DI.GetFiles("*.fensarex")
                Files.Add(FI)
            Next
            ' When 12 or more .fensarex files exist, only the first file after the ascending date sort
            ' is deleted before saving. With 12 files that leaves 11 plus this save; with 15 it
            ' leaves 14 plus this save.
            If Files.Count >= 12 Then
                Try
                    Dim Comparer As New FileInfoByDateComparer
                    Comparer.SortOrder = SortOrder.Ascending
                    ' The comparer sorts by date in ascending order, so index 0 is the file it
                    ' puts first.
                    Files.Sort(Comparer)

                    Dim Oldest As IO.FileInfo = DirectCast(Files(0), IO.FileInfo)
                    Oldest.Delete()
                Catch Ex As Exception
                    Trace.WriteLine("Could not delete file: " & Ex.ToString)
                End Try
            End If
        Catch Ex As Exception
            Trace.WriteLine("Could not detect previous files: " & Ex.ToString)
        End Try

        Try

            ' Layout: a screenshot root holding metadata, then an optional originalimage element,
            ' then the serialised picture.
            Dim Root As System.Xml.XmlElement = Doc.CreateElement("screenshot")
            Doc.AppendChild(Root)

            Dim Meta As System.Xml.XmlElement = Doc.CreateElement("metadata")
            Meta.Attributes.Append(Doc.CreateAttribute("whensaved"))
            Meta.Attributes.Append(Doc.CreateAttribute("name"))
            ' The time is converted to a string with the current culture's format. The name
            ' attribute is created but left empty.
            Meta.Attributes("whensaved").Value = Date.Now
            Root.AppendChild(Meta)

            'Store copy of original image so we can retouch
            If Not Me.OriginalImage Is Nothing Then
                Dim El As Xml.XmlElement = Doc.CreateElement("originalimage")
                Root.AppendChild(El)
                Dim img As New DrawableImg
                ' The untouched capture is stored in its own DrawableImg, apart from the edited
                ' layers, so a file that is opened again can still be reloaded or retouched.
                img.Img = Me.OriginalImage
                Dim xmlImg As Xml.XmlElement = Serialization.Serialize(img, "")
                ' Serialize returns an element owned by another document, so ImportNode copies it,
                ' with all its descendants, into Doc before appending.
                El.AppendChild(Doc.ImportNode(xmlImg, True))
            End If

            If Me.Pic.FileName = "" Then
                ' A timestamp name to the second, made only once per picture. Pic keeps FileName,
                ' so later saves of the same picture overwrite that file.
                Dim FileName As String = Date.Now.ToString("yyyyMMddHHmmss") & ".fensarex"
                FileName = IO.Path.Combine(Main.GetFileSaveDirectory, FileName)

                Pic.FileName = FileName
            End If
            Dim xmlPic As Xml.XmlElement = Serialization.Serialize(Me.Pic, "")
            Root.AppendChild(Doc.ImportNode(xmlPic, True))

            ' Doc.Save overwrites the file if it already exists.
            Doc.Save(Pic.FileName)
            Doc = Nothing

        Catch Ex As Exception
            Trace.WriteLine("Could not save to disk: " & Ex.ToString)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' This is bound to the form's KeyDown, not to PBCanvas. Ctrl+Z undoes and Ctrl+S writes the
    ''' .fensarex file.
    ''' </summary>
    Private Sub PBCanvas_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Ctrl combinations handle undo and save; all other keys act on the selection.
        If e.Control Then
            'Ctrl + 
            Select Case e.KeyCode
                Case Keys.Z 'undo
                    RevertState()
                Case Keys.S 'save
                    SaveToDisk()
            End Select
        Else
            'Other key presses
            Select Case e.KeyCode
                Case Keys.Escape
                    ' Escape only clears the selection; the drawable stays in the picture.
                    Me.Pic.SelectedDrawable = Nothing
                Case Keys.Delete
                    ' Delete goes through the same handler as the menu item and the toolbox's
                    ' Delete event.
                    MIDelete_Click(Nothing, Nothing)
                Case Keys.Enter
                    RunAction()
                    'Arrows
                Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
                    Dim D As Drawable = Me.Pic.SelectedDrawable
                    If Not D Is Nothing Then
                        Select Case e.KeyCode
                            Case Keys.Up
                                ' Arrow keys move the selection by one pixel per key event;
                                ' ProcessDialogKey passes the bare arrow keys through to here.
                                D.Translate(0, -1)
                            Case Keys.Down
                                D.Translate(0, 1)
                            Case Keys.Left
                                D.Translate(-1, 0)
                            Case Keys.Right
                                D.Translate(1, 0)
                        End Select
                    End If
            End Select
        End If

        ' Each key redraws, since any branch may have changed the picture or the selection.
        Me.PBCanvas.Invalidate()
    End Sub

#End Region

#Region " Menu Items "

    ''' <summary>
    ''' Updates the main context menu just before it opens: the toolbox label, the submenu for the
    ''' selected item, whether undo is enabled, full-screen state, and a check on the active tool.
    ''' </summary>
    Private Sub CMToolbox_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMToolbox.Popup
        Me.MIEditSelectedItem.Visible = False
        If Not Me.FrmToolbox Is Nothing Then
            If Me.FrmToolbox.Visible Then
                Me.MIViewToolbox.Text = "Hide &Toolbox"
            Else
                Me.MIViewToolbox.Text = "View &Toolbox"
            End If
        End If

        Try
            Dim D As Drawable = Pic.SelectedDrawable
            If Not D Is Nothing Then
                Me.MIEditSelectedItem.Visible = True
                ' The selected-item menu is merged in only while the submenu is still empty.
                ' Merging on every popup would add its items once more each time.
                If Me.MIEditSelectedItem.MenuItems.Count = 0 Then
                    Me.MIEditSelectedItem.MergeMenu(Me.CMSelectedItem)
                End If
                Me.SetEditMenuVisibility()
            End If

            ' Undo is enabled only when the stack holds at least one snapshot.
            If Not Me.Undo Is Nothing AndAlso Me.Undo.Stack.Count > 0 Then
                Me.MIUndo.Enabled = True
            Else
                Me.MIUndo.Enabled = False
            End If


            ' A window without a border is what counts as full screen here, the same test
            ' MIFullScreen_Click uses.
            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None Then
                Me.MIFullScreen.Checked = True
            Else
                Me.MIFullScreen.Checked = False
            End If

            Me.MIMarquee.Checked = (Me.PenState = DrawablePicture.PenStates.marquee)
            Me.MIZoom.Checked = (Me.PenState = DrawablePicture.PenStates.zoom)
            Me.MIDraw.Checked = (Me.PenState = DrawablePicture.PenStates.comment)
            Me.MIPen.Checked = (Me.PenState = DrawablePicture.PenStates.pen)

        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Sub

    Private Sub CMSelectedItem_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMSelectedItem.Popup
        Me.SetEditMenuVisibility()
    End Sub

    ''' <summary>
    ''' Hides every item that depends on the selection, then shows the ones that apply to the
    ''' selected drawable's exact type. The context menu and the merged submenu both call it.
    ''' </summary>
    Private Sub SetEditMenuVisibility()
        Me.MIAddArrow.Visible = False
        Me.MIRemoveArrow.Visible = False
        Me.MIBreakSpecialised.Visible = False
        Me.MIChangeCommentStyle.Visible = False
        Me.MICropSelection.Visible = False
        Me.MIBlurSelection.Visible = False
        Me.MIBringToFront.Visible = False
        Me.MISendToBack.Visible = False
        Me.MIDelete.Visible = False
        Me.MIZoomLevel.Visible = False

        Try
            Dim D As Drawable = Pic.SelectedDrawable
            If Not D Is Nothing Then

                Me.MIDelete.Visible = True
                Me.MIBringToFront.Visible = True
                Me.MISendToBack.Visible = True
                Me.MIDelete.Visible = True

                ' Index 0 is the screenshot, so a drawable at index 1 is already as low as it can
                ' go. Send to Back is enabled only from index 2 upward.
                If Me.Pic.Drawables.IndexOf(D) > 1 Then
                    Me.MISendToBack.Enabled = True
                Else
                    Me.MISendToBack.Enabled = False
                End If

                ' Bring to Front is disabled only for the last drawable in the list.
                If Me.Pic.Drawables.IndexOf(D) < Me.Pic.Drawables.Count - 1 Then
                    Me.MIBringToFront.Enabled = True
                Else
                    Me.MIBringToFront.Enabled = False
                End If

                If D.GetType Is GetType(DrawableComment) Then
                    Me.MIBreakSpecialised.Visible = True
                    Me.MIAddArrow.Visible = True
                    Me.MIChangeCommentStyle.Visible = True
                    Select Case DirectCast(D, DrawableComment).CommentType
                        Case DrawableComment.CommentTypes.Arrow
                            Me.MICommentTypeArrow.Checked = True
                            Me.MICommentTypeSpeechBubble.Checked = False
                        Case DrawableComment.CommentTypes.SpeechBubble
                            Me.MICommentTypeArrow.Checked = False
                            Me.MICommentTypeSpeechBubble.Checked = True
                    End Select

                    ' Remove Arrow appears only when the comment has an arrow path to remove.
                    If Not DirectCast(Pic.SelectedDrawable, DrawableComment).CurrentArrowPath Is Nothing Then
                        Me.MIRemoveArrow.Visible = True
                    End If

                ElseIf D.GetType Is GetType(DrawableMarquee) Then
                    Me.MIBreakSpecialised.Visible = True
                    Me.MICropSelection.Visible = True
                    Me.MIBlurSelection.Visible = True
                    ' The ticks show the form's default selection type, not the selected marquee's
                    ' own type.
                    Select Case Me.DefaultSelectionType
                        Case DrawableMarquee.SelectionTypes.blur
                            Me.MICropSelection.Checked = False
                            Me.MIBlurSelection.Checked = True
                        Case DrawableMarquee.SelectionTypes.crop
                            Me.MICropSelection.Checked = True
                            Me.MIBlurSelection.Checked = False
                    End Select

                ElseIf D.GetType Is GetType(DrawableZoom) Then

                    Me.MIZoom150.Checked = False
                    Me.MiZoom200.Checked = False
                    Me.MiZoom300.Checked = False
                    Me.MiZoom500.Checked = False

                    ' Only exact matches with 1.5, 2, 3 or 5 get a tick; any other scale leaves
                    ' all four unticked.
                    Select Case DirectCast(D, DrawableZoom).Scale
                        Case 1.5
                            Me.MIZoom150.Checked = True
                        Case 2
                            Me.MiZoom200.Checked = True
                        Case 3
                            Me.MiZoom300.Checked = True
                        Case 5
                            Me.MiZoom500.Checked = True
                    End Select
                    Me.MIZoomLevel.Visible = True
                End If
            Else
                ' With no selection the items stay hidden from the reset above, and they are
                ' disabled as well.
                Me.MIBringToFront.Enabled = False
                Me.MISendToBack.Enabled = False
                Me.MIDelete.Enabled = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Also handles the toolbox's Delete event and the Delete key. It removes the selection, or
    ''' does nothing when nothing is selected.
    ''' </summary>
    Private Sub MIDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIDelete.Click, FrmToolbox.Delete
        If Not Me.Pic.SelectedDrawable Is Nothing Then
            Me.Pic.Remove(Me.Pic.SelectedDrawable)
            Me.PBCanvas.Refresh()
        End If
    End Sub

    Private Sub MIDraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIDraw.Click
        Me.PenState = DrawablePicture.PenStates.comment
    End Sub

    Private Sub MICrop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIMarquee.Click
        Me.PenState = DrawablePicture.PenStates.marquee
    End Sub

    Private Sub FrmToolbox_ChangeTool(ByVal NewState As DrawablePicture.PenStates) Handles FrmToolbox.ChangeTool
        Me.PenState = NewState
    End Sub

    Private Sub FrmToolbox_Undo() Handles FrmToolbox.Undo
        Me.RevertState()
    End Sub

    ''' <summary>
    ''' Crops the base image to the marquee's shape, moves the image so the kept area stays where it
    ''' was on screen, and removes the marquee.
    ''' </summary>
    Public Sub CropScreenshot(ByVal Top As Drawable, ByVal Bottom As DrawableImg)
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim Path As Drawing2D.GraphicsPath = Top.GetPath
            Dim Matrix As New Drawing2D.Matrix
            ' Moves the marquee path into image coordinates. A base image at (160,90) and a
            ' marquee at (400,300) put the path at (240,210).
            Matrix.Translate(-Bottom.X1, -Bottom.Y1)
            Path.Transform(Matrix)
            Matrix.Dispose()

            Dim bmp As Bitmap = SydaRa.Graphics.Library.Crop(CType(Bottom.Img, Bitmap), Path)
            If bmp Is Nothing Then
                ' When Crop returns Nothing, nothing changes: the marquee stays and Finally resets
                ' the cursor.
                Exit Sub
            End If

            ' The cropped bitmap takes the marquee's top-left, so it lines up with what was
            ' selected, here at (400,300).
            Bottom.X1 = Top.X1
            Bottom.Y1 = Top.Y1
            Bottom.Img = bmp
            Me.Pic.Remove(Top)
            Me.PBCanvas.Refresh()
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Blurs the part of the base image that the marquee covers, replaces the layer's bitmap with
    ''' the result, and removes the marquee.
    ''' </summary>
    Public Sub BlurScreenshot(ByVal Top As Drawable, ByVal Bottom As DrawableImg)
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim Path As Drawing2D.GraphicsPath = Top.GetPath
            Dim Matrix As New Drawing2D.Matrix
            Matrix.Translate(-Bottom.X1, -Bottom.Y1)
            Path.Transform(Matrix)
            Matrix.Dispose()

            ' The blur area is the marquee's two corners relative to the image origin; (400,300)
            ' against an image at (160,90) gives (240,210).
            Dim p1 As New Point(Top.X1 - Bottom.X1, Top.Y1 - Bottom.Y1)
            Dim p2 As New Point(Top.X2 - Bottom.X1, Top.Y2 - Bottom.Y1)
            Dim blur As New SydaRa.Graphics.CS.BitmapBlur(CType(Bottom.Img, Bitmap))
            blur.MakeBlur(p1, p2)
            ' The blurred bitmap is cloned before the blur object is disposed, so the layer keeps
            ' an image of its own.
            Bottom.Img = DirectCast(blur.Bitmap.Clone, Image)
            blur.Dispose()

            Me.Pic.Remove(Top)
            Me.PBCanvas.Refresh()
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

#End Region

#Region " Save Changes "

    ''' <summary>
    ''' Picks a target file and leaves the actual writing to OnFileSelected. An open-file dialog
    ''' acts as a save picker here: both existence checks are off, so a new name can be typed.
    ''' </summary>
    Private Sub MISaveToFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MISaveToFile.Click
        Dim Dialog As OpenFileDialog = Nothing
        Try
            Dialog = New OpenFileDialog
            Dialog.Filter = "JPG (*.jpg)|*.jpg|GIF (*.gif)|*.gif|PNG (*.png)|*.png|TIFF (*.tiff)|*.tiff|WMF (*.wmf)|*.wmf|BMP (*.bmp)|*.bmp"
            Dialog.DefaultExt = "jpg"
            Dialog.CheckFileExists = False
            Dialog.CheckPathExists = False
            Dialog.FileName = "Screenshot"
            Dialog.Multiselect = False
            Dialog.Title = "Save screenshot..."
            ' FileOk starts the save, which runs after the dialog closes. Cancelling the dialog
            ' saves nothing and leaves the form open.
            AddHandler Dialog.FileOk, AddressOf Me.OnFileSelected

            Dialog.ShowDialog(Me)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            MsgBox("Your file could not be saved: " & ex.Message)
        Finally
            If Not Dialog Is Nothing Then
                Dialog.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the dialog's FileOk event. It reads the chosen name before disposing the dialog, and
    ''' an empty name stops here.
    ''' </summary>
    Private Sub OnFileSelected(ByVal sender As Object, ByVal E As System.ComponentModel.CancelEventArgs)
        Dim Dialog As OpenFileDialog = DirectCast(sender, OpenFileDialog)
        Dim FileName As String = Dialog.FileName
        Dialog.Dispose()
        If FileName = "" Then
            Exit Sub
        End If

        ' The save runs once the dialog has closed: a form under a modal dialog can't be closed.
        Me.BeginInvoke(New Action(Of String)(AddressOf SaveScreenshot), FileName)
    End Sub

    ''' <summary>
    ''' An empty FileName means copy to the clipboard; any other value writes the file. The form
    ''' closes at the end, unless its file could not be written.
    ''' </summary>
    Private Sub SaveScreenshot(Optional ByVal FileName As String = "")
        Dim Splash As SplashScreen = Nothing
        Try
            Try
                Pic.SelectedDrawable = Nothing
                Me.PBCanvas.Refresh()
                Splash = New SplashScreen
                Splash.StartPosition = FormStartPosition.CenterScreen
                Splash.Show()
                If FileName <> "" Then
                    Splash.LblMessage.Text = "Saving to file..."
                Else
                    Splash.LblMessage.Text = "Saving to clipboard..."
                End If
                Splash.Refresh()
                Dim MarqueeArea As Rectangle = Me.Pic.GetBounds
                Dim VirtualScreen As Rectangle = SystemInformation.VirtualScreen

                ' The bitmap has the size of the virtual screen, which is also the canvas size
                ' from InitialiseCanvas, so canvas coordinates map one-to-one.
                Dim bmp As New Bitmap(VirtualScreen.Width, VirtualScreen.Height)
                Dim g As Graphics = System.Drawing.Graphics.FromImage(bmp)

                ' The selection was cleared above, so the picture is drawn with nothing selected.
                Me.Pic.Draw(g)

                g.Dispose()

                Dim Dimg As New DrawableImg(bmp, False)

                ' A marquee built from the picture's overall bounds supplies the rectangle the
                ' render is cropped to.
                Dim D As DrawableMarquee = New DrawableMarquee( _
                        (MarqueeArea.Left), _
                        (MarqueeArea.Top), _
                        (MarqueeArea.Left + MarqueeArea.Width), _
                        (MarqueeArea.Top + MarqueeArea.Height))
                Dim Path As Drawing2D.GraphicsPath = D.GetPath
                Dim Matrix As New Drawing2D.Matrix
                ' Moves the crop path by the origin of the render's DrawableImg, just as the crop
                ' and blur methods subtract the base image's X1 and Y1.
                Matrix.Translate(-Dimg.X1, -Dimg.Y1)
                Path.Transform(Matrix)
                Matrix.Dispose()

                bmp = SydaRa.Graphics.Library.Crop(DirectCast(Dimg.Img, Bitmap), Path)
                ' The library replaces Color.Transparent with Color.White in the cropped bitmap
                ' before it is saved or copied.
                SydaRa.Graphics.Library.ReplaceColor(bmp, Color.Transparent, Color.White)

                If Not Main.CheckLicense(False) Then
                    Me.AddWaterMark(bmp)
                End If

                Try

                    Dim ClipboardData As New DataObject()

                    If FileName <> "" Then

                        Dim ext As String = IO.Path.GetExtension(FileName).ToLower.Replace(".", "")
                        Dim format As System.Drawing.Imaging.ImageFormat

                        ' The extension has been lowercased and stripped of its dot, so "Shot.JPG"
                        ' matches "jpg". An unknown extension, or none at all, saves as JPEG.
                        If ext = "jpg" OrElse ext = "jpeg" Then
                            format = Imaging.ImageFormat.Jpeg
                        ElseIf ext = "gif" Then
                            format = Imaging.ImageFormat.Gif
                        ElseIf ext = "png" Then
                            format = Imaging.ImageFormat.Png
                        ElseIf ext = "tif" OrElse ext = "tiff" Then
                            format = Imaging.ImageFormat.Tiff
                        ElseIf ext = "ico" Then
                            format = Imaging.ImageFormat.Icon
                        ElseIf ext = "bmp" Then
                            format = Imaging.ImageFormat.Bmp
                        ElseIf ext = "wmf" Then
                            format = Imaging.ImageFormat.Wmf
                        Else
                            format = Imaging.ImageFormat.Jpeg
                        End If

                        bmp.Save(FileName, format)
                        ' After a file save the clipboard holds the file as a file drop; a
                        ' clipboard-only save puts the bitmap itself there instead.
                        ClipboardData.SetData(DataFormats.FileDrop, True, New String() {FileName.Replace("\", "\\")})
                    Else
                        ClipboardData.SetData(DataFormats.Bitmap, True, bmp)
                    End If
                    ' Passing True keeps the clipboard data after the application exits.
                    Clipboard.SetDataObject(ClipboardData, True)

                Catch ex As Exception When FileName = ""
                    MsgBox("The image could not be saved to the clipboard. Please try again")
                End Try

            Catch ex As Exception
                ' A file that could not be written, for example in a missing folder, is reported
                ' with its reason, and the canvas stays open so that it can be saved elsewhere.
                Trace.WriteLine(ex.ToString)
                MsgBox("Your image could not be saved: " & ex.Message, MsgBoxStyle.OKOnly, Main.ApplicationTitle)
                ' Return skips Close, so a failed file save keeps the canvas open. A failed
                ' clipboard copy still closes it.
                If FileName <> "" Then Return
            End Try
        Finally
            If Not Splash Is Nothing Then
                Splash.Dispose()
            End If
        End Try
        ' This runs after a copy or a save, and after a failed copy. Closing also writes the
        ' .fensarex file through Canvas_Closing.
        Me.Close()
    End Sub


    Private Sub MIFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIFinish.Click
        ' Finish copies to the clipboard: SaveScreenshot with no argument takes the empty-name
        ' path.
        SaveScreenshot()
    End Sub

    Private Sub MIUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIUndo.Click
        RevertState()
        ' The extra Refresh repaints even when RevertState found nothing to undo.
        PBCanvas.Refresh()
    End Sub

    ''' <summary>
    ''' Every close, including after copying or saving an image, writes the .fensarex file.
    ''' </summary>
    Private Sub Canvas_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' The .fensarex file is written on every close. Errors are only traced and never
            ' cancel the close.
            SaveToDisk()
            MemoryManagement.FlushMemory()
        Catch Ex As Exception
            Trace.WriteLine("Could not save file: " & Ex.ToString)
        End Try
    End Sub

#End Region

#Region " View Menu "

    Private Sub MIFullScreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIFullScreen.Click
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None Then
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            ' Saved as "True" or "False", which UpdateSettings reads back through ToBoolean on the
            ' next load.
            Main.Settings.SetSetting(ScreenGrabSettings.Keys.DisplayFullWindow, False.ToString)
        Else
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            Main.Settings.SetSetting(ScreenGrabSettings.Keys.DisplayFullWindow, True.ToString)
        End If
    End Sub

    Private Sub MIPen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIPen.Click
        Me.PenState = DrawablePicture.PenStates.pen
    End Sub

    Private Sub MIBringToFront_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIBringToFront.Click
        Try
            ' The snapshot is taken before the layer order changes, so undo brings back the old
            ' order.
            SaveState()
            Me.Pic.BringToFront(Me.Pic.SelectedDrawable)
            Me.PBCanvas.Invalidate()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub MISendToBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MISendToBack.Click
        Try
            SaveState()
            ' Depth 1 puts the drawable directly above the screenshot at index 0, never beneath
            ' it.
            Me.Pic.SetLayerDepth(Me.Pic.SelectedDrawable, 1)
            Me.PBCanvas.Invalidate()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub MIExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIExit.Click
        Me.Close()
    End Sub

    Private Sub MIReloadScreenshot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIReloadScreenshot.Click
        ' Brings back the unedited capture under the current annotations.
        ReloadOriginalScreenshot()
    End Sub

#End Region

#Region " Selected Item Menu "

    Private Sub MIAddArrow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIAddArrow.Click
        Try
            ' The snapshot is taken before the type check, so undo has one step even when no arrow
            ' was added.
            SaveState()
            If Not Me.Pic.SelectedDrawable Is Nothing AndAlso Me.Pic.SelectedDrawable.GetType Is GetType(DrawableComment) Then
                DirectCast(Me.Pic.SelectedDrawable, DrawableComment).AddArrow()
            End If
            Me.PBCanvas.Refresh()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub MICommentType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MICommentTypeArrow.Click, MICommentTypeSpeechBubble.Click
        Try
            SaveState()
            Dim D As Drawable = Me.Pic.SelectedDrawable
            If Not D Is Nothing AndAlso D.GetType Is GetType(DrawableComment) Then
                Dim NewType As DrawableComment.CommentTypes
                ' The sender tells which of the two menu items was clicked.
                If sender Is MICommentTypeArrow Then
                    NewType = DrawableComment.CommentTypes.Arrow
                ElseIf sender Is MICommentTypeSpeechBubble Then
                    NewType = DrawableComment.CommentTypes.SpeechBubble
                End If

                DirectCast(D, DrawableComment).CommentType = NewType
                ' The choice also becomes the default, stored in settings and in the field, for
                ' comments created later.
                Main.Settings.SetSetting(ScreenGrabSettings.Keys.DefaultCommentType, NewType.ToString)
                Me.DefaultCommentType = NewType
            End If
            Me.PBCanvas.Refresh()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub MIRemoveArrow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIRemoveArrow.Click
        Try
            If Not Me.Pic.SelectedDrawable Is Nothing AndAlso Me.Pic.SelectedDrawable.GetType Is GetType(DrawableComment) Then
                Dim C As DrawableComment = DirectCast(Me.Pic.SelectedDrawable, DrawableComment)
                If Not C.CurrentArrowPath Is Nothing Then
                    ' The snapshot is taken only when an arrow is actually about to be removed.
                    SaveState()
                    C.RemoveArrow()
                End If
            End If
            Me.PBCanvas.Refresh()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the marquee as a crop, makes crop the persisted default for new marquees, then applies
    ''' it at once through RunAction.
    ''' </summary>
    Private Sub MICropSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MICropSelection.Click
        Dim D As Drawable = Pic.SelectedDrawable
        If D Is Nothing OrElse D.GetType IsNot GetType(DrawableMarquee) Then
            Exit Sub
        End If

        DirectCast(D, DrawableMarquee).SelectionType = DrawableMarquee.SelectionTypes.crop
        Me.DefaultSelectionType = DrawableMarquee.SelectionTypes.crop
        Main.Settings.SetSetting(ScreenGrabSettings.Keys.DefaultSelectionType, DrawableMarquee.SelectionTypes.crop.ToString)
        RunAction()
    End Sub

    ''' <summary>
    ''' The blur counterpart of MICropSelection_Click: it marks, persists and applies a blur right
    ''' away.
    ''' </summary>
    Private Sub MIBlurSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIBlurSelection.Click
        Dim D As Drawable = Pic.SelectedDrawable
        If D Is Nothing OrElse D.GetType IsNot GetType(DrawableMarquee) Then
            Exit Sub
        End If

        DirectCast(D, DrawableMarquee).SelectionType = DrawableMarquee.SelectionTypes.blur
        Me.DefaultSelectionType = DrawableMarquee.SelectionTypes.blur
        Main.Settings.SetSetting(ScreenGrabSettings.Keys.DefaultSelectionType, DrawableMarquee.SelectionTypes.blur.ToString)
        RunAction()
    End Sub

#End Region

#Region " ToolBar "

    Private Sub MIViewToolbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIViewToolbox.Click
        If Me.FrmToolbox Is Nothing Then Exit Sub
        If Me.FrmToolbox.Visible Then
            Me.FrmToolbox.Hide()
        Else
            Me.FrmToolbox.Show()
        End If
        ' The stored visibility is what InitialiseCanvas uses to decide whether to show the
        ' toolbox.
        Main.Settings.SetSetting(ScreenGrabSettings.Keys.ShowToolbox, Me.FrmToolbox.Visible.ToString)
    End Sub

    ''' <summary>
    ''' Scrolls by moving PBCanvas up inside the form when the canvas is taller than the form. The
    ''' scroll value is multiplied by a step derived from the height shortfall.
    ''' </summary>
    Private Sub VScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
        Try
            Dim HeightDifference As Integer = Me.Height - Me.PBCanvas.Height
            ' A form taller than the canvas leaves nothing to scroll.
            If HeightDifference > 0 Then Exit Sub
            ' With a form 800 high, a canvas 1080 high and Maximum 100, the difference is -280,
            ' and -2.8 is converted to an integer step by ToInteger.
            Dim NewScroll As Integer = ToInteger(HeightDifference / VScrollBar1.Maximum)
            ' Top becomes that step times Value, which pushes the canvas up further as Value
            ' grows.
            PBCanvas.Top = NewScroll * VScrollBar1.Value
        Catch Ex As Exception
            Trace.WriteLine("Could not scroll: " & Ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Turns wheel movement into 10-unit scroll steps, upward for a positive delta. A step that
    ''' would go past Minimum or Maximum is dropped rather than clamped.
    ''' </summary>
    Private Sub Canvas_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        Try
            Dim Value As Integer = VScrollBar1.Value
            If e.Delta > 0 Then
                Value -= 10
            Else
                Value += 10
            End If

            If Value <= VScrollBar1.Maximum AndAlso Value >= VScrollBar1.Minimum Then
                VScrollBar1.Value = Value
            End If
            ' Calls the scroll handler directly, since setting Value doesn't raise Scroll. The
            ' handler doesn't read its arguments, so Nothing is passed.
            VScrollBar1_Scroll(Nothing, Nothing)

        Catch Ex As Exception
            Trace.WriteLine("Could not process mouse scroll: " & Ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The horizontal counterpart of VScrollBar1_Scroll, working on width and Left.
    ''' </summary>
    Private Sub HScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll
        Try
            Dim WidthDifference As Integer = Me.Width - Me.PBCanvas.Width
            If WidthDifference > 0 Then Exit Sub
            Dim NewScroll As Integer = ToInteger(WidthDifference / HScrollBar1.Maximum)
            PBCanvas.Left = NewScroll * HScrollBar1.Value
        Catch Ex As Exception
            Trace.WriteLine("Could not scroll: " & Ex.ToString)
        End Try
    End Sub

    Private Sub Canvas2_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Try
            ' Each scroll bar is shown only while the form is smaller than the canvas in that
            ' direction.
            Me.VScrollBar1.Visible = (Me.Height < Me.PBCanvas.Height)
            Me.HScrollBar1.Visible = (Me.Width < Me.PBCanvas.Width)
        Catch ex As Exception
            Trace.WriteLine("Could not resize: " & ex.ToString)
        End Try
    End Sub

#End Region

#Region " Magnify Menu "

    Private Sub MIZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIZoom.Click
        Me.PenState = DrawablePicture.PenStates.zoom
    End Sub

    ''' <summary>
    ''' The menu text, such as "150%", is stripped of "%" and divided by 100, giving a scale of 1.5.
    ''' The patch is then rebuilt at the new scale.
    ''' </summary>
    Private Sub MIZoomLevel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MIZoom150.Click, MiZoom200.Click, MiZoom300.Click, MiZoom500.Click
        Dim D As Drawable = Me.Pic.SelectedDrawable
        If D Is Nothing OrElse D.GetType IsNot GetType(DrawableZoom) Then
            Exit Sub
        End If
        DirectCast(D, DrawableZoom).Scale = ToDouble(DirectCast(sender, System.Windows.Forms.MenuItem).Text.Replace("%", "")) / 100
        MagnifyScreenshot(DirectCast(D, DrawableZoom))
    End Sub

#End Region



End Class
