Namespace WebDownload
    ''' <summary>
    ''' A DownloadThread is meant to be used with a ThreadStart object for the start of a Thread.  
    ''' This class will perform a synchronous download, and call the CompleteCallback when done.  
    ''' </summary>
    Public Class DownloadThread

        Public CompleteCallback As DownloadCompleteHandler
        Public ProgressCallback As DownloadProgressHandler
        Public DataDownloaded() As Byte
        Public Err As New Text.StringBuilder(vbCrLf, 100, True)
        Public _DownloadUrl As String = ""

        Public Property DownloadUrl() As String
            Get
                Return _DownloadUrl
            End Get
            Set(ByVal value As String)
                _DownloadUrl = value
            End Set
        End Property

        Sub Download()
            ' A callback and a non-empty URL are both required; otherwise nothing downloads and an
            ' exception is thrown.
            If (Not CompleteCallback Is Nothing) AndAlso DownloadUrl <> "" Then

                Dim wd As New WebDownload
                Dim di As DownloadInfo = wd.Download(DownloadUrl, ProgressCallback)
                DataDownloaded = di.DataBuffer
                Err = di.Err
                ' Results are stored before the callback so the handler can read them, and it runs
                ' on the thread calling Download.
                CompleteCallback(Me)
            Else
                Throw New Exception("Please specify a CompleteCallBack and a DownloadUrl")
            End If
        End Sub

    End Class

End Namespace
