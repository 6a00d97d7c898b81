''' <summary>
''' Runs the program from a tray icon, and the form itself stays hidden. The constructor builds a
''' NotifyIcon, and the actions on its context menu mostly hand off to Main. A screen capture goes
''' to a new canvas. Load opens the file list. Settings and Register open modal dialogs and then ask
''' Main to reapply settings or recheck the license. When the form closes, the tray icon is hidden
''' and disposed before the form disposes itself.
''' </summary>
Public Class SystemTrayForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.InitialiseSystemTray()
    End Sub

    ''' <summary>
    ''' These are created in InitialiseSystemTray, not by the designer. Because they are declared
    ''' WithEvents, the Handles clauses below start receiving events once the fields are assigned.
    ''' </summary>
    Private WithEvents SystemTrayIcon As System.Windows.Forms.NotifyIcon
    Private WithEvents IconMenu As System.Windows.Forms.ContextMenu
    Private WithEvents STRegister As System.Windows.Forms.MenuItem
    Protected WithEvents STLoad As System.Windows.Forms.MenuItem
    Private WithEvents STGrabScreen As System.Windows.Forms.MenuItem
    Private WithEvents STSettings As System.Windows.Forms.MenuItem
    Private WithEvents STExit As System.Windows.Forms.MenuItem
    Private WithEvents STGarbage As System.Windows.Forms.MenuItem

    ' We hide this form when it loads
    Private Sub SystemTrayForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form only exists to own the tray icon, so the tray stays the only visible interface.
        Me.Visible = False
    End Sub

    Private Sub InitialiseSystemTray()
        'Create the System tray icon and associate it with our context menu
        SystemTrayIcon = New System.Windows.Forms.NotifyIcon
        SystemTrayIcon.Text = "SydaRa Screen Grabber"
        ' Reuses the form's icon, so the tray shows whatever icon is set on this form.
        SystemTrayIcon.Icon = Me.Icon
        SystemTrayIcon.Visible = True

        'This is the context menu for the icon
        IconMenu = New System.Windows.Forms.ContextMenu
        STGrabScreen = New System.Windows.Forms.MenuItem("&Grab Screen! (PrtSc)")
        IconMenu.MenuItems.Add(STGrabScreen)
        STLoad = New System.Windows.Forms.MenuItem("&Load")
        IconMenu.MenuItems.Add(STLoad)
        ' A caption of "-" draws a separator between the capture and load items and the items
        ' after it.
        IconMenu.MenuItems.Add("-")

        STRegister = New System.Windows.Forms.MenuItem("&Register")
        IconMenu.MenuItems.Add(STRegister)
        STSettings = New System.Windows.Forms.MenuItem("&Settings")
        IconMenu.MenuItems.Add(STSettings)
        STGarbage = New System.Windows.Forms.MenuItem("Collect Garbage")
        STExit = New System.Windows.Forms.MenuItem("E&xit")
        IconMenu.MenuItems.Add(STExit)

        ' Attached after all the items have been added.
        SystemTrayIcon.ContextMenu = IconMenu
    End Sub

    Private Sub STGrabScreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles STGrabScreen.Click
        Try
            Dim img As Image
            img = SydaRa.Graphics.ScreenGrab2.CaptureScreen
            ' Main builds the canvas for the captured image, and the image is then loaded into it.
            ' A failure in the capture or in either step is caught below, which logs the full
            ' exception and shows only its message.
            Dim C As Canvas2 = Main.InitialiseCanvas(img)
            C.LoadCanvas(img)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            MsgBox("The file could not be loaded: " & ex.Message)
        End Try
    End Sub

    Private Sub STRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles STRegister.Click
        Dim ekf As LicenseManager.EnterKeyForm
        Dim key As String
        Dim lv As New LicenseValidator
        Dim re As New SydaRa.RegistryEditor(Main.RegistryPath)

        Try
            ' The stored key is read from the registry path that Main holds. It is validated
            ' against the licensee name from settings before the key-entry dialog opens, so the
            ' dialog starts from the validator's current state.
            key = re.GetKey(lv.RegistryKey)
            lv.ExpectedLicensedTo = Main.Settings.GetSetting(ScreenGrabSettings.Keys.LicensedTo)
            lv.Validate(key)
            ekf = New LicenseManager.EnterKeyForm(re, lv)
            ekf.ShowDialog()
            ' After the dialog closes, the validator's licensee name is written back to settings,
            ' and Main checks the license again.
            Main.Settings.SetSetting(ScreenGrabSettings.Keys.LicensedTo, lv.ExpectedLicensedTo)
            Main.CheckLicense(True)
        Catch ex As Exception
            ' Any exception, from the registry read through the recheck, produces this one message
            ' without being logged.
            MsgBox("Your license could not be validated. Please contact SydaRa Software", , Main.ApplicationTitle)
        Finally
            If ekf IsNot Nothing Then ekf.Dispose()
        End Try
    End Sub

    Private Sub STSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles STSettings.Click
        Dim sf As SettingsForm

        Try
            sf = New SettingsForm(Main.Settings)
            sf.ShowDialog(Me)
            ' Runs once the modal dialog closes, no matter which button closed it.
            Main.OnSettingsChanged()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            MsgBox("Your settings could not be saved: " & ex.Message)
        Finally
            If sf IsNot Nothing Then sf.Dispose()
        End Try
    End Sub

    Private Sub STExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles STExit.Click
        ' Closing raises the Closing event below, which removes the tray icon.
        Me.Close()
    End Sub

    Private Sub SystemTrayForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The tray icon goes first; left to Mono's finalizer, it can keep the process at full CPU.
        SystemTrayIcon.Visible = False
        SystemTrayIcon.Dispose()
        Me.Dispose()
    End Sub

    Private Sub STLoad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles STLoad.Click
        Main.ShowFileList()
    End Sub

    Private Sub STGarbage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles STGarbage.Click
        SydaRa.Objects.MemoryManagement.FlushMemory()
    End Sub
End Class
