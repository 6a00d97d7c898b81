Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic


Namespace Objects
  Public Class Serialization

    ''' <summary>
    ''' ArrayName replaces the default root element name. A Nothing object throws a
    ''' NullReferenceException from GetType.
    ''' </summary>
    Public Shared Function Serialize(ByVal MyObject As Object, Optional ByVal ArrayName As String = "") As XmlElement

      Dim xDoc As New XmlDocument
      Dim xSer As XmlSerializer
      If ArrayName.Length > 0 Then
        xSer = New XmlSerializer(MyObject.GetType, New XmlRootAttribute(ArrayName))
      Else
        xSer = New XmlSerializer(MyObject.GetType)
      End If

      Dim Ms As New MemoryStream
      xSer.Serialize(Ms, MyObject)
      ' The stream is rewound so that Load reads from the first byte.
      Ms.Seek(0, SeekOrigin.Begin)
      xDoc.Load(Ms)
      Ms.Close()
      Ms = Nothing
      xSer = Nothing
      Return xDoc.DocumentElement

    End Function
    ''' <summary>
    ''' TargetType must match the serialized type and its default root name. Elements saved with
    ''' ArrayName have a different root, and XmlSerializer rejects them.
    ''' </summary>
    Public Shared Function Deserialize(ByVal SourceXml As XmlElement, ByVal TargetType As Type) As Object

      Dim Result As Object
      Dim xSer As New XmlSerializer(TargetType)
      Dim Xr As New XmlNodeReader(SourceXml)
      Result = xSer.Deserialize(Xr)
      xSer = Nothing
      Return Result
    End Function

    ''' <summary>
    ''' Re-encodes the file as PNG and then Base64. Any failure is traced and returns an empty
    ''' string.
    ''' </summary>
    Function BitmapToString(ByVal sImagePath As String) As String

      Try
        Dim bmpImage As Bitmap

        Dim ms As MemoryStream = New MemoryStream
        bmpImage = New Bitmap(sImagePath)
        bmpImage.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        Dim strImage As String = Convert.ToBase64String(ms.ToArray)
        ms.Flush()
        ms.Close()
        bmpImage.Dispose()
        Return strImage
      Catch ex As Exception
        Trace.WriteLine("Error serializing image: " & ex.ToString)
        Return String.Empty
      End Try
    End Function
    ''' <summary>
    ''' The caller keeps the bitmap and must dispose of it. Any failure returns an empty string.
    ''' </summary>
    Public Shared Function BitmapToString(ByVal bImage As Bitmap) As String
      Try
        Dim ms As MemoryStream = New MemoryStream
        bImage.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        Dim bytImage() As Byte = ms.ToArray()
        ms.Close()
        Dim strImage As String = System.Convert.ToBase64String(bytImage)
        bytImage = Nothing
        Return strImage
      Catch
        Return String.Empty
      End Try

    End Function
    ''' <summary>
    ''' Returns Nothing when the text is not valid Base64 or the bytes are not an image. The
    ''' bitmap is a copy that no longer needs the stream, which is closed here.
    ''' </summary>
    Public Shared Function StringToBitmap(ByVal sImageData As String) As Bitmap
      Try
        Dim ms As MemoryStream = New MemoryStream(System.Convert.FromBase64String(sImageData))
        Dim bImage As Bitmap
        Using Decoded As Image = Bitmap.FromStream(ms)
          bImage = New Bitmap(Decoded)
        End Using
        ms.Close()
        Return bImage
      Catch
        Return Nothing
      End Try
    End Function

  End Class
End Namespace
