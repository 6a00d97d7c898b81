Imports Xunit
Imports ScreenGrab
Imports SydaRa.Graphics.Drawable
Imports SydaRa.IO.Trace

''' <summary>
''' ScreenGrab as Main joins it. Forms share one display, so these run one at a time.
''' </summary>
<Collection("ScreenGrab")>
Public Class ScreenGrabTests

    Private Shared ReadOnly Bin As String = IO.Path.GetDirectoryName(GetType(Canvas2).Assembly.Location)

    Private Shared Function CallPrivate(ByVal Target As Object, ByVal Name As String, ParamArray Args() As Object) As Object
        Return Target.GetType.GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, Args)
    End Function

    ''' <summary>
    ''' A canvas as the tray's Grab Screen makes it, over a picture whose left half is red and
    ''' right half blue. The picture's top-left lands at (440, 362) of the 1280 x 1024 canvas.
    ''' </summary>
    Private Shared Function NewCanvas() As Canvas2
        Dim Bmp As New Bitmap(400, 300)
        Using G As Graphics = Graphics.FromImage(Bmp)
            G.Clear(Color.Blue)
            G.FillRectangle(Brushes.Red, 0, 0, 200, 300)
        End Using
        Dim C As Canvas2 = Main.InitialiseCanvas(Bmp)
        C.LoadCanvas(Bmp)
        Return C
    End Function

    Private Shared Sub Mouse(ByVal C As Canvas2, ByVal Kind As String, ByVal X As Integer, ByVal Y As Integer)
        Cursor.Position = C.PBCanvas.PointToScreen(New Point(X, Y))
        CallPrivate(C.PBCanvas, "On" & Kind, New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0))
    End Sub

    Private Shared Sub Drag(ByVal C As Canvas2, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        Mouse(C, "MouseDown", X1, Y1)
        Mouse(C, "MouseMove", (X1 + X2) \ 2, (Y1 + Y2) \ 2)
        Mouse(C, "MouseMove", X2, Y2)
        Mouse(C, "MouseUp", X2, Y2)
    End Sub

    Private Shared Sub Key(ByVal C As Canvas2, ByVal K As Keys)
        CallPrivate(C, "OnKeyDown", New KeyEventArgs(K))
    End Sub

    Private Shared Function Background(ByVal C As Canvas2) As DrawableImg
        Return CType(C.Pic.Drawables(0), DrawableImg)
    End Function

    Private Shared Function SavedDocuments() As IO.FileInfo()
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
        Dim Log As String = IO.Path.Combine(Main.GetFileSaveDirectory, "ScreenGrabberLog.txt")
        If IO.File.Exists(Log) Then IO.File.Delete(Log)
        Dim P As Process = Process.Start(New ProcessStartInfo("mono", "ScreenGrab.exe") With {.WorkingDirectory = Bin, .UseShellExecute = False})
        Try
            Dim Started As Boolean = False
            For i As Integer = 1 To 60
                Threading.Thread.Sleep(500)
                If IO.File.Exists(Log) AndAlso New IO.FileInfo(Log).Length > 0 Then Started = True : Exit For
            Next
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
        Dim Before As String = Reg.GetKey(Lv.RegistryKey)
        Dim F As New LicenseManager.EnterKeyForm(Reg, Lv)
        F.Show()
        F.TxtName.Text = "Acme Ltd"
        F.TxtKey.Text = "ABCD-1234-EFGH-5678"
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
            Reg.SetKey(Lv.RegistryKey, "bm90IGEga2V5")
            Assert.False(Main.CheckLicense(False))
        Finally
            Reg.SetKey(Lv.RegistryKey, Before)
        End Try
        Assert.False(Lv.Validate("not a key"))
        ' Decodes, but is too short to hold a count, a date and a name.
        Assert.False(Lv.Validate(New SydaRa.Encryption.ASCII().Encrypt("0001")))
        Assert.Equal(0, Lv.NumberOfLicenses)
    End Sub

    <Fact>
    Public Sub AFullLogIsUploadedToTheVendorServiceAndCleared()
        Dim Path As String = IO.Path.GetTempFileName
        IO.File.Delete(Path)
        Dim Marker As String = "marker " & Guid.NewGuid.ToString
        Dim L As New HTMLTraceListener(Path, 400)
        Dim Full As Integer = 0
        AddHandler L.LogFull, Sub() Full += 1
        L.WriteLine("error> " & Marker)
        Assert.Equal(0, Full)
        L.WriteLine(New String("x"c, 300))
        Assert.Equal(1, Full)

        Dim F As New UploadTraceForm(L, True, False)
        F.Show()
        Assert.Contains(Marker, F.TxtTrace.Text)
        F.BtnUpload.PerformClick()
        Assert.Equal("The error log has been uploaded. Thank you.", F.LblMessage.Text)
        Assert.Contains(Marker, IO.File.ReadAllText(IO.Path.Combine(Bin, "../../../stubs/VendorService/App_Data/traces.txt")))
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
        Dim L As New HTMLTraceListener(Path, 30000, "Session")
        L.WriteLine("info> disk ok")
        L.WriteLine("error> disk full")
        L.WriteLine("plain <b>")
        L.Dispose()
        L = New HTMLTraceListener(Path, 30000, "Session")
        Dim Text As String = L.GetCurrentTrace()
        L.Dispose()
        Assert.Equal(1, Text.Split(New String() {"<html>"}, StringSplitOptions.None).Length - 1)
        Assert.Equal(2, Text.Split(New String() {"<h1>Session</h1>"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("<font color=0000CC>disk ok<br></font>", Text)
        Assert.Contains("<font color=CC0000>disk full<br></font>", Text)
        Assert.Contains("<font color=000000>plain &lt;b&gt;<br></font>", Text)
    End Sub

End Class
