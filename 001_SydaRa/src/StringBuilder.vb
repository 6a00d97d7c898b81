Imports System.Text.StringBuilder

Namespace Text
Public Class StringBuilder
  Private S As System.Text.StringBuilder
  Private Delimeter As String
  Private SkipEmpty As Boolean

  ''' <summary>
  ''' With SkipEmpty, an empty item adds neither text nor delimiter.
  ''' </summary>
  Public Sub New(Optional ByVal Delimeter As String = "", Optional ByVal Capacity As Integer = 100, Optional ByVal SkipEmpty As Boolean = False)
    S = New System.Text.StringBuilder(Capacity)
    Me.Delimeter = Delimeter
    Me.SkipEmpty = SkipEmpty
  End Sub
  Public Sub Append(ByVal Text As String)
    If SkipEmpty AndAlso String.IsNullOrEmpty(Text) Then Exit Sub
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
End Namespace
