Option Strict On

Namespace Trace

    Public MustInherit Class BaseTraceListener
        Inherits System.Diagnostics.TraceListener


#Region " Constructor "

#End Region

#Region " Overidable Methods "



#End Region

#Region " Must Be Implemented "

        Public MustOverride Sub ClearLog()
        Public MustOverride Function GetTraceBytes() As Long
        Public MustOverride Function GetCurrentTrace() As String 'Returns the information about the current trace
#End Region

#Region " Overides "

        ''' <summary>
        ''' These do nothing here; subclasses provide the output.
        ''' </summary>
        Public Overrides Sub Write(ByVal message As String)
            '   Overriden in inheriting classes
        End Sub

        Public Overrides Sub WriteLine(ByVal message As String)
            '   Overriden in inheriting classes
        End Sub

#End Region


    End Class

    Public Class HTMLTraceListener
        Inherits BaseTraceListener


#Region " Variables "

        Public ColorInfo As String = "0000CC"
        Public ColorGeneral As String = "000000"
        Public ColorError As String = "CC0000"
        Public Event LogFull()
        Public MaxFileLength As Integer
        Private FileName As String


        Private FS As System.IO.FileStream
#End Region

#Region " Constructors "

        Public Sub New(ByVal FileName As String, Optional ByVal MaxFileLength As Integer = 30000, Optional ByVal Heading As String = "")
            MyBase.New()

            Me.FileName = FileName
            Me.MaxFileLength = MaxFileLength

            ' In Visual Basic, Nothing compares equal to "", so a missing name is also rejected.
            If FileName = "" Then
                Throw New Exception("No log file has been specified")
            End If


            Try
                ' Append creates the file if it is missing and positions writes at its end.
                FS = System.IO.File.Open(FileName, System.IO.FileMode.Append)
            Catch ex As Exception
                Throw New Exception("Could not open log file at '" & FileName & "'")
            End Try

            ' The header is written only into a new or empty file, so reopening an existing log
            ' does not repeat it.
            If FS.Length = 0 Then
                Dim SB As New SydaRa.Text.StringBuilder(vbNewLine, 100, True)
                SB.Append("<html><title>" & Heading & "</title>")
                SB.Append("<style>")
                SB.Append("body{font-family:verdana,tahoma,arial;font-size:11;}")
                SB.Append("h1{font-family:Arial;font-size:16;color:#444444;padding:0 0 0 0;margin:0 0 0 0;}")
                SB.Append("</style>")
                SB.Append("<body>")


                Me.AddHTML(SB.ToString())

            End If

            ' The heading is added on every construction, marking each session in a shared file.
            If Heading <> "" Then
                AddHTML("<h1>" & Heading & "</h1><hr>")
            End If
        End Sub

#End Region

#Region "Add"

        Private Shared Function EncodeText(ByVal Text As String) As String
            If Text Is Nothing Then Return ""
            Return Text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&#39;")
        End Function

        Private Sub AddHTML(ByVal HTML As String)
            Dim Bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(HTML)
            Me.FS.Write(Bytes, 0, Bytes.Length)
            ' Flushing after each write keeps the file on disk current for readers.
            Me.FS.Flush()
        End Sub

#End Region

#Region " Overrides "

        Public Overrides Sub Write(ByVal message As String)
            Try

                Dim TracingColor As String
                TracingColor = Me.ColorGeneral

                'Check if the particular line starts with "info>"

                If message.StartsWith("info") Then
                    ' A prefix of "info" skips six characters, so "info> disk ok" is logged as
                    ' "disk ok". A message shorter than six characters throws and the catch drops
                    ' it unwritten.
                    message = message.Substring(6)
                    TracingColor = Me.ColorInfo
                ElseIf message.StartsWith("error") Then
                    ' A prefix of "error" skips seven characters, so "error> disk full" becomes
                    ' "disk full".
                    message = message.Substring(7)
                    TracingColor = Me.ColorError
                End If

                ' Encoding runs before the newline swap, so the inserted <br> tags are not
                ' escaped.
                message = "<font color=" & TracingColor & ">" & EncodeText(message).Replace(vbNewLine, "<br>") & "</font>"

                Me.AddHTML(message)


                ' LogFull is raised after every write while the file stays over MaxFileLength, not
                ' only the first time.
                If Me.FS.Length > Me.MaxFileLength Then
                    RaiseEvent LogFull()
                End If
            Catch ex As Exception
            End Try
        End Sub

        Public Overrides Sub WriteLine(ByVal message As String)
            Me.Write(message & vbNewLine)
        End Sub

        Public Overrides Function GetCurrentTrace() As String
            Dim FileStream As System.IO.FileStream = Nothing
            Try
                ' File.Open without a share mode gives the writer exclusive access, so it is
                ' closed before the file is read.
                Me.FS.Close()

                FileStream = System.IO.File.OpenRead(Me.FileName)

                ' An empty file gives a zero-length array and an empty result.
                Dim Content(CInt(FileStream.Length) - 1) As Byte
                FileStream.Read(Content, 0, CInt(FileStream.Length))

                Return System.Text.Encoding.UTF8.GetString(Content)

            Catch ex As Exception
                Return ""
            Finally
                Try
                    If Not FileStream Is Nothing Then

                        FileStream.Flush()
                        FileStream.Close()
                    End If
                Catch

                End Try
                ' The append stream is reopened even when the read failed.
                FS = System.IO.File.Open(Me.FileName, System.IO.FileMode.Append)
            End Try
        End Function

#End Region

#Region " Overides Log Functions "

        Public Overrides Sub ClearLog()
            Try
                Me.FS.Close()
                System.IO.File.Delete(Me.FileName)
            Catch ex As Exception
            Finally
                ' Append recreates the deleted file empty, and the HTML header is not written
                ' again.
                FS = System.IO.File.Open(Me.FileName, System.IO.FileMode.Append)
            End Try
        End Sub

        Public Overrides Function GetTraceBytes() As Long
            Try
                Me.FS.Close()
                Dim Info As New System.IO.FileInfo(Me.FileName)
                Return Info.Length
            Catch ex As Exception
            Finally
                ' If the length cannot be read, the function returns 0.
                FS = System.IO.File.Open(Me.FileName, System.IO.FileMode.Append)
            End Try
        End Function

#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)

            Try
                Me.FS.Flush()
                Me.FS.Close()
            Catch ex As Exception

            End Try
        End Sub

    End Class


    Public Class TraceTypeListener
        Inherits BaseTraceListener

#Region " Private Classes "

        Public Class ErrorLogItem

            Public WhenOccurred As Date
            Public Message As String
            Public NotificationSent As Boolean = False

            Public Sub New(ByVal WhenOccurred As Date, ByVal Message As String)
                Me.WhenOccurred = WhenOccurred
                Me.Message = Message
            End Sub

        End Class

#End Region

#Region " Declarations "

        Public Event ErrorFound(ByVal HasErrors As Boolean)
        Private HasWritten As Boolean = False
        Private TraceType As String = "error"
        Public Errors As New ArrayList
        Private _HasError As Boolean = False
        Public Property HasError() As Boolean
            Get
                Return Me._HasError
            End Get
            Set(ByVal Value As Boolean)
                Me._HasError = Value
                ' ErrorFound is raised on every assignment, even when the value does not change,
                ' so each matching message raises it again.
                RaiseEvent ErrorFound(Me._HasError)
            End Set
        End Property
#End Region

#Region " Constructor "

        Public Sub New(Optional ByVal TraceType As String = "error")
            MyBase.New()
            Me.TraceType = TraceType

        End Sub

#End Region

#Region " Overrides "

        Public Overrides Sub Write(ByVal message As String)
            Try
                If message.StartsWith(Me.TraceType) Then
                    ' The match is on the start of the message. The prefix plus two more
                    ' characters are skipped, so "error> disk full" stores "disk full".
                    message = message.Substring(Me.TraceType.Length + 2)

                    Me.Errors.Add(New ErrorLogItem(Date.Now, message))
                    Me.HasError = True
                End If
            Catch ex As Exception
            End Try

        End Sub

        Public Overrides Sub WriteLine(ByVal message As String)
            Me.Write(message & vbNewLine)
        End Sub

        Public Overrides Function GetCurrentTrace() As String
            ' The stored messages in the order they came, each with the newline WriteLine gave it.
            Dim Trace As New System.Text.StringBuilder
            For Each I As ErrorLogItem In Me.Errors
                Trace.Append(I.Message)
            Next
            Return Trace.ToString()
        End Function


        Public Overrides Sub ClearLog()
            Me.Errors.Clear()
            Me.HasError = False
        End Sub

        Public Overrides Function GetTraceBytes() As Long
            Dim size As Long = 0

            For Each I As ErrorLogItem In Me.Errors
                ' This counts characters, including any trailing newline from WriteLine, not
                ' encoded bytes.
                size = size + I.Message.Length
            Next
            Return size
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
            Me.Errors.Clear()
        End Sub

#End Region

    End Class

End Namespace
