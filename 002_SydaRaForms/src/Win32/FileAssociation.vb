Imports Microsoft.Win32
Namespace Win32
''' <summary>
''' Writes a file type under HKEY_CLASSES_ROOT, so the process needs write access there.
''' </summary>
Public Class FileAssociation
    Private FileType As String = ""
    Public Sub New(ByVal FileType As String)
        If FileType = "" Then
            Throw New System.Exception("No file type specified")
        End If
        Me.FileType = FileType
    End Sub
    Public Sub SetExtension(ByVal Extension As String)
        Dim k = Registry.ClassesRoot
        ' The extension's default value points to the FileType key.
        Dim Ext As RegistryKey = k.CreateSubKey(Extension)
        Ext.SetValue("", FileType)
    End Sub
    Public Sub SetDescription(ByVal Description As String)
        Dim k = Registry.ClassesRoot
        Dim Old As RegistryKey = k.CreateSubKey(FileType)
        Old.SetValue("", Description)
    End Sub
    Public Sub AddAction(ByVal Verb As String, ByVal ActionDescription As String)
        Dim k = Registry.ClassesRoot
        ' The FileType key must already exist, so call SetDescription first. Otherwise OpenSubKey
        ' returns Nothing and this throws.
        Dim Old As RegistryKey = k.OpenSubKey(FileType, True).CreateSubKey("Shell").CreateSubKey(Verb)
        Old.SetValue("", ActionDescription)
    End Sub
    Public Sub SetExtensionCommandLine(ByVal Command As String, ByVal CommandLine As String, Optional ByVal Name As String = "")
        Dim k = Registry.ClassesRoot
        ' The verb must be added with AddAction first. An empty Name writes the default value.
        Dim Comm As RegistryKey = k.OpenSubKey(FileType).OpenSubKey("Shell").OpenSubKey(Command, True).CreateSubKey("Command")
        Comm.SetValue(Name, CommandLine)

    End Sub
    Public Sub SetDefaultAction(ByVal Verb As String)
        Dim k = Registry.ClassesRoot
        Dim Shell As RegistryKey = k.OpenSubKey(FileType).OpenSubKey("Shell", True)
        Shell.SetValue("", Verb)
    End Sub
    Public Sub SetDefaultIcon(ByVal Icon As String)
        Dim k = Registry.ClassesRoot
        ' The icon is the default value of the type's DefaultIcon subkey.
        Dim Shellk As RegistryKey = k.OpenSubKey(FileType, True).CreateSubKey("DefaultIcon")
        Shellk.SetValue("", Icon)
    End Sub
End Class
End Namespace
