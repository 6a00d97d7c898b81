' Progress callback type; DownloadThread hands its ProgressCallback to the WebDownload download
' call.
Option Strict On


Namespace WebDownload
    Public Delegate Sub DownloadProgressHandler(ByVal bytesRead As Integer, ByVal totalBytes As Integer)
End Namespace
