Imports SydaRa.IO.WebDownload

' Downloads the URL given on the command line through DownloadThread and prints the byte count or
' the error.
Module Program

    Sub Main(ByVal Args() As String)
        Dim DL As New DownloadThread
        DL.DownloadUrl = Args(0)
        DL.CompleteCallback = AddressOf Completed
        Dim T As New Threading.Thread(AddressOf DL.Download)
        T.Start()
        T.Join()
    End Sub

    Private Sub Completed(ByVal DL As DownloadThread)
        If DL.Err.Length > 0 Then
            Console.WriteLine("Error: " & DL.Err.ToString)
            Environment.ExitCode = 1
        Else
            Console.WriteLine(DL.DataDownloaded.Length & " bytes downloaded from " & DL.DownloadUrl)
        End If
    End Sub

End Module
