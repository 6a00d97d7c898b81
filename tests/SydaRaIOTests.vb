Imports Xunit
Imports SydaRa.IO.WebDownload

Public Class SydaRaIOTests

    ''' <summary>
    ''' Serves one request: the page at /page, 404 elsewhere.
    ''' </summary>
    Private Shared Function ServeOnce(ByVal Body As Byte()) As String
        ' Binding to port 0 lets the system pick a free port, which is read back and released at
        ' once so that HttpListener can register a prefix on that same port.
        Dim Free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Free.Start()
        Dim Port As Integer = CType(Free.LocalEndpoint, Net.IPEndPoint).Port
        Free.Stop()
        Dim Listener As New Net.HttpListener
        Listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        Listener.Start()
        ' The queued work item takes exactly one context and then ends, so only the first request
        ' gets an answer. ServeOnce returns as soon as the listener has started, before any
        ' request arrives.
        Threading.ThreadPool.QueueUserWorkItem(
            Sub()
                Dim C As Net.HttpListenerContext = Listener.GetContext()
                If C.Request.Url.AbsolutePath = "/page" Then
                    ' Setting ContentLength64 before writing makes the listener send a fixed
                    ' Content-Length rather than a chunked body.
                    C.Response.ContentLength64 = Body.Length
                    C.Response.OutputStream.Write(Body, 0, Body.Length)
                Else
                    ' Nothing is written here, so the 404 response has an empty body.
                    C.Response.StatusCode = 404
                End If
                ' The listener is left open: stopping it at once makes Mono's listener send a second,
                ' empty response that Mono's client sometimes reads as part of the body.
                C.Response.Close()
            End Sub)
        Return "http://127.0.0.1:" & Port & "/"
    End Function

    ''' <summary>
    ''' DownloadThread.Download runs on its own thread and is joined, so this returns only after the
    ''' download ends. The result is whatever CompleteCallback last received, or Nothing if it never
    ''' fired, and Progress collects each bytes-read count in order.
    ''' </summary>
    Private Shared Function Download(ByVal Url As String, ByVal Progress As List(Of Integer)) As DownloadThread
        Dim Finished As DownloadThread = Nothing
        Dim DL As New DownloadThread With {.DownloadUrl = Url}
        DL.CompleteCallback = Sub(D) Finished = D
        DL.ProgressCallback = Sub(Read, Total) Progress.Add(Read)
        Dim T As New Threading.Thread(AddressOf DL.Download)
        T.Start()
        T.Join()
        Return Finished
    End Function

    <Fact>
    Public Sub DownloadThreadHandsTheBytesToItsCallback()
        ' Body(2999) gives 3000 zero bytes, and the last is set to 7, so a truncated or shifted
        ' body fails the equality check.
        Dim Body(2999) As Byte
        Body(2999) = 7
        Dim Progress As New List(Of Integer)
        Dim DL As DownloadThread = Download(ServeOnce(Body) & "page", Progress)
        Assert.Equal("", DL.Err.ToString)
        Assert.Equal(Body, DL.DataDownloaded)
        ' The final progress report must equal the full 3000 bytes.
        Assert.Equal(3000, Progress.Last)
    End Sub

    <Fact>
    Public Sub DownloadThreadHandsAMissingPagesErrorToItsCallback()
        ' The "missing" path takes the 404 branch, and the error text is expected to carry the
        ' status code while no data is kept.
        Dim DL As DownloadThread = Download(ServeOnce(New Byte() {}) & "missing", New List(Of Integer))
        Assert.Contains("404", DL.Err.ToString)
        Assert.Null(DL.DataDownloaded)
    End Sub

End Class
