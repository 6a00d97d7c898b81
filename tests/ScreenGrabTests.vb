Imports Xunit
Imports ScreenGrab
Imports SydaRa.Graphics.Drawable
Imports SydaRa.IO.Trace

''' <summary>
''' ScreenGrab as Main joins it. Forms share one display, so these run one at a time.
''' </summary>
<Collection("ScreenGrab")>
Public Class ScreenGrabTests

    ''' <summary>
    ''' The folder of ScreenGrab's assembly. ScreenGrab.exe is started from here, and the vendor's
    ''' trace file is found relative to it.
    ''' </summary>
    Private Shared ReadOnly Bin As String = IO.Path.GetDirectoryName(GetType(Canvas2).Assembly.Location)

    ''' <summary>
    ''' Only non-public instance methods are found. For a public or shared name, GetMethod gives
    ''' Nothing and the Invoke call then fails.
    ''' </summary>
    Private Shared Function CallPrivate(ByVal Target As Object, ByVal Name As String, ParamArray Args() As Object) As Object
        Return Target.GetType.GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, Args)
    End Function

    ''' <summary>
    ''' A canvas as the tray's Grab Screen makes it, over a picture whose left half is red and
    ''' right half blue. The picture's top-left lands at (440, 362) of the 1280 x 1024 canvas.
    ''' </summary>
    Private Shared Function NewCanvas() As Canvas2
        ' A 400 x 300 picture, red in x 0 to 199 and blue from x 200. That edge is what the blur
        ' test looks at.
        Dim Bmp As New Bitmap(400, 300)
        Using G As Graphics = Graphics.FromImage(Bmp)
            G.Clear(Color.Blue)
            G.FillRectangle(Brushes.Red, 0, 0, 200, 300)
        End Using
        ' The canvas is built before the picture is loaded into it, the same order used with a
        ' real screen grab.
        Dim C As Canvas2 = Main.InitialiseCanvas(Bmp)
        C.LoadCanvas(Bmp)
        Return C
    End Function

    ''' <summary>
    ''' Acts once on the first open form that Match picks, looking every 100 ms, so that a modal
    ''' form shown by the call that follows can be driven.
    ''' </summary>
    Private Shared Function WhenOpen(ByVal Match As Func(Of Form, Boolean), ByVal Act As Action(Of Form)) As Timer
        ' The timer ticks on the UI thread while the next call's modal loop runs. It stops before
        ' Act, so a slow Act or a form it opens is not acted on twice.
        Dim T As New Timer With {.Interval = 100}
        AddHandler T.Tick,
            Sub()
                Dim Found As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Match)
                If Found Is Nothing Then Exit Sub
                T.Stop()
                Act(Found)
            End Sub
        T.Start()
        ' The timer is returned so a caller can dispose it when the awaited form may never appear.
        Return T
    End Function

    Private Shared Sub Mouse(ByVal C As Canvas2, ByVal Kind As String, ByVal X As Integer, ByVal Y As Integer)
        ' Lets the canvas paint first: the handles of a selected item are placed as it is drawn.
        Application.DoEvents()
        ' The cursor is put at the same point as the event, for any code that reads the cursor's
        ' position rather than the event's.
        Cursor.Position = C.PBCanvas.PointToScreen(New Point(X, Y))
        ' Kind is "MouseDown", "MouseMove" or "MouseUp", which names the protected On method to
        ' call.
        CallPrivate(C.PBCanvas, "On" & Kind, New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0))
    End Sub

    Private Shared Sub Drag(ByVal C As Canvas2, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        Mouse(C, "MouseDown", X1, Y1)
        ' A halfway move with integer division, for example (500 + 700) \ 2 = 600.
        Mouse(C, "MouseMove", (X1 + X2) \ 2, (Y1 + Y2) \ 2)
        Mouse(C, "MouseMove", X2, Y2)
        Mouse(C, "MouseUp", X2, Y2)
    End Sub

    ''' <summary>
    ''' A key as the focused control gets it from the display, through the form's key handling. A
    ''' key with Control goes to the form directly: the display's modifier state can't be set here.
    ''' </summary>
    Private Shared Sub Key(ByVal C As Canvas2, ByVal K As Keys)
        ' Keys.Modifiers masks out Shift, Control and Alt, so a key with any of them goes straight
        ' to the form.
        If (K And Keys.Modifiers) <> Keys.None Then
            CallPrivate(C, "OnKeyDown", New KeyEventArgs(K))
            Exit Sub
        End If
        ' &H100 is the Windows key-down message (WM_KEYDOWN), with the key code as its wParam.
        Dim Msg As Message = Message.Create(C.ActiveControl.Handle, &H100, New IntPtr(K), IntPtr.Zero)
        ' Pre-processing runs the form's command and dialog key handling first. The control's own
        ' WndProc gets the message only if that left it unprocessed.
        If C.ActiveControl.PreProcessControlMessage(Msg) <> PreProcessControlState.MessageProcessed Then
            CallPrivate(C.ActiveControl, "WndProc", Msg)
        End If
    End Sub

    Private Shared Function Background(ByVal C As Canvas2) As DrawableImg
        ' The first item is always the loaded screenshot.
        Return CType(C.Pic.Drawables(0), DrawableImg)
    End Function

    Private Shared Function SavedDocuments() As IO.FileInfo()
        ' Saved documents are the .fensarex files in the program's save folder.
        Return New IO.DirectoryInfo(Main.GetFileSaveDirectory).GetFiles("*.fensarex")
    End Function

    Private Shared Sub ClearSavedDocuments()
        For Each F As IO.FileInfo In SavedDocuments()
            F.Delete()
        Next
    End Sub

    ' ---- Start, Register, error log (jobs 1, 14, 15)

    <Fact>
    Public Sub StartsToTheTrayAndWritesItsLog()
        ' The log is deleted first, so finding it shows that this run wrote it.
        Dim Log As String = IO.Path.Combine(Main.GetFileSaveDirectory, "ScreenGrabberLog.txt")
        If IO.File.Exists(Log) Then IO.File.Delete(Log)
        Dim P As Process = Process.Start(New ProcessStartInfo("mono", "ScreenGrab.exe") With {.WorkingDirectory = Bin, .UseShellExecute = False})
        Try
            Dim Started As Boolean = False
            ' Waits up to 60 × 500 ms = 30 s for the log to have content.
            For i As Integer = 1 To 60
                Threading.Thread.Sleep(500)
                If IO.File.Exists(Log) AndAlso New IO.FileInfo(Log).Length > 0 Then Started = True : Exit For
            Next
            ' One more second, then the process must still be running, so it stays up in the tray
            ' rather than exiting.
            Threading.Thread.Sleep(1000)
            Assert.True(Started)
            Assert.False(P.HasExited)
            Dim Text As String = IO.File.ReadAllText(Log)
            Assert.StartsWith("<html>", Text)
            Assert.Contains(", SG v", Text)
        Finally
            P.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub RegisterRefusesAMadeUpKeyAndStoresNothing()
        Dim Reg As New SydaRa.RegistryEditor(Main.RegistryPath)
        Dim Lv As New LicenseValidator
        ' Kept so the test can show that the stored value did not change.
        Dim Before As String = Reg.GetKey(Lv.RegistryKey)
        Dim F As New LicenseManager.EnterKeyForm(Reg, Lv)
        F.Show()
        F.TxtName.Text = "Acme Ltd"
        F.TxtKey.Text = "ABCD-1234-EFGH-5678"
        ' OK validates the key, and only a key that validates is written. The form takes the
        ' trimmed name whether or not the key validates.
        F.BtnOK.PerformClick()
        Assert.Equal(Before, Reg.GetKey(Lv.RegistryKey))
        Assert.Equal("Acme Ltd", Lv.ExpectedLicensedTo)
        Assert.False(Main.CheckLicense(False))
    End Sub

    <Fact>
    Public Sub CheckLicenseAndTheValidatorRefuseWhatIsNotAKey()
        Dim Reg As New SydaRa.RegistryEditor(Main.RegistryPath)
        Dim Lv As New LicenseValidator
        Dim Before As String = Reg.GetKey(Lv.RegistryKey)
        Try
            ' A value that is not a key is stored. Finally puts back whatever was there before.
            Reg.SetKey(Lv.RegistryKey, "bm90IGEga2V5")
            Assert.False(Main.CheckLicense(False))
        Finally
            Reg.SetKey(Lv.RegistryKey, Before)
        End Try
        Assert.False(Lv.Validate("not a key"))
        ' Decodes, but is too short to hold a count, a date and a name.
        Assert.False(Lv.Validate(New SydaRa.Encryption.ASCII().Encrypt("0001")))
        ' A failed Validate leaves NumberOfLicenses at 0.
        Assert.Equal(0, Lv.NumberOfLicenses)
    End Sub

    <Fact>
    Public Sub AFullLogIsUploadedToTheVendorServiceAndCleared()
        ' GetTempFileName creates the file, so it is deleted to give the listener a path with no
        ' file behind it.
        Dim Path As String = IO.Path.GetTempFileName
        IO.File.Delete(Path)
        Dim Marker As String = "marker " & Guid.NewGuid.ToString
        ' Main's limit, so that the form shows and uploads a log as full as the program's.
        Dim L As New HTMLTraceListener(Path, 1000000)
        Dim Full As Integer = 0
        ' Counts LogFull events, so the loop below stops at the first one.
        AddHandler L.LogFull, Sub() Full += 1
        ' Under Mono an exception's text breaks its lines with a bare line feed, which the listener leaves as it is.
        L.WriteLine("error> first line" & vbLf & Marker)
        Assert.Equal(0, Full)
        Do
            ' Lines of over 100 characters are written until the log reports full, after more than
            ' a million bytes.
            L.WriteLine("a line of the log " & New String("x"c, 100))
        Loop Until Full = 1
        Assert.True(L.GetTraceBytes > 1000000)

        ' The form must open within 10 s even with a log of a million bytes.
        Dim Opening As Stopwatch = Stopwatch.StartNew
        Dim F As New UploadTraceForm(L, True, False)
        F.Show()
        Assert.InRange(Opening.ElapsedMilliseconds, 0, 10000)
        ' The bare line feed splits the text, so the marker shows as a list item of its own.
        Assert.Contains(Marker, F.LstTrace.Items.Cast(Of String))
        F.BtnUpload.PerformClick()
        Assert.Equal("The error log has been uploaded. Thank you.", F.LblMessage.Text)
        ' Three folders up from Bin is the service's App_Data/traces.txt, which UploadTrace
        ' appends to.
        Assert.Contains(Marker, IO.File.ReadAllText(IO.Path.Combine(Bin, "../../../stubs/VendorService/App_Data/traces.txt")))
        ' A successful upload empties the current trace.
        Assert.Equal("", L.GetCurrentTrace())
        F.ChkNeverNotify.Checked = True
        Assert.True(F.NeverNotifyErrorLog)
        F.Close()
        L.Dispose()
    End Sub

    <Fact>
    Public Sub TraceListenerWritesItsHeaderOnceAndColoursInfoAndErrorLines()
        Dim Path As String = IO.Path.GetTempFileName
        IO.File.Delete(Path)
        ' The third argument is the heading each opening of the listener writes as an h1.
        Dim L As New HTMLTraceListener(Path, 30000, "Session")
        L.WriteLine("info> disk ok")
        L.WriteLine("error> disk full")
        L.WriteLine("plain <b>")
        L.Dispose()
        L = New HTMLTraceListener(Path, 30000, "Session")
        Dim Text As String = L.GetCurrentTrace()
        L.Dispose()
        ' One "<html>" after two openings shows the header is written only for a new file. The
        ' heading, in contrast, is written at each opening.
        Assert.Equal(1, Text.Split(New String() {"<html>"}, StringSplitOptions.None).Length - 1)
        Assert.Equal(2, Text.Split(New String() {"<h1>Session</h1>"}, StringSplitOptions.None).Length - 1)
        ' The info> and error> prefixes are dropped and set the line's colour, and unprefixed
        ' lines take the third colour. The text is HTML-encoded and each line ends in <br>.
        Assert.Contains("<font color=0000CC>disk ok<br></font>", Text)
        Assert.Contains("<font color=CC0000>disk full<br></font>", Text)
        Assert.Contains("<font color=000000>plain &lt;b&gt;<br></font>", Text)

        ' A listener of one type gathers only that type's messages.
        Dim Errors As New TraceTypeListener("error")
        Errors.WriteLine("info> disk ok")
        Errors.WriteLine("error> disk full")
        ' Only error> lines are kept, without their prefix and with a newline added.
        Assert.Equal("disk full" & vbNewLine, Errors.GetCurrentTrace)
    End Sub

    ' ---- The canvas (jobs 2, 4-11, 13)

    <Fact>
    Public Sub GrabScreenOpensACanvasWithTheScreenAndItsToolbox()
        Dim Img As Image = SydaRa.Graphics.ScreenGrab2.CaptureScreen()
        ' The capture covers the whole virtual screen, which spans every monitor.
        Assert.Equal(SystemInformation.VirtualScreen.Size, Img.Size)
        Dim C As Canvas2 = Main.InitialiseCanvas(Img)
        C.LoadCanvas(Img)
        Assert.True(C.Visible)
        Assert.Equal(SystemInformation.VirtualScreen.Size, C.PBCanvas.Size)
        Assert.Equal(New Rectangle(Point.Empty, Img.Size), Background(C).GetBounds)
        ' The toolbox is owned by the canvas and shown with it.
        Assert.True(C.OwnedForms.Any(Function(F) TypeOf F Is ToolboxForm AndAlso F.Visible))
        C.Close()
    End Sub

    <Fact>
    Public Sub CommentIsDrawnEditedStyledAndGivenArrows()
        Dim C As Canvas2 = NewCanvas()
        ' MIDraw picks the comment tool. The drag both draws a comment and selects it, and the
        ' background makes the count 2.
        C.MIDraw.PerformClick()
        Drag(C, 500, 400, 700, 480)
        Dim D As DrawableComment = Assert.IsType(Of DrawableComment)(C.Pic.SelectedDrawable)
        Assert.Equal(2, C.Pic.Drawables.Count)

        ' The watcher is set up before Enter, because Enter opens a modal TextPrompt that blocks
        ' until Save is clicked.
        WhenOpen(Function(F) TypeOf F Is TextPrompt,
            Sub(F)
                CType(F, TextPrompt).EnteredText = "Look here"
                CType(F, TextPrompt).BtnSave.PerformClick()
            End Sub)
        Key(C, Keys.Enter)
        Assert.Equal("Look here", D.Text)

        C.MIAddArrow.PerformClick()
        ' A new comment starts with one arrow, so adding one makes 2.
        Assert.Equal(2, D.ArrowPaths.Count)
        C.MIRemoveArrow.PerformClick()
        Assert.Equal(1, D.ArrowPaths.Count)
        C.MICommentTypeSpeechBubble.PerformClick()
        Assert.Equal(DrawableComment.CommentTypes.SpeechBubble, D.CommentType)
        ' Choosing a type also stores it as the default for new comments.
        Assert.Equal("SpeechBubble", Main.Settings.GetSetting(ScreenGrabSettings.Keys.DefaultCommentType))
        ' Leaves the shared default comment type at Arrow, so later canvases do not start with
        ' speech bubbles.
        C.MICommentTypeArrow.PerformClick()
        C.Close()
    End Sub

    <Fact>
    Public Sub MarqueeCropsAndBlursTheScreenshotAndReloadUndoesThem()
        Dim C As Canvas2 = NewCanvas()
        C.MIMarquee.PerformClick()
        ' The picture's top-left sits at (440, 362), so this drag covers picture x 100 to 300 and
        ' y 38 to 138, across the red and blue edge.
        Drag(C, 540, 400, 740, 500)
        C.MIBlurSelection.PerformClick()
        Dim Img As Bitmap = CType(Background(C).Img, Bitmap)
        Assert.Equal(New Size(400, 300), Img.Size)
        ' Across the red and blue edge at x = 200 the colours now mix; outside the area they don't.
        Dim Edge As Color = Img.GetPixel(199, 100)
        Assert.True(Edge.R < 255 AndAlso Edge.B > 0)
        Assert.Equal(Color.Red.ToArgb, Img.GetPixel(199, 10).ToArgb)
        ' Blurring changes the background in place and removes the marquee, leaving only the
        ' background.
        Assert.Equal(1, C.Pic.Drawables.Count)

        Drag(C, 540, 400, 740, 500)
        C.MICropSelection.PerformClick()
        ' The same area cropped is 200 x 100. It keeps its place on the canvas at (540, 400).
        Assert.Equal(New Size(200, 100), Background(C).Img.Size)
        Assert.Equal(New Point(540, 400), New Point(Background(C).X1, Background(C).Y1))
        C.MIReloadScreenshot.PerformClick()
        ' Reload puts back the 400 x 300 original after both the crop and the blur.
        Assert.Equal(New Size(400, 300), Background(C).Img.Size)
        C.Close()
    End Sub

    <Fact>
    Public Sub PenDrawsAFreehandStroke()
        Dim C As Canvas2 = NewCanvas()
        C.MIPen.PerformClick()
        Drag(C, 500, 400, 600, 450)
        Dim P As DrawablePen = Assert.IsType(Of DrawablePen)(C.Pic.Drawables(1))
        Assert.True(P.Points.Length > 1)
        ' A stroke drawn up and to the left is bounded from its last point to its first.
        Drag(C, 700, 500, 640, 470)
        ' The stroke's bounds start at (640, 470) and are 60 wide and 30 high, from a drag that
        ' ran the other way.
        Assert.Equal(New Rectangle(640, 470, 60, 30), CType(C.Pic.Drawables(2), DrawablePen).GetBounds)
        C.Close()
    End Sub

    <Fact>
    Public Sub MagnifierEnlargesTheScreenshotAtEachLevel()
        Dim C As Canvas2 = NewCanvas()
        C.MIZoom.PerformClick()
        Drag(C, 600, 450, 660, 510)
        Dim Z As DrawableZoom = Assert.IsType(Of DrawableZoom)(C.Pic.SelectedDrawable)
        Assert.NotNull(Z.ImgToMagnify)
        ' The last level clicked is 150%. Each level's text, such as "200%", gives the expected
        ' scale, here 2.0.
        For Each Level As MenuItem In New MenuItem() {C.MiZoom200, C.MiZoom300, C.MiZoom500, C.MIZoom150}
            Level.PerformClick()
            Assert.Equal(CDbl(Level.Text.Replace("%", "")) / 100, Z.Scale)
        Next
        C.Close()
    End Sub

    <Fact>
    Public Sub ItemsAreSelectedMovedResizedLayeredDeletedAndUndone()
        Dim C As Canvas2 = NewCanvas()
        Try
            C.MIMarquee.PerformClick()
            ' Two marquees: (500, 400) to (560, 440) and (600, 400) to (660, 440).
            Drag(C, 500, 400, 560, 440)
            Drag(C, 600, 400, 660, 440)
            Dim First As Drawable = CType(C.Pic.Drawables(1), Drawable)
            Dim Second As Drawable = CType(C.Pic.Drawables(2), Drawable)

            ' A drag inside the first one selects it and moves it by (10, 10), to (510, 410) with
            ' size 60 x 40.
            Drag(C, 530, 420, 540, 430)
            Assert.Same(First, C.Pic.SelectedDrawable)
            Assert.Equal(New Rectangle(510, 410, 60, 40), First.GetBounds)
            ' (570, 450) is the moved marquee's bottom-right corner, so this drag resizes it by 10
            ' each way, to 70 x 50.
            Drag(C, 570, 450, 580, 460)
            Assert.Equal(New Rectangle(510, 410, 70, 50), First.GetBounds)
            Key(C, Keys.Left)
            Key(C, Keys.Up)
            ' Each arrow key moves the item by one pixel.
            Assert.Equal(New Point(509, 409), First.GetBounds.Location)

            C.MIBringToFront.PerformClick()
            ' Bring to front moves it to the last index. Send to back puts it at index 1, after
            ' the background, not at 0.
            Assert.Same(First, C.Pic.Drawables(2))
            C.MISendToBack.PerformClick()
            Assert.Same(First, C.Pic.Drawables(1))

            C.Pic.SelectedDrawable = Second
            Key(C, Keys.Delete)
            Assert.Equal(2, C.Pic.Drawables.Count)
            Key(C, Keys.Control Or Keys.Z)
            Assert.Equal(3, C.Pic.Drawables.Count)
            ' Escape clears the selection, so the Delete after it removes nothing.
            Key(C, Keys.Escape)
            Key(C, Keys.Delete)
            Assert.Equal(3, C.Pic.Drawables.Count)

            C.MIFullScreen.PerformClick()
            ' Full screen is a toggle that is stored. Whichever way the form ends up, the stored
            ' setting must match it.
            Assert.Equal(C.FormBorderStyle = FormBorderStyle.None, SydaRa.Conversion.ToBoolean(Main.Settings.GetSetting(ScreenGrabSettings.Keys.DisplayFullWindow)))
            C.MIViewToolbox.PerformClick()
            Assert.False(C.OwnedForms.Any(Function(F) F.Visible))
            ' The next canvas keeps the toolbox hidden; showing it again is kept too.
            Dim NextCanvas As Canvas2 = NewCanvas()
            Assert.False(NextCanvas.OwnedForms.Any(Function(F) F.Visible))
            ' Shows the toolbox again, so the stored choice does not hide it from later tests.
            NextCanvas.MIViewToolbox.PerformClick()
            NextCanvas.Close()
        Finally
            C.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FinishClosesTheCanvasAndKeepsItsDocument()
        ' Clears saved documents so the single document counted below is this canvas's.
        ClearSavedDocuments()
        Dim C As Canvas2 = NewCanvas()
        C.MIFinish.PerformClick()
        Assert.True(C.IsDisposed)
        Assert.Single(SavedDocuments)
    End Sub

    <Fact>
    Public Sub SaveToFileWritesTheWatermarkedAreaInTheFormatOfItsExtension()
        Dim C As Canvas2 = NewCanvas()
        ' A folder that does not exist: the reason is shown, and the canvas stays open.
        Dim Shown As String = Nothing
        Dim Closer As Timer = WhenOpen(Function(F) F.GetType.Name = "MessageBoxForm",
            Sub(Box)
                ' Mono's message box keeps its text in this field.
                Shown = CStr(Box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box))
                Box.Close()
            End Sub)
        ' The path's GUID folder does not exist, so saving fails. The reason is shown in a message
        ' box and the canvas stays open.
        CallPrivate(C, "SaveScreenshot", IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString, "shot.png"))
        Closer.Dispose()
        Assert.False(C.IsDisposed)
        Assert.StartsWith("Your image could not be saved: ", Shown)
        Dim Path As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".png")
        CallPrivate(C, "SaveScreenshot", Path)
        Assert.True(C.IsDisposed)
        Using Saved As New Bitmap(Path)
            Assert.Equal(Imaging.ImageFormat.Png.Guid, Saved.RawFormat.Guid)
            ' One pixel larger on each side than the 400 x 300 picture, matching the picture's
            ' padded bounds.
            Assert.Equal(New Size(402, 302), Saved.Size)
            ' Unregistered: the watermark's box covers the top of the picture.
            Assert.NotEqual(Color.Red.ToArgb, Saved.GetPixel(100, 10).ToArgb)
            ' Near the bottom the red half shows through.
            Assert.Equal(Color.Red.ToArgb, Saved.GetPixel(100, 290).ToArgb)
        End Using
        ' The saved file is also put on the clipboard as a file-drop list.
        Assert.Equal(Path, CType(Clipboard.GetDataObject.GetData(DataFormats.FileDrop), String())(0))
        ' Through the menu's dialog: the name is typed and Open clicked, and the canvas closes too.
        C = NewCanvas()
        Path = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".bmp")
        Dim Picker As Timer = WhenOpen(Function(F) F.Text = "Save screenshot...",
            Sub(Dialog)
                ' The dialog's name box still shows the default "Screenshot", which is replaced
                ' with the full path.
                Dialog.Controls.OfType(Of ComboBox).First(Function(B) B.Text = "Screenshot").Text = Path
                CType(Dialog.AcceptButton, Button).PerformClick()
            End Sub)
        C.MISaveToFile.PerformClick()
        Picker.Dispose()
        ' Pumps messages once more so the canvas can finish closing after the dialog.
        Application.DoEvents()
        Assert.True(IO.File.Exists(Path))
        Assert.True(C.IsDisposed)
    End Sub

    <Fact>
    Public Sub EveryCloseKeepsADocumentAndAtMostTwelveStay()
        ClearSavedDocuments()
        ' Twelve old documents, written 19 days ago down to 8 days ago, so old1 is the oldest.
        For i As Integer = 1 To 12
            Dim Old As String = IO.Path.Combine(Main.GetFileSaveDirectory, "old" & i & ".fensarex")
            IO.File.WriteAllText(Old, "<screenshot />")
            IO.File.SetLastWriteTime(Old, Date.Now.AddDays(-20 + i))
        Next
        Dim C As Canvas2 = NewCanvas()
        ' Ctrl+S saves a thirteenth, and the oldest is removed to keep twelve.
        Key(C, Keys.Control Or Keys.S)
        Dim Files As IO.FileInfo() = SavedDocuments()
        Assert.Equal(12, Files.Length)
        Assert.DoesNotContain(Files, Function(F) F.Name = "old1.fensarex")
        ' Pic.FileName is where the canvas saved its document.
        Dim Saved As String = C.Pic.FileName
        Dim Doc As New Xml.XmlDocument
        Doc.Load(Saved)
        Assert.NotNull(Doc.SelectSingleNode("screenshot/DrawablePicture"))
        Assert.NotNull(Doc.SelectSingleNode("screenshot/originalimage/DrawableImg"))
        C.Close()
        ' Closing keeps the saved document.
        Assert.True(IO.File.Exists(Saved))
        ClearSavedDocuments()
    End Sub

    <Fact>
    Public Sub ChangedSettingsApplyToOpenCanvases()
        Dim C As Canvas2 = NewCanvas()
        Main.Settings.SetSetting(ScreenGrabSettings.Keys.BorderColor, Color.Green.ToArgb.ToString)
        Main.Settings.SetSetting(ScreenGrabSettings.Keys.DisplayFullWindow, "True")
        ' The default tool is stored as the enum's integer, in text.
        Main.Settings.SetSetting(ScreenGrabSettings.Keys.DefaultTool, CInt(DrawablePicture.PenStates.pen).ToString)
        Try
            ' OnSettingsChanged applies the stored settings to canvases that are already open.
            Main.OnSettingsChanged()
            Assert.Equal(Color.Green.ToArgb, Background(C).BorderPen.Pen.Color.ToArgb)
            Assert.Equal(FormBorderStyle.None, C.FormBorderStyle)
            ' No tool was picked, so the new default tool, the pen, draws.
            Drag(C, 500, 400, 560, 440)
            Assert.IsType(Of DrawablePen)(C.Pic.Drawables(1))
        Finally
            ' Finally resets the three settings changed above, whatever the asserts did.
            Main.Settings.SetSetting(ScreenGrabSettings.Keys.BorderColor, "")
            Main.Settings.SetSetting(ScreenGrabSettings.Keys.DisplayFullWindow, "")
            Main.Settings.SetSetting(ScreenGrabSettings.Keys.DefaultTool, "")
            C.Close()
        End Try
    End Sub

    ' ---- Load (job 12)

    <Fact>
    Public Sub LoadListsDocumentsNewestFirstAndReopensTheChosenOne()
        ClearSavedDocuments()
        Dim Older As Canvas2 = NewCanvas()
        Older.MIPen.PerformClick()
        Drag(Older, 500, 400, 600, 450)
        Older.Close()
        ' Waits over a second so the two documents' write times order them.
        Threading.Thread.Sleep(1100)
        NewCanvas().Close()

        Dim Listed As String() = Nothing
        WhenOpen(Function(Found) TypeOf Found Is LoadScreenshotForm,
            Sub(Found)
                Dim F As LoadScreenshotForm = CType(Found, LoadScreenshotForm)
                Dim Items As FilePreview() = F.PnlFiles.Controls.Cast(Of FilePreview).ToArray
                Listed = Items.Select(Function(I) I.FileName).ToArray
                ' The newest document is selected when the list opens. Clicking the second one
                ' moves the selection to it alone.
                Assert.True(Items(0).IsSelected)
                CallPrivate(Items(1), "OnClick", EventArgs.Empty)
                Assert.True(Items(1).IsSelected AndAlso Not Items(0).IsSelected)
                ' Okay reopens the selected document, the older one, which has the pen stroke.
                F.BtnOkay.PerformClick()
            End Sub)
        ' The list is modal, so the watcher above does its checks before this call returns.
        Main.ShowFileList()

        Dim Files As IO.FileInfo() = SavedDocuments.OrderByDescending(Function(F) F.LastWriteTime).ToArray
        Assert.Equal(Files.Select(Function(F) F.FullName).ToArray, Listed)
        ' Single also checks that exactly one canvas is open after the reload.
        Dim Reopened As Canvas2 = Application.OpenForms.OfType(Of Canvas2).Single
        Try
            Assert.IsType(Of DrawablePen)(Reopened.Pic.Drawables(1))
            ' The reopened document keeps the 400 x 300 original image.
            Assert.Equal(New Size(400, 300), Reopened.OriginalImage.Size)
        Finally
            Reopened.Close()
            ClearSavedDocuments()
        End Try
    End Sub

End Class
