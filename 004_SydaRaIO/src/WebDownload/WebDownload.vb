Imports System.Net

Namespace WebDownload
    ''' <summary>
    ''' Downloads a URL synchronously into a DownloadInfo, calling the progress callback as bytes
    ''' arrive. A failure's message goes into the DownloadInfo's Err.
    ''' </summary>
    Public Class WebDownload

        Public Function Download(ByVal Url As String, ByVal ProgressCallback As DownloadProgressHandler) As DownloadInfo
            Dim di As New DownloadInfo
            di.ProgressCallback = ProgressCallback
            Try
                di.Request = WebRequest.Create(Url)
                Using Response As WebResponse = di.Request.GetResponse()
                    ' ContentLength is -1 when the server sends none.
                    di.DataLength = CInt(Response.ContentLength)
                    If di.UseFastBuffers Then
                        di.DataBuffer = New Byte(Math.Max(di.DataLength, di.BufferRead.Length) - 1) {}
                    Else
                        di.DataBufferSlow = New ArrayList
                    End If
                    di.ResponseStream = Response.GetResponseStream()
                    Dim Count As Integer = di.ResponseStream.Read(di.BufferRead, 0, di.BufferRead.Length)
                    Do While Count > 0
                        If di.UseFastBuffers Then
                            If di.BytesProcessed + Count > di.DataBuffer.Length Then
                                ReDim Preserve di.DataBuffer(Math.Max(di.DataBuffer.Length * 2, di.BytesProcessed + Count) - 1)
                            End If
                            Array.Copy(di.BufferRead, 0, di.DataBuffer, di.BytesProcessed, Count)
                        Else
                            For i As Integer = 0 To Count - 1
                                di.DataBufferSlow.Add(di.BufferRead(i))
                            Next
                        End If
                        di.BytesProcessed += Count
                        If Not di.ProgressCallback Is Nothing Then di.ProgressCallback(di.BytesProcessed, di.DataLength)
                        Count = di.ResponseStream.Read(di.BufferRead, 0, di.BufferRead.Length)
                    Loop
                    If di.UseFastBuffers Then
                        ReDim Preserve di.DataBuffer(di.BytesProcessed - 1)
                    Else
                        di.DataBuffer = CType(di.DataBufferSlow.ToArray(GetType(Byte)), Byte())
                    End If
                    di.ResponseStream.Close()
                End Using
            Catch ex As Exception
                di.Err.Append(ex.Message)
            End Try
            Return di
        End Function

    End Class
End Namespace
