Namespace Objects
''' <summary>
''' Serializable, so image bytes and link are serialized together.
''' </summary>
<Serializable()> Public Class Advertisement
    Public ImageData() As Byte
    Public HyperlinkURL As String = "http://www.vendor.example"
End Class
End Namespace
