''' <summary>
''' Settings subclass whose Keys enum names each stored option that Main reads and writes through
''' GetSetting and SetSetting, such as the Shift-key requirement, the welcome form and the licensee.
''' </summary>
Public Class ScreenGrabSettings : Inherits SydaRa.Objects.Settings

    Public Enum Keys
        DisplayFullWindow
        NeverNotifyErrorLog
        DefaultTool
        RequireShiftKey
        DocumentFont
        BorderColor
        HideWelcome
        ShowBorder
        LicensedTo
        DefaultCommentType
        DefaultSelectionType
        ShowToolbox
    End Enum

    Public Function CheckSettings() As String
    End Function

End Class
