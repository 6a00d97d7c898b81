Imports System.Net
Imports System.IO

Namespace WebDownload
    ''' <summary>
    ''' Holds the information for the download.  This is a class rather than a set of local variables
    ''' so that it can be referenced as the state object in an asyncronous callback.
    ''' </summary>
    Public Class DownloadInfo

        Const BufferSize As Integer = 1024
        Public BufferRead() As Byte
        ''' <summary>UseFastBuffers can be set to true or false before downloading.  If it's true, you get better performance.  If it's false, you get
        ''' a buffer of just the right size.  So, use fast buffers if you're doing everything in memory.  If you're going to be saving it to a file 
        ''' or something, though, set it to false.
        ''' </summary>
        Public UseFastBuffers As Boolean
        Public DataBuffer() As Byte
        Public DataBufferSlow As ArrayList
        ''' <summary>
        ''' Starts at -1 and stays so until a length is stored.
        ''' </summary>
        Public DataLength As Integer = -1
        Public BytesProcessed As Integer = 0
        Public Request As WebRequest = Nothing
        Public ResponseStream As System.IO.Stream
        Public ProgressCallback As DownloadProgressHandler
        ''' <summary>
        ''' Error text collects here, and DownloadThread copies this builder out once the download
        ''' returns.
        ''' </summary>
        Public Err As New Text.StringBuilder(vbCrLf, 100, True)

        Sub New()
            ' New Byte(BufferSize) sets the upper bound, so the read buffer holds BufferSize + 1 =
            ' 1025 bytes.
            BufferRead = New Byte(BufferSize) {}
            UseFastBuffers = True ' If it's true, you get better performance.  If it's false, you get
            ' A buffer of just the right size.

        End Sub
    End Class

End Namespace
