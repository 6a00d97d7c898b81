' Runs a screen grabber that sits in the system tray. Main refuses to start a second copy and
' attaches exit and unhandled-exception handlers. It then opens a size-limited HTML log, hooks the
' keyboard, may fade in a welcome form, and finally runs the tray form's message loop. A Print
' Screen press caught by the hook takes the bitmap from the clipboard and opens it in a new
' Canvas2 through InitialiseCanvas, and a saved screenshot picked from the file list opens the
' same way. The shared Settings object drives the welcome, Shift-key, log-notification and license
' behaviour. On application exit, Dispose unhooks the keyboard and releases the log.
Imports SydaRa.IO.Trace
Imports SydaRa.Graphics.Drawable

Module Main

    ''' <summary>
    ''' Declared WithEvents so that FileTrace_LogFull can handle its LogFull event. It is set in
    ''' SetupTraceListener and stays Nothing if that fails, which Dispose checks for.
    ''' </summary>
    Public WithEvents FileTrace As HTMLTraceListener
    Public FrmSystemTray As SystemTrayForm
    ''' <summary>
    ''' Declared WithEvents so that Keyboard_KeyPressed receives every hooked key. The hook must be
    ''' released in Dispose.
    ''' </summary>
    Private WithEvents Keyboard As KeyboardListener
    Public ApplicationTitle As String = "SydaRa Screen Grabber"
    Public Settings As New ScreenGrabSettings
    ''' <summary>
    ''' CheckLicense opens this registry location to read the stored license key.
    ''' </summary>
    Public RegistryPath As String = "ScreenGrabber"


    <STAThread()> Public Sub Main()

        'avert multiple instances of this program
        Try
            ' The check uses more than 1 because the list includes this running process itself. If
            ' the query fails, the error is only logged and start-up goes on.
            If Diagnostics.Process.GetProcessesByName("ScreenGrab").Length > 1 Then
                MsgBox(ApplicationTitle & " is already running and may be accessed via the System Tray, or by pressing the Print Screen (PrtSc) key on your keyboard", , ApplicationTitle)
                Exit Sub
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        'start up the application
        Try
            ' These are attached first so that errors in the rest of start-up reach
            ' OnUnhandledException and so that Dispose runs on exit.
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
            AddHandler Application.ApplicationExit, AddressOf OnApplicationExit

            ' This must come before the steps below so that their Trace messages land in the log
            ' file.
            SetupTraceListener()

            Keyboard = New KeyboardListener
            ' The hook is installed before the message loop starts, so Print Screen works as soon
            ' as the tray form runs.
            Keyboard.HookKeyboard()

            FrmSystemTray = New SystemTrayForm
            FrmSystemTray.Text = ApplicationTitle

            'display the welcome form
            If SydaRa.Conversion.ToBoolean(Settings.GetSetting(ScreenGrabSettings.Keys.HideWelcome)) = False Then
                Dim frm As New WelcomeForm
                ' The form starts fully transparent with a target opacity of 1 so that FadeIn can
                ' raise it. It is shown modeless so that Main carries on to Application.Run.
                frm.MaxOpacity = 1
                frm.Opacity = 0
                frm.Show()
                frm.BringToFront()
                frm.FadeIn()
            End If

        Catch ex As Exception
            ' A failed start shows this message. The tray form, if it was made, is still run
            ' below; without it there is nothing to run, and the program ends.
            MsgBox("Initialisation has encountered an error: " & ex.Message & ". This situation may be resolved by checking your settings file", , ApplicationTitle)
            If FrmSystemTray Is Nothing Then Exit Sub
        End Try

        'flush the memory
        Try
            SydaRa.Objects.MemoryManagement.FlushMemory()
        Catch ex As Exception
            Trace.WriteLine("Could not flush memory: " & ex.ToString)
        End Try

        'display the system tray form
        Try
            ' This blocks until the application exits. Hook events and canvas windows are all
            ' served from this loop.
            Application.Run(FrmSystemTray)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            MsgBox("The application encountered an error: " & ex.Message, , ApplicationTitle)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the load dialog modally and routes its LoadPicture event to OnFileSelected. The
    ''' Finally removes the handler and disposes the form on every path.
    ''' </summary>
    Public Sub ShowFileList()
        Dim frm As LoadScreenshotForm
        Try
            frm = New LoadScreenshotForm
            AddHandler frm.LoadPicture, AddressOf OnFileSelected
            frm.ShowDialog()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            MsgBox("Your files could not be displayed: " & ex.Message)
        Finally
            If Not (frm Is Nothing) Then
                RemoveHandler frm.LoadPicture, AddressOf OnFileSelected
                frm.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the drawing from screenshot/DrawablePicture and, optionally, the original image from
    ''' screenshot/originalimage/DrawableImg.
    ''' </summary>
    Private Sub OnFileSelected(ByVal XDoc As Xml.XmlDocument)
        Try
            Dim can As Canvas2
            Dim el As Xml.XmlElement = XDoc.SelectSingleNode("screenshot/DrawablePicture")
            Dim dbPicture As SydaRa.Graphics.Drawable.DrawablePicture = SydaRa.Objects.Serialization.Deserialize(el, GetType(SydaRa.Graphics.Drawable.DrawablePicture))
            Dim Original As New SydaRa.Graphics.Drawable.DrawableImg
            ' The empty Catch makes the original image optional. If that node is missing or fails
            ' to deserialise, the new DrawableImg made above is kept and the canvas starts from
            ' its Img.
            Try
                el = XDoc.SelectSingleNode("screenshot/originalimage/DrawableImg")
                Original = SydaRa.Objects.Serialization.Deserialize(el, GetType(SydaRa.Graphics.Drawable.DrawableImg))
            Catch : End Try

            can = InitialiseCanvas(Original.Img)
            ' The saved drawing is assigned after InitialiseCanvas so that it replaces whatever
            ' the canvas built from the image.
            can.Pic = dbPicture

            can.OriginalImage = Original.Img

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            MsgBox("Your file could not be loaded: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows, focuses, activates and raises the new canvas so it appears above other windows, and
    ''' returns it so callers can set more on it.
    ''' </summary>
    Public Function InitialiseCanvas(ByVal Img As Image) As Canvas2

        'force my canvas into control
        Dim NewCanvas As Canvas2

        NewCanvas = New Canvas2
        NewCanvas.InitialiseCanvas(Img)

        NewCanvas.Show()
        NewCanvas.Focus()
        NewCanvas.Activate()
        NewCanvas.BringToFront()

        Return NewCanvas

    End Function

    ''' <summary>
    ''' Validates the registry key stored under RegistryPath against the LicensedTo setting, and on
    ''' success writes that name back. ShowPrompt governs only the not-recognised, other-company and
    ''' success messages; the message in the Catch appears regardless.
    ''' </summary>
    Public Function CheckLicense(ByVal ShowPrompt As Boolean) As Boolean
        Dim Lv As New LicenseValidator
        Lv.ExpectedLicensedTo = Settings.GetSetting(ScreenGrabSettings.Keys.LicensedTo)
        Dim Reg As New SydaRa.RegistryEditor(RegistryPath)
        Try
            Dim strLicense As String = Reg.GetKey(Lv.RegistryKey)
            Lv.Validate(strLicense)
            'if the number of licenses is less than 1, they should be prompted, because the license in invalid
            If Lv.NumberOfLicenses < 1 Or Date.Compare(Date.Now, Lv.ExpiryDate) > 0 Then
                If ShowPrompt = True Then
                    MsgBox("The license key was not recognised", , ApplicationTitle)
                End If
                Return False
            End If
            'if the license has been generated for another company, they will be prompted
            If Lv.ExpectedLicensedTo.ToLower <> Lv.LicensedTo.ToLower Then
                If ShowPrompt = True Then
                    MsgBox("This license key has been generated for another company. Please contact SydaRa Software to register your own copy of this software", , ApplicationTitle)
                End If
                Return False
            End If

            Settings.SetSetting(ScreenGrabSettings.Keys.LicensedTo, Lv.ExpectedLicensedTo)

            If ShowPrompt = True Then
                MsgBox("Thankyou. Your software is now registered", , ApplicationTitle)
            End If
            Return True
        Catch ex As Exception
            MsgBox("Your license could not be validated. Please contact SydaRa Software", , ApplicationTitle)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Puts the log in a data folder beside the executable's folder, creating it if missing. For an
    ''' executable in C:\App\bin, the log goes to C:\App\data\ScreenGrabberLog.txt. Any error is
    ''' swallowed and the program runs without a file log.
    ''' </summary>
    Private Sub SetupTraceListener()
        Try
            Dim di As New IO.DirectoryInfo(System.IO.Path.GetDirectoryName(Application.ExecutablePath))
            di = di.Parent
            di = New IO.DirectoryInfo(di.FullName & "\data")
            If Not di.Exists Then di.Create()
            Dim FilePath As String = System.IO.Path.Combine(di.FullName, "ScreenGrabberLog.txt")
            FileTrace = New HTMLTraceListener(FilePath, 1000000)
            Trace.Listeners.Add(FileTrace)
            ' Writes a header with the date and product version so that each run's entries can be
            ' told apart.
            Trace.WriteLine(vbCrLf & "--" & Date.Now.ToString("d MMM yyyy") & ", SG v" & Application.ProductVersion.ToString)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same data folder as the log. The Static res caches the path after the first
    ''' success; if the lookup fails, the function returns "" and tries again on the next call.
    ''' </summary>
    Public Function GetFileSaveDirectory() As String
        Static res As String = ""
        If res = "" Then
            Try
                Dim di As New IO.DirectoryInfo(System.IO.Path.GetDirectoryName(Application.ExecutablePath))
                di = di.Parent
                di = New IO.DirectoryInfo(di.FullName & "\data")
                If Not di.Exists Then di.Create()
                res = di.FullName
            Catch ex As Exception
                Trace.WriteLine("Could not get file save directory: " & ex.ToString)
            End Try
        End If
        Return res
    End Function

    ''' <summary>
    ''' Each release sits in its own Try so that a failure to unhook the keyboard does not stop the
    ''' log from being disposed.
    ''' </summary>
    Public Sub Dispose()
        'Release resources
        Try
            If Not Keyboard Is Nothing Then Keyboard.UnhookKeyboard()
        Catch ex As Exception
            Trace.WriteLine("Could not unhook keyboard: " & ex.ToString)
        End Try
        Try
            If Not FileTrace Is Nothing Then FileTrace.Dispose()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only logs the exception and does not stop termination. The inner Try keeps a logging failure
    ''' from raising again.
    ''' </summary>
    Public Sub OnUnhandledException(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        Try
            Dim ex As Exception = args.ExceptionObject
            Trace.WriteLine("UNHANDLED EXCEPTION: " & ex.ToString())
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OnApplicationExit(ByVal Obj As Object, ByVal E As EventArgs)
        Dispose()
    End Sub

    ''' <summary>
    ''' If NeverNotifyErrorLog is true, the log is cleared silently. Otherwise a dialog is shown and
    ''' the user's choice is saved, so that if they opt out, later LogFull events just clear the
    ''' log.
    ''' </summary>
    Private Sub FileTrace_LogFull() Handles FileTrace.LogFull
        'respond to the user settings with regard to notifying the user 
        If SydaRa.Conversion.ToBoolean(Settings.GetSetting(ScreenGrabSettings.Keys.NeverNotifyErrorLog)) = True Then
            'Clear the trace
            Try
                FileTrace.ClearLog()
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        Else
            'Notify the user, giving them the chance to upload the file.
            Dim Form As UploadTraceForm
            Try
                Form = New UploadTraceForm(FileTrace, True, SydaRa.Conversion.ToBoolean(Settings.GetSetting(ScreenGrabSettings.Keys.NeverNotifyErrorLog)))
                Form.ShowDialog()
                Settings.SetSetting(ScreenGrabSettings.Keys.NeverNotifyErrorLog, Form.NeverNotifyErrorLog.ToString)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                MsgBox("There was an error displaying the trace: " & ex.Message)
            Finally
                If Not (Form Is Nothing) Then Form.Dispose()
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Time of the last accepted Print Screen. Its default value is Date.MinValue, so the first
    ''' press always passes the two-second check.
    ''' </summary>
    Private LastKeypress As Date

    Private Sub Keyboard_KeyPressed(ByVal Hookstruct As KeyboardListener.KBDLLHOOKSTRUCT) Handles Keyboard.KeyPressed
        'prevent more than 1 print screen call every 2 seconds

        If Date.Compare(Date.Now, DateAdd(DateInterval.Second, 2, LastKeypress)) > 0 Then
            Try
                If Hookstruct.vkCode = Keys.PrintScreen Then
                    ' The time is stamped before the Shift check, so a press rejected for lacking
                    ' Shift still starts the two-second window.
                    LastKeypress = Date.Now
                    'handle shift keypress
                    Dim PressedShift As Boolean
                    If Not (KeyboardListener.GetAsyncKeyState(Keys.ShiftKey) = 0) Then PressedShift = True Else PressedShift = False
                    If SydaRa.Conversion.ToBoolean(Settings.GetSetting(ScreenGrabSettings.Keys.RequireShiftKey)) And Not (PressedShift) Then Exit Sub

                    ' Pauses half a second so that the capture made by the Print Screen key can
                    ' reach the clipboard before it is read.
                    Threading.Thread.Sleep(500)

                    ' Img is Nothing when the clipboard holds no bitmap, for example if the
                    ' capture has not arrived yet.
                    Dim Img As Image = Clipboard.GetDataObject.GetData(DataFormats.Bitmap)
                    If Img Is Nothing Then
                        MsgBox("The image could not be taken. Please try again")
                        Exit Sub
                    End If
                    Dim NewCanvas As Canvas2
                    NewCanvas = InitialiseCanvas(Img)

                    NewCanvas.LoadCanvas(Img)

                End If

            Catch ex As Exception
                MsgBox("The image could not be taken. Please try again", , ApplicationTitle)
                Trace.WriteLine("Could not grab window: " & ex.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies OpenForms into an array first so that the loop walks a fixed snapshot even if
    ''' UpdateSettings changes the open forms.
    ''' </summary>
    Public Sub OnSettingsChanged()
        'Update all the current image frames, with regard to whether the canvas should be displayed full image or not
        Dim Forms(Application.OpenForms.Count - 1) As Form
        CType(Application.OpenForms, ICollection).CopyTo(Forms, 0)
        For Each Frm As Form In Forms
            If TypeOf Frm Is Canvas2 Then DirectCast(Frm, Canvas2).UpdateSettings()
        Next
    End Sub

End Module
