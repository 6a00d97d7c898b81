Imports System.Text.StringBuilder

Public Class StringBuilder
  Private S As System.Text.StringBuilder
  Private Delimeter As String

  Public Sub New(Optional ByVal Delimeter As String = "", Optional ByVal Capacity As Integer = 100)
    S = New System.Text.StringBuilder(Capacity)
    Me.Delimeter = Delimeter
  End Sub
  Public Sub Append(ByVal Text As String)
    ' The delimiter only goes between items: "a", "b" with "," gives "a,b". An empty first item
    ' leaves Length at 0, so the next item gets no delimiter.
    If S.Length > 0 Then S.Append(Me.Delimeter)
    S.Append(Text)
  End Sub
  Public Function Length() As Integer
    Return S.Length
  End Function
  Public Overrides Function ToString() As String
    Return S.ToString
  End Function

End Class
