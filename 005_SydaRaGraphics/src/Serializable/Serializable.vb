' Holds pen and font settings in public fields so XmlSerializer can store them, and rebuilds GDI+
' objects from them on demand. SerializablePen keeps its colour as the ARGB integer written as a
' string, and its Pen property, which XML ignores, builds a new Pen on every read.
' SerializableFont copies name, size, style and unit in SetFont and creates a new Font in GetFont.
Imports System.Xml.Serialization

Namespace Serializable
Public Class SerializablePen
    Implements IDisposable

    Public Width As Int32 = 1
    Public ColorARG As String

    <XmlIgnoreAttribute()> Public Property Pen() As Pen
        Get
            Dim Result As Pen
            ' When no colour has been set, the pen falls back to pink.
            If ColorARG = "" Then
                Result = New Pen(Color.Pink)
            Else
                Result = New Pen(Color.FromArgb(CInt(ColorARG)))
            End If
            Result.Width = Width
            Result.DashStyle = DashStyle
            Return Result
        End Get
        Set(ByVal value As Pen)
            ' The width is rounded to a whole number; CInt turns 1.5 into 2.
            Me.Width = CInt(value.Width)
            Me.ColorARG = CStr(value.Color.ToArgb)
            Me.DashStyle = value.DashStyle
        End Set
    End Property

    Public DashStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid

    Public Sub Dispose() Implements System.IDisposable.Dispose

    End Sub

    Public Sub New()

    End Sub
    Public Sub New(ByVal C As System.Drawing.Color, ByVal Width As Int32)
        Pen = New System.Drawing.Pen(C, Width)
    End Sub
End Class
Public Class SerializableFont
    Public FamilyName As String = "Arial"
    Public EmSize As Single = 10.0F
    Public Style As FontStyle = FontStyle.Regular
    Public Unit As Int32 = GraphicsUnit.Point

    Public Sub New()
    End Sub
    Public Function GetFont() As Font
        Return New Font(FamilyName, EmSize, Style, Unit)
    End Function
    Public Sub SetFont(ByVal Value As Font)
        FamilyName = Value.Name
        EmSize = Value.Size
        Style = Value.Style
        Unit = Value.Unit
    End Sub

    Public Sub New(ByVal F As Font)
        SetFont(F)
    End Sub
End Class
End Namespace
