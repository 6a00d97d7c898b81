' Registers a file type with the Windows shell under HKEY_CLASSES_ROOT. The extension key points
' at the type key, which holds the description, a Shell key of verbs with their Command lines, the
' default verb and a DefaultIcon key. Call order matters: SetDescription creates the type key that
' AddAction and SetDefaultIcon open. AddAction in turn creates the Shell and verb keys that
' SetExtensionCommandLine and SetDefaultAction open, because OpenSubKey returns Nothing for a
' missing key.
Imports Microsoft.Win32
Namespace Win32
Public Class FileAssociation
    Private FileType As String = ""
    Public Sub New(ByVal FileType As String)
        ' Nothing compares equal to "" in Visual Basic, so it is rejected here too.
        If FileType = "" Then
            Throw New System.Exception("No file type specified")
        End If
        Me.FileType = FileType
    End Sub
    Public Sub SetExtension(ByVal Extension As String)
        Dim Ext As RegistryKey = Registry.ClassesRoot.CreateSubKey(Extension)
        ' The extension key's default value names the type key that holds the rest of the
        ' registration.
        Ext.SetValue("", FileType)
        Ext.Close()
    End Sub
    Public Sub SetDescription(ByVal Description As String)
        Dim TypeKey As RegistryKey = Registry.ClassesRoot.CreateSubKey(FileType)
        TypeKey.SetValue("", Description)
        TypeKey.Close()
    End Sub
    Public Sub AddAction(ByVal Verb As String, ByVal ActionDescription As String)
        Dim TypeKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(FileType, True), Shell As RegistryKey = TypeKey.CreateSubKey("Shell")
        Dim VerbKey As RegistryKey = Shell.CreateSubKey(Verb)
        VerbKey.SetValue("", ActionDescription)
        VerbKey.Close() : Shell.Close() : TypeKey.Close()
    End Sub
    Public Sub SetExtensionCommandLine(ByVal Command As String, ByVal CommandLine As String, Optional ByVal Name As String = "")
        Dim TypeKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(FileType), Shell As RegistryKey = TypeKey.OpenSubKey("Shell")
        ' Only the verb key is opened writable, because the new Command subkey is created beneath
        ' it. An empty Name writes the Command key's default value.
        Dim VerbKey As RegistryKey = Shell.OpenSubKey(Command, True), CommandKey As RegistryKey = VerbKey.CreateSubKey("Command")
        CommandKey.SetValue(Name, CommandLine)
        CommandKey.Close() : VerbKey.Close() : Shell.Close() : TypeKey.Close()

    End Sub
    Public Sub SetDefaultAction(ByVal Verb As String)
        Dim TypeKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(FileType), Shell As RegistryKey = TypeKey.OpenSubKey("Shell", True)
        ' Shell's default value names the verb used as the type's default action.
        Shell.SetValue("", Verb)
        Shell.Close() : TypeKey.Close()
    End Sub
    Public Sub SetDefaultIcon(ByVal Icon As String)
        ' The icon is the default value of the type's DefaultIcon subkey.
        Dim TypeKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(FileType, True), IconKey As RegistryKey = TypeKey.CreateSubKey("DefaultIcon")
        IconKey.SetValue("", Icon)
        IconKey.Close() : TypeKey.Close()
    End Sub
End Class
End Namespace
