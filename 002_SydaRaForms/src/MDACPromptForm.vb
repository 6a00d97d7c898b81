''' <summary>
''' Tells the user about Microsoft Data Access Components and offers a download. On load, it reads
''' the MDAC version and installed status from Library and builds the message text. The download
''' button opens the download page, and Cancel closes the form. The constructor stores
''' ApplicationName before Load runs, so the messages can include it. NeverShowPromptAgain exposes
''' the reminder checkbox.
''' </summary>
Public Class MDACPromptForm
    Inherits System.Windows.Forms.Form

    Public ApplicationName As String = ""

    ''' <summary>
    ''' The checkbox holds the value, not a field, so get and set always reflect the control's
    ''' current state.
    ''' </summary>
    Public Property NeverShowPromptAgain() As Boolean
        Get
            Return ChkDoNotRemind.Checked
        End Get
        Set(ByVal Value As Boolean)
            ChkDoNotRemind.Checked = Value
        End Set
    End Property
    Public Sub New(ByVal ApplicationName As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' This is set in the constructor, before Load fires, so the Load handler already has the
        ' name when it builds its messages.
        Me.ApplicationName = ApplicationName
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub BtnDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDownload.Click

        Dim DownloadURL As String = "http://www.vendor-downloads.example/downloads/downloadmdac.aspx"
        Try
            System.Diagnostics.Process.Start(DownloadURL)
        Catch ex As Exception
            ' If Process.Start throws, for example because no handler opens the address, the user
            ' is shown the address to visit manually.
            MsgBox("Please visit " + DownloadURL + " to download the latest MDAC", MsgBoxStyle.OkOnly, "MDAC Download")
        End Try

    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub

    Private Sub MDACPromptForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim dMDACVersion As Double = Library.MDACVersion()
            If Library.MDACInstalled() = True Then
                LblMessage.Text = "Microsoft Data Access Components (MDAC) appear to be installed already on your computer:" + vbCrLf + vbCrLf + "Your MDAC version is: " & dMDACVersion & vbCrLf + vbCrLf
            Else
                LblMessage.Text = "If you are experiencing data connectivity problems with " + ApplicationName + ", you may need to update your Microsoft Data Access Components (MDAC)." + _
                                        vbCrLf + vbCrLf + "MDAC allow your computer to conduct standard database communications and are usually included in your Windows Installation or subsequent service packs. Click the button below to download the latest version."
                ' A version of zero or below is treated as unknown, so no requirement line is
                ' appended. For example, 2.5 adds the v2.6 requirement, while 2.8 adds nothing.
                If dMDACVersion <= 0 Then
                Else
                    If dMDACVersion < 2.6 Then
                        LblMessage.Text = LblMessage.Text & "You must have MDAC v2.6 or greater to run " & ApplicationName & ". You are currently running v" & dMDACVersion
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception from either Library call replaces the message with a generic upgrade
            ' prompt.
            LblMessage.Text = "Click the button below to upgrade Microsoft Data Access Components (MDAC) on your computer"
        End Try
    End Sub
End Class
