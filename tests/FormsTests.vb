Imports Xunit
Imports SydaRa.Forms.Controls

''' <summary>
''' Sharing the ScreenGrab collection with ScreenGrabTests stops xUnit running the two classes in
''' parallel, since their forms share one display.
''' </summary>
<Collection("ScreenGrab")>
Public Class FormsTests

    ''' <summary>
    ''' The test assembly's folder, where the mail test looks for smtp.log.
    ''' </summary>
    Private Shared ReadOnly Bin As String = IO.Path.GetDirectoryName(GetType(FormsTests).Assembly.Location)

    ''' <summary>
    ''' This enum hides System.Windows.Forms.Keys inside this class, which is why the form test
    ''' spells that type out in full. Settings stores values under these names.
    ''' </summary>
    Private Enum Keys
        Colour
    End Enum

    ''' <summary>
    ''' Searches nested controls too. A missing name throws on the (0) index rather than returning
    ''' Nothing.
    ''' </summary>
    Private Shared Function Label(ByVal F As Form, ByVal Name As String) As String
        Return F.Controls.Find(Name, True)(0).Text
    End Function

    ''' <summary>
    ''' Pumps messages until the test holds or the time is up.
    ''' </summary>
    Private Shared Function WaitFor(ByVal Test As Func(Of Boolean), Optional ByVal Seconds As Integer = 5) As Boolean
        Dim Until As Date = Date.Now.AddSeconds(Seconds)
        ' The test is checked before the first pump, so a condition that already holds returns at
        ' once. The final Test() call lets a condition that becomes true right at the deadline
        ' still count.
        Do Until Test() OrElse Date.Now > Until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return Test()
    End Function

    ''' <summary>
    ''' Clicks the button, closing each message box that shows meanwhile so that none blocks the
    ''' test, and gives their titles.
    ''' </summary>
    Private Shared Function MessageBoxesOnClick(ByVal F As Form, ByVal Name As String) As List(Of String)
        Dim Shown As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread, and it still ticks while PerformClick sits
        ' in a message box's own modal loop. That loop is what lets this handler close the box.
        Dim Closer As New Timer With {.Interval = 100}
        AddHandler Closer.Tick,
            Sub()
                For Each Open As Form In Application.OpenForms
                    ' The message box's form class is not public, so it is matched by its type
                    ' name. Exit For closes at most one box per 100 ms tick.
                    If Open.GetType.Name = "MessageBoxForm" Then
                        Shown.Add(Open.Text)
                        Open.Close()
                        Exit For
                    End If
                Next
            End Sub
        Closer.Start()
        CType(F.Controls.Find(Name, True)(0), Button).PerformClick()
        ' Disposing stops the timer, so a box that opens after the click has returned is neither
        ' closed nor reported.
        Closer.Dispose()
        Return Shown
    End Function

    Private Shared Sub ClickColumn(ByVal LV As ListView, ByVal Column As Integer)
        ' OnColumnClick is protected and is reached by reflection. Invoking the base class's
        ' virtual method still runs an override in a subclass, so the click is handled as the list
        ' itself would handle it.
        GetType(System.Windows.Forms.ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(LV, New Object() {New ColumnClickEventArgs(Column)})
    End Sub

    Private Shared Function Column(ByVal LV As ListView, ByVal Index As Integer) As String()
        Return LV.Items.Cast(Of ListViewItem).Select(Function(I) I.SubItems(Index).Text).ToArray
    End Function

    <Fact>
    Public Sub ListViewColumnClicksSortEachColumnTypeBothWays()
        Dim LV As New ListView With {.View = View.Details}
        LV.CreateControl()
        LV.Columns.Add("Name") : LV.Columns.Add("When") : LV.Columns.Add("Size")
        ' Column 0 keeps the default text comparison. As text, "10" < "100" < "9", but the number
        ' column must give 9, 10, 100.
        LV.ColumnTypes(1) = ListView.ColumnType.DateValue
        LV.ColumnTypes(2) = ListView.ColumnType.NumberValue
        LV.Items.Add(New ListViewItem(New String() {"b", "2024-01-10", "9"}))
        LV.Items.Add(New ListViewItem(New String() {"c", "2023-12-31", "10"}))
        LV.Items.Add(New ListViewItem(New String() {"a", "2024-02-01", "100"}))

        ' The first click on a column sorts ascending and a second click on the same column
        ' reverses it. A click on another column starts ascending again, even straight after a
        ' descending sort.
        ClickColumn(LV, 0)
        Assert.Equal(New String() {"a", "b", "c"}, Column(LV, 0))
        ClickColumn(LV, 0)
        Assert.Equal(New String() {"c", "b", "a"}, Column(LV, 0))
        ClickColumn(LV, 1)
        Assert.Equal(New String() {"2023-12-31", "2024-01-10", "2024-02-01"}, Column(LV, 1))
        ClickColumn(LV, 2)
        Assert.Equal(New String() {"9", "10", "100"}, Column(LV, 2))
        ClickColumn(LV, 2)
        Assert.Equal(New String() {"100", "10", "9"}, Column(LV, 2))
    End Sub

    <Fact>
    Public Sub SendEmailFormMailsEachRecipientWithTheAttachmentAndReportsThemLastFirst()
        ' A GUID in the file name keeps runs apart. The file name is later looked for in the mail
        ' log.
        Dim Attachment As String = IO.Path.Combine(IO.Path.GetTempPath, "note-" & Guid.NewGuid.ToString("N") & ".txt")
        IO.File.WriteAllText(Attachment, "attached")
        Dim Subject As String = "Test " & Guid.NewGuid.ToString
        Dim Reported As String = Nothing
        ' Of "ann;b; ", only two addresses are sent to (1/2 and 2/2), so the blank entry after the
        ' last semicolon is skipped. The last argument is the earlier recipient list, which the
        ' reported list is expected to merge with.
        Dim F As New SydaRa.Forms.SendEmailForm("me@example.test", "ann@example.test;b@example.test; ", "127.0.0.1", Subject, "Hello", "Me", "gold@example.test;old@example.test;joann@example.test")
        AddHandler F.SettingsChanged, Sub(FromEmail, S, Signature, SMTP, Recipients) Reported = Recipients
        F.AddAttachment(Attachment)
        F.Show()
        ' Alt+S pressed while the first message is going out adds no second send.
        Dim Progress As New List(Of String)
        Dim Status As Control = F.Controls.Find("LblMessage", True)(0)
        AddHandler Status.TextChanged,
            Sub()
                Progress.Add(Status.Text)
                ' Alt+S is sent by reflection as soon as the first "Sending" status appears, which
                ' is in the middle of the send. The three-entry progress list then proves no
                ' second send began.
                If Progress.Count = 1 Then F.GetType.GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, New Object() {New KeyEventArgs(System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.S)})
            End Sub
        Assert.Empty(MessageBoxesOnClick(F, "BtnOK"))
        Assert.Equal({"Sending to ann@example.test (1/2)", "Sending to b@example.test (2/2)", "Message sent"}, Progress)
        Assert.True(F.Success)
        Assert.Equal("b@example.test;ann@example.test;gold@example.test;old@example.test;joann@example.test", Reported)
        Dim Log As String = IO.Path.Combine(Bin, "smtp.log")
        ' Splitting on the subject line gives 3 pieces when it occurs twice, which is one message
        ' per recipient. WaitFor allows for the log being written after the form reports success.
        Assert.True(WaitFor(Function() IO.File.ReadAllText(Log).Split(New String() {"Subject: " & Subject}, StringSplitOptions.None).Length = 3))
        Assert.Contains("filename=""" & IO.Path.GetFileName(Attachment) & """", IO.File.ReadAllText(Log))
    End Sub

    <Fact>
    Public Sub SendEmailFormAsksForAMissingFromAndSendsNothing()
        ' An empty from address.
        Dim F As New SydaRa.Forms.SendEmailForm("", "a@example.test", "127.0.0.1", "Nothing", "", "", "")
        F.Show()
        Assert.Equal({"Please check your settings"}, MessageBoxesOnClick(F, "BtnOK"))
        Assert.False(F.Success)
        ' The form stays open with Success False, so the user can correct the settings.
        Assert.True(F.Visible)
        F.Close()
    End Sub

    <Fact>
    Public Sub MDACPromptStatesTheRegistrysVersionOrAsksForAnUpdate()
        ' CreateSubKey opens the key or creates it. Finally removes only the value, and
        ' DeleteValue with False does not throw if the value is already gone.
        Dim Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\DataAccess")
        Try
            Key.SetValue("FullInstallVer", "2.81.1117.0")
            ' Flush writes the value out before the library reads it through its own handle.
            Key.Flush()
            ' "2.81.1117.0" reads as 2.81, so only its first two parts count. An empty value reads
            ' as -1.0.
            Assert.Equal(2.81, SydaRa.Forms.Library.MDACVersion)
            Dim F As New SydaRa.Forms.MDACPromptForm("Tests")
            F.Show()
            Assert.Contains("Your MDAC version is: 2.81", Label(F, "LblMessage"))
            F.Close()

            ' The lower version 2.5 turns the label into an update request that states the
            ' version.
            Key.SetValue("FullInstallVer", "2.5")
            Key.Flush()
            F = New SydaRa.Forms.MDACPromptForm("Tests")
            F.Show()
            Assert.Contains("you may need to update", Label(F, "LblMessage"))
            Assert.Contains("You are currently running v2.5", Label(F, "LblMessage"))
            F.Close()

            Key.SetValue("FullInstallVer", "")
            Key.Flush()
            Assert.Equal(-1.0, SydaRa.Forms.Library.MDACVersion)
        Finally
            Key.DeleteValue("FullInstallVer", False)
        End Try
    End Sub

    <Fact>
    Public Sub HighlightShowsBesideItsControlAndClosesAfterTenTicks()
        ' Manual start position keeps Location at 200, 200. The title must match the anchored name
        ' that xdotool searches for.
        Dim F As New Form With {.Text = "Highlight test", .Location = New Point(200, 200), .StartPosition = FormStartPosition.Manual}
        Dim Target As New Button With {.Location = New Point(100, 100), .Size = New Size(80, 30)}
        F.Controls.Add(Target)
        F.Show()
        ' HideTips is shared state, so it is set here and put back to False before the test ends.
        SydaRa.Forms.Highlight.HideTips = False
        SydaRa.Forms.Highlight.ShowTip(Target, "A tip", SydaRa.Forms.Highlight.HighlightAlign.Right)
        Dim Balloon As SydaRa.Forms.Highlight = SydaRa.Forms.Highlight.FrmHighlight
        Assert.True(Balloon.Visible)
        ' Right alignment puts the balloon's left edge at the target's right edge on screen: its
        ' screen X plus its width of 80.
        Assert.Equal(Target.PointToScreen(Point.Empty).X + Target.Width, Balloon.Left)
        ' Moved as a user moves it, through the X server.
        Process.Start("xdotool", "search --name ""^Highlight test$"" windowmove 250 200").WaitForExit()
        ' Moving the window by 50 pixels must take the balloon along. WaitFor waits for the move
        ' to arrive as a display event.
        Assert.True(WaitFor(Function() Balloon.Left = Target.PointToScreen(Point.Empty).X + Target.Width))
        ' The balloon is given up to 15 seconds to close on its own.
        Assert.True(WaitFor(Function() Balloon.IsDisposed, 15))

        SydaRa.Forms.Highlight.HideTips = True
        SydaRa.Forms.Highlight.ShowTip(Target, "A tip", SydaRa.Forms.Highlight.HighlightAlign.Right)
        ' With tips hidden, ShowTip makes no new balloon, so FrmHighlight still refers to the
        ' closed one.
        Assert.Same(Balloon, SydaRa.Forms.Highlight.FrmHighlight)
        SydaRa.Forms.Highlight.HideTips = False
        F.Close()
    End Sub

    <Fact>
    Public Sub SystemWorkingAdvancesUntilStopped()
        Dim F As New Form
        Dim W As New SydaRa.Forms.SystemWorking With {.Size = New Size(300, 40)}
        F.Controls.Add(W)
        F.Show()
        W.StartWorking()
        ' Count must pass 3 while the messages are pumped, which shows the control advancing.
        Assert.True(WaitFor(Function() W.Count > 3))
        W.StopWorking()
        Assert.True(WaitFor(Function() Not W.IsRunning))
        Dim Stopped As Integer = W.Count
        ' A condition that is never true just pumps messages for one second. Any timer still
        ' running would change Count in that time.
        WaitFor(Function() False, 1)
        Assert.Equal(Stopped, W.Count)
        F.Close()
    End Sub

    <Fact>
    Public Sub SettingsGiveDefaultsStoreValuesAndRecreateABrokenFile()
        ' A fresh GUID folder that does not exist yet, so the first read finds no file at all.
        Dim Path As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString, "settings.xml")
        Dim S As New SydaRa.Forms.Settings With {.PathToSettingsFile = Path}
        Assert.Equal("blue", S.GetSetting(Keys.Colour, "blue"))
        S.SetSetting(Keys.Colour, "red")
        ' A new Settings object reads the file itself, so this shows the value was written to
        ' disk.
        Assert.Equal("red", New SydaRa.Forms.Settings With {.PathToSettingsFile = Path}.GetSetting(Keys.Colour, "blue"))
        ' An unclosed element makes the file unreadable as XML. Reading it must still give the
        ' default.
        IO.File.WriteAllText(Path, "<Settings>")
        Assert.Equal("blue", New SydaRa.Forms.Settings With {.PathToSettingsFile = Path}.GetSetting(Keys.Colour, "blue"))
    End Sub

    <Fact>
    Public Sub FileAssociationWritesItsKeys()
        ' A unique type name keeps runs apart. Finally deletes both the type's key tree and the
        ' extension's key.
        Dim Type As String = "SydaRaTest." & Guid.NewGuid.ToString("N")
        Dim A As New SydaRa.Forms.Win32.FileAssociation(Type)
        A.SetExtension(".sydaratest")
        A.SetDescription("SydaRa test file")
        A.AddAction("open", "&Open")
        A.SetExtensionCommandLine("open", "ScreenGrab.exe ""%1""")
        A.SetDefaultAction("open")
        A.SetDefaultIcon("ScreenGrab.exe,0")
        Dim Root As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Try
            ' The extension's default value names the type. Under the type are the description,
            ' Shell's default action, the command at Shell\open\Command, and DefaultIcon.
            Assert.Equal(Type, Root.OpenSubKey(".sydaratest").GetValue(""))
            Assert.Equal("SydaRa test file", Root.OpenSubKey(Type).GetValue(""))
            Assert.Equal("open", Root.OpenSubKey(Type & "\Shell").GetValue(""))
            Assert.Equal("ScreenGrab.exe ""%1""", Root.OpenSubKey(Type & "\Shell\open\Command").GetValue(""))
            Assert.Equal("ScreenGrab.exe,0", Root.OpenSubKey(Type & "\DefaultIcon").GetValue(""))
        Finally
            Root.DeleteSubKeyTree(Type)
            Root.DeleteSubKeyTree(".sydaratest")
        End Try
    End Sub

End Class
