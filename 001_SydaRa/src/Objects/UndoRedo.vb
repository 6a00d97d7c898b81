Imports System.Collections
Imports SydaRa.Objects.Serialization

Namespace Objects
  ''' <summary>
  ''' Keeps object snapshots as XML elements; the last one saved is the first one restored.
  ''' </summary>
  Public Class UndoRedo : Implements IDisposable
    Public Stack As New ArrayList

    Public Sub Save(ByVal Obj As Object)
      Dim El As System.Xml.XmlElement = Serialize(Obj)
      Stack.Add(El)
    End Sub
    Public Function Undo(ByVal TargetType As Type) As Object
      If Stack.Count > 0 Then
        Dim Obj As Object
        Dim El As System.Xml.XmlElement = CType(Stack(Stack.Count - 1), System.Xml.XmlElement)
        ' Deserialize runs before RemoveAt, so if it throws, the snapshot stays on the stack. An
        ' empty stack makes Undo return Nothing.
        Obj = Deserialize(El, TargetType)
        Stack.RemoveAt(Stack.Count - 1)
        El = Nothing
        Return Obj
      End If
    End Function

#Region " IDisposable "

    Public Sub Dispose() Implements System.IDisposable.Dispose
      Try
        If Not Stack Is Nothing Then
          For Each Item As Object In Stack
            Item = Nothing
          Next
          Stack.Clear()
          ' After Dispose, Stack is Nothing, so Save or Undo would throw NullReferenceException.
          Stack = Nothing
        End If
      Catch ex As Exception
        Trace.WriteLine("Could not clear Undo Stack: " & ex.ToString)
      End Try
    End Sub

#End Region

  End Class
End Namespace
