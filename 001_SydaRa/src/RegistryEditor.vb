Imports Microsoft.Win32
Public Class RegistryEditor

    ''========================================================================
    ''CONSTANTS
    ''========================================================================
    Public CompanyName As String = "SydaRa"
    Public ApplicationName As String
    ''' <summary>
    ''' Not a hive name: the first path segment under HKEY_LOCAL_MACHINE.
    ''' </summary>
    Public HKEY As String = "Software"

    ''========================================================================
    ''PROPERTIES
    ''========================================================================
    Private ReadOnly Property KeyPath() As String
        Get
            ' VB strings have no escape sequences, so each "\\" inserts two backslash characters,
            ' e.g. Software\\SydaRa\\MyApp.
            Return HKEY & "\\" & CompanyName & "\\" & ApplicationName
        End Get
    End Property

    ''========================================================================
    ''CONSTRUCTOR
    ''========================================================================
    Public Sub New(ByVal ApplicationName As String)

        ' The fields are public, so changing them after construction moves GetKey and SetKey to a
        ' path this constructor never created.
        Me.ApplicationName = ApplicationName

        Dim objRegistryKey As RegistryKey
        Try
            objRegistryKey = Registry.LocalMachine.OpenSubKey(Me.KeyPath)
            ' Creating the key here lets GetKey and SetKey just open it; writing under
            ' HKEY_LOCAL_MACHINE usually needs administrator rights.
            If objRegistryKey Is Nothing Then objRegistryKey = Registry.LocalMachine.CreateSubKey(Me.KeyPath)
        Catch ex As Exception
            Throw New Exception("Error creating registry hierarchy. Please ensure you " & _
            "are running this application with full administrator priviliges. " & ex.ToString)
        Finally
            ' Runs on success and after the rethrow alike, so the handle is closed on either path.
            If objRegistryKey IsNot Nothing Then objRegistryKey.Close()
        End Try
    End Sub

    ''========================================================================
    ''GETREGISTRY
    ''========================================================================
    Public Function GetKey(ByVal Name As String) As String

        Dim objRegistryKey As RegistryKey
        Try

            ' If the key was removed since construction, OpenSubKey returns Nothing and the next
            ' line throws, surfacing as the wrapped exception.
            objRegistryKey = Registry.LocalMachine.OpenSubKey(Me.KeyPath)
            ' A missing value gives Nothing, which ToText turns into an empty string; numeric
            ' values come back as text through CStr.
            Return Conversion.ToText(objRegistryKey.GetValue(Name))

        Catch ex As Exception
            Throw New Exception("Error reading registry. Please ensure you " & _
            "are running this application with full administrator priviliges. " & _
            ex.ToString)

        Finally
            If objRegistryKey IsNot Nothing Then objRegistryKey.Close()
        End Try

    End Function

    ''========================================================================
    ''SETREGISTRY
    ''========================================================================
    Public Function SetKey(ByVal Name As String, ByVal Value As String) As String

        Dim objRegKey As RegistryKey
        Try
            ' True opens the key writable, which SetValue needs.
            objRegKey = Registry.LocalMachine.OpenSubKey(Me.KeyPath, True)
            ' Value is a String, so it is stored as a string value even if it holds a number.
            objRegKey.SetValue(Name, Value)
        Catch ex As Exception
            Throw New Exception("Error setting registry. Please ensure you " & _
            "are running this application with full administrator priviliges. " & _
            ex.ToString)
        Finally
            ' The function has no Return, so callers always receive Nothing.
            If objRegKey IsNot Nothing Then objRegKey.Close()
        End Try

    End Function

End Class
