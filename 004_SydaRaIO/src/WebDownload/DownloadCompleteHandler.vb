' Callback type that DownloadThread.Download invokes with itself after the download finishes and
' its data and errors are copied.
Option Strict On

Namespace WebDownload
    Public Delegate Sub DownloadCompleteHandler(ByVal DL As DownloadThread)
End Namespace
