''' <summary>
''' A modal editor for a shared ScreenGrabSettings object. The constructor stores the object before
''' InitializeComponent runs. The Load handler then reads each key into the controls and falls back
''' to defaults for blank or unreadable values. The font, log and colour handlers change only the
''' controls. BtnOkay_Click is the only place that writes the controls back through SetSetting, so
''' Cancel or closing the form leaves the settings untouched. The keys must be read and written in
''' matching forms: inverted Booleans, an ARGB integer, an enum value and serialized font XML.
''' </summary>
Public Class SettingsForm

    Public Sub New(ByVal Settings As ScreenGrabSettings)
        MyBase.New()

        Me.Settings = Settings

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Settings As ScreenGrabSettings
    ''' <summary>
    ''' Fallback document font, used when no font is stored, when the stored XML cannot be turned
    ''' back into a font, or when the font dialog fails.
    ''' </summary>
    Private FontDefault As Font = New Font("Century Gothic", 8.5!, FontStyle.Regular, GraphicsUnit.Point)
    Private Sub SettingsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            With Me.Settings

                Me.ChkFullScreen.Checked = SydaRa.Conversion.ToBoolean(.GetSetting(ScreenGrab.ScreenGrabSettings.Keys.DisplayFullWindow))
                ' The setting is stored negated ("never notify"), so the checkbox shows the
                ' opposite; BtnOkay_Click negates it again when saving.
                Me.ChkNotifyErrorLog.Checked = Not SydaRa.Conversion.ToBoolean(.GetSetting(ScreenGrab.ScreenGrabSettings.Keys.NeverNotifyErrorLog))
                Dim border As String = .GetSetting(ScreenGrabSettings.Keys.BorderColor)
                Try
                    If border = "" Then
                        Me.PnlColor.BackColor = Color.Black
                    Else
                        ' The stored value is what BtnOkay_Click writes from ToArgb. For example,
                        ' -16777216 turns back into opaque black. Text that is not numeric makes
                        ' CInt throw, and the Catch falls back to black.
                        Me.PnlColor.BackColor = Color.FromArgb(CInt(border))
                    End If
                Catch
                    Me.PnlColor.BackColor = Color.Black
                End Try
                Dim showBorder As String = .GetSetting(ScreenGrabSettings.Keys.ShowBorder)
                If showBorder = "" Then
                    Me.ChkBorder.Checked = True
                Else
                    Me.ChkBorder.Checked = SydaRa.Conversion.ToBoolean(showBorder)
                End If
                ' Called directly so the colour panel's visibility matches the checkbox even if
                ' setting Checked raised no CheckedChanged event because the value did not change.
                ChkBorder_CheckedChanged(Nothing, Nothing)

                Dim defaultPenStateString As String = .GetSetting(ScreenGrabSettings.Keys.DefaultTool)
                ' A blank value selects the comment tool. A stored name that does not parse is
                ' logged, and the radio buttons keep their designer state.
                If defaultPenStateString <> "" Then
                    Try
                        ' Enum.Parse accepts the member name or its numeric text. A parsed value
                        ' outside the four cases below selects no radio button.
                        Dim defaultPenState As SydaRa.Graphics.Drawable.DrawablePicture.PenStates = CType([Enum].Parse(GetType(SydaRa.Graphics.Drawable.DrawablePicture.PenStates), defaultPenStateString), SydaRa.Graphics.Drawable.DrawablePicture.PenStates)
                        Select Case defaultPenState
                            Case SydaRa.Graphics.Drawable.DrawablePicture.PenStates.marquee
                                Me.RadCropTool.Checked = True
                            Case SydaRa.Graphics.Drawable.DrawablePicture.PenStates.comment
                                Me.RadCommentTool.Checked = True
                            Case SydaRa.Graphics.Drawable.DrawablePicture.PenStates.pen
                                Me.RadPenTool.Checked = True
                            Case SydaRa.Graphics.Drawable.DrawablePicture.PenStates.zoom
                                Me.RadZoomTool.Checked = True
                        End Select
                    Catch ex As Exception
                        Trace.WriteLine("Could not load penstate '" & defaultPenStateString & "': " & ex.ToString)
                    End Try
                Else
                    Me.RadCommentTool.Checked = True
                End If

                Dim documentFont As Font
                Try
                    Dim fontString As String = .GetSetting(ScreenGrabSettings.Keys.DocumentFont)
                    If fontString = "" Then
                        documentFont = FontDefault
                    Else
                        Dim xmlDoc As New Xml.XmlDocument
                        xmlDoc.LoadXml(fontString)
                        Dim serializableFont As SydaRa.Graphics.Serializable.SerializableFont
                        ' The first child node of the loaded document is handed to the
                        ' deserializer as the font element. Any failure while parsing or
                        ' deserializing falls through to FontDefault.
                        serializableFont = CType(SydaRa.Objects.Serialization.Deserialize(xmlDoc.ChildNodes(0), GetType(SydaRa.Graphics.Serializable.SerializableFont)), Global.SydaRa.Graphics.Serializable.SerializableFont)
                        documentFont = serializableFont.GetFont
                    End If
                Catch err As Exception
                    documentFont = FontDefault
                End Try
                Me.LblFont.Font = documentFont
                Me.LblFont.Text = documentFont.Name


            End With
        Catch err As Exception
            Trace.WriteLine(err.ToString)
        End Try

        ' Sits outside the Try, so the hotkey choice is still loaded when an earlier step fails,
        ' but an exception here is not caught. The two radio buttons are set as exact opposites.
        Me.RadPrintScreenOnly.Checked = Not SydaRa.Conversion.ToBoolean(Me.Settings.GetSetting(ScreenGrabSettings.Keys.RequireShiftKey))
        Me.RadShiftAndPrintScreen.Checked = Not Me.RadPrintScreenOnly.Checked
    End Sub

    Private Sub BtnOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOkay.Click
        Try
            With Me.Settings
                .SetSetting(ScreenGrabSettings.Keys.DisplayFullWindow, Me.ChkFullScreen.Checked)
                ' Negated back to the "never notify" form read in SettingsForm_Load.
                .SetSetting(ScreenGrabSettings.Keys.NeverNotifyErrorLog, Not (Me.ChkNotifyErrorLog.Checked))
                .SetSetting(ScreenGrabSettings.Keys.RequireShiftKey, Me.RadShiftAndPrintScreen.Checked)
                .SetSetting(ScreenGrabSettings.Keys.ShowBorder, Me.ChkBorder.Checked)
                ' Saves the colour even when the border is off, so turning the border back on
                ' later restores the same colour.
                .SetSetting(ScreenGrabSettings.Keys.BorderColor, Me.PnlColor.BackColor.ToArgb)
                ' The first checked radio button in this order wins. If none is checked, the
                ' previous DefaultTool value is left as it was.
                If Me.RadCommentTool.Checked Then
                    .SetSetting(ScreenGrabSettings.Keys.DefaultTool, SydaRa.Graphics.Drawable.DrawablePicture.PenStates.comment)
                ElseIf Me.RadCropTool.Checked Then
                    .SetSetting(ScreenGrabSettings.Keys.DefaultTool, SydaRa.Graphics.Drawable.DrawablePicture.PenStates.marquee)
                ElseIf Me.RadPenTool.Checked Then
                    .SetSetting(ScreenGrabSettings.Keys.DefaultTool, SydaRa.Graphics.Drawable.DrawablePicture.PenStates.pen)
                ElseIf Me.RadZoomTool.Checked Then
                    .SetSetting(ScreenGrabSettings.Keys.DefaultTool, SydaRa.Graphics.Drawable.DrawablePicture.PenStates.zoom)
                End If
                Dim fontData As SydaRa.Graphics.Serializable.SerializableFont = New SydaRa.Graphics.Serializable.SerializableFont(Me.LblFont.Font)
                Dim xmlNode As Xml.XmlElement
                xmlNode = SydaRa.Objects.Serialization.Serialize(fontData, "")
                ' Stores the outer XML text of the serialized label font. SettingsForm_Load parses
                ' it back with LoadXml and Deserialize.
                .SetSetting(ScreenGrabSettings.Keys.DocumentFont, xmlNode.OuterXml)
            End With
        Catch err As Exception
            Trace.WriteLine(err.ToString)
            ' The form still closes after this message. Settings written before the failure remain
            ' set.
            MsgBox("Your settings could not be saved: " & err.Message)
        End Try

        Me.Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub

    Private Sub BtnViewLog_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles BtnViewLog.LinkClicked
        Dim up As SydaRa.IO.Trace.UploadTraceForm = Nothing
        Try
            ' The last argument passes the current "never notify" state into the upload form. Its
            ' answer is copied back into the checkbox on the next line but is saved only through
            ' BtnOkay_Click.
            up = New SydaRa.IO.Trace.UploadTraceForm(Main.FileTrace, False, Not Me.ChkNotifyErrorLog.Checked)
            up.ShowDialog()
            Me.ChkNotifyErrorLog.Checked = Not up.NeverNotifyErrorLog
        Catch err As Exception
            Trace.WriteLine(err.ToString)
            MsgBox("There was an error displaying the trace: " & err.Message)
        Finally
            If Not up Is Nothing Then up.Dispose()
        End Try
    End Sub

    Private Sub BtnFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFont.Click
        Dim chosenFont As Font
        Dim dlg As FontDialog
        Try
            dlg = New FontDialog
            dlg.AllowVectorFonts = False
            dlg.AllowVerticalFonts = False
            dlg.FontMustExist = True
            dlg.ShowColor = False
            dlg.ShowEffects = False
            dlg.Font = Me.LblFont.Font
            dlg.ShowDialog()
            ' The dialog's Font is read whatever button closed it, so the label takes the current
            ' dialog font in either case.
            chosenFont = dlg.Font
        Catch err As Exception
            MsgBox("Your font could not be loaded: " & err.Message)
            chosenFont = FontDefault
        Finally
            If Not dlg Is Nothing Then dlg.Dispose()
        End Try
        Me.LblFont.Text = chosenFont.Name
        ' The label font is the working value that BtnOkay_Click serializes, so changing the font
        ' here changes what is saved.
        Me.LblFont.Font = chosenFont
    End Sub

    Private Sub PnlColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PnlColor.Click
        Dim dlg As ColorDialog
        Try
            dlg = New ColorDialog
            dlg.Color = Me.PnlColor.BackColor
            dlg.ShowDialog()
            ' The panel takes the dialog colour whatever the dialog result. BtnOkay_Click saves
            ' this BackColor as ARGB.
            Me.PnlColor.BackColor = dlg.Color
        Catch err As Exception
            MsgBox("Your color could not be loaded: " & err.Message)
            Trace.WriteLine(err.ToString)
        Finally
            If Not dlg Is Nothing Then dlg.Dispose()
        End Try
    End Sub

    Private Sub ChkBorder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBorder.CheckedChanged
        ' Hides the colour panel while the border is off, so no colour can be picked for a border
        ' that is not drawn.
        Me.PnlColor.Visible = Me.ChkBorder.Checked
    End Sub
End Class
