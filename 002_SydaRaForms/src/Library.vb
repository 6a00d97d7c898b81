''' <summary>
''' Two helpers: one loads a cursor embedded as a manifest resource; the other reads a version
''' number from the registry through RegistryEditor and compares it with 2.6.
''' </summary>
Public Module Library


    Public Function LoadCursor(ByVal Assembly As System.Reflection.Assembly, ByVal FileName As String) As Cursor


        ' Resource names carry the assembly's simple name as a prefix, so "Hand.cur" in assembly
        ' "MyApp" becomes "MyApp.Hand.cur".
        FileName = Assembly.GetName.Name & "." & FileName

        Dim ResourceStream As System.IO.Stream
        Try
            ResourceStream = Assembly.GetManifestResourceStream(FileName)
            Return New Cursor(ResourceStream)
        Catch
            ' Any failure is rethrown as a plain Exception naming the full resource name.
            Throw New Exception("No cursor could be found at " & FileName)
        Finally
            If Not IsNothing(ResourceStream) Then
                ResourceStream.Close()
            End If
        End Try


    End Function

    Public Function MDACVersion() As Double
        Dim R As RegistryEditor
        R = New RegistryEditor("DataAccess")
        R.CompanyName = "Microsoft"
        Dim VersionString As String = R.GetKey("FullInstallVer")

        If VersionString = "" Then
            Return -1
        Else
            ' Only the first two parts are kept, so "2.8.1024.0" becomes 2.8; that passes
            ' MDACInstalled, while a missing value returns -1 and fails it.
            Dim Strings() As String = VersionString.Split(New Char() {"."c})
            If Strings.Length = 0 Then
                Return -1
            ElseIf Strings.Length = 1 Then
                Return Double.Parse(Strings(0), Globalization.CultureInfo.InvariantCulture)
            Else
                Return Double.Parse(Strings(0) & "." & Strings(1), Globalization.CultureInfo.InvariantCulture)
            End If

        End If

    End Function

    Public Function MDACInstalled() As Boolean
        Return MDACVersion() >= 2.6
    End Function

End Module
    
