Imports System.Text.RegularExpressions
Public Class Regex

    Public Shared Function ValidateEmail(ByVal Email As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(Email, "^([a-zA-Z0-9_\-\.]+)@([a-zA-Z0-9_\-\.]+)\.([a-zA-Z]{2,5})$")
    End Function

End Class
