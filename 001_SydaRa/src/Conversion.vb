Public Class Conversion

    Public Shared Function ToDate(ByVal Obj As Object) As Date
        If Obj Is Nothing OrElse Obj.GetType Is GetType(DBNull) OrElse Obj.GetType Is GetType(String) And ToText(Obj) = "" Then
            Return Nothing
        ElseIf IsDate(Obj) Then
            Return CDate(Obj)
        End If
    End Function

    Public Shared Function ToInteger(ByVal Obj As Object) As Integer
        If Obj Is Nothing OrElse Obj.GetType Is GetType(DBNull) Then
            Return Nothing
        ElseIf IsNumeric(Obj) Then
            ' CInt rounds to the nearest even integer, so "2.5" gives 2.
            Return CInt(Obj)
        End If
    End Function

    Public Shared Function ToDouble(ByVal Obj As Object) As Double
        If Obj Is Nothing OrElse Obj.GetType Is GetType(DBNull) Then
            Return Nothing
        ElseIf IsNumeric(Obj) Then
            Return CDbl(Obj)
        End If
    End Function

    Public Shared Function ToBoolean(ByVal Obj As Object) As Boolean
        If Obj Is Nothing OrElse Obj.GetType Is GetType(DBNull) Then
            Return False
        ElseIf Obj.GetType Is GetType(String) Then
            ' A string other than "True", "False" or a number makes CBool throw
            ' InvalidCastException.
            If CStr(Obj) = "" Then Return False Else Return CBool(Obj)
        Else
            Return CBool(Obj)
        End If
    End Function

    Public Shared Function ToText(ByVal Obj As Object) As String
        If Obj Is Nothing OrElse Obj.GetType Is GetType(DBNull) Then
            Return ""
        Else
            Return CStr(Obj)
        End If

    End Function
End Class
