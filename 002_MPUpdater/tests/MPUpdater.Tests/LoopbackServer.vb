' Serves the test's files over HTTP on a free loopback port.
Public Class LoopbackServer
    Implements IDisposable

    Private ReadOnly listener As New HttpListener()
    Public ReadOnly Files As New Dictionary(Of String, Byte())
    Public ReadOnly CutShort As New HashSet(Of String) ' these promise the whole file but send half of it
    Public ReadOnly BaseUrl As String

    Public Sub New()
        ' Port 0 makes the OS pick a free loopback port; the probe is stopped right after reading
        ' it so that HttpListener can take that port.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        BaseUrl = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        listener.Prefixes.Add(BaseUrl)
        listener.Start()
        ' Serve runs on a background thread so that it can block in GetContext without keeping the
        ' test process alive.
        Dim serving As New Threading.Thread(AddressOf Serve)
        serving.IsBackground = True
        serving.Start()
    End Sub

    ' Serves the version file: first line the version, second the download address, the rest the notes.
    Public Function VersionFile(ByVal version As String, ByVal downloadPath As String) As String
        Files("/version") = Text.Encoding.ASCII.GetBytes(version & vbLf & BaseUrl & downloadPath & vbLf & "Faster transfers." & vbLf & "Fewer crashes.")
        Return BaseUrl & "version"
    End Function

    Private Sub Serve()
        Try
            Do
                Dim context As HttpListenerContext = listener.GetContext()
                Dim body As Byte() = Nothing
                If Files.TryGetValue(context.Request.Url.AbsolutePath, body) Then
                    ' The full length is set before any write, so that a cut-short response still
                    ' promises every byte.
                    context.Response.ContentLength64 = body.Length
                    If CutShort.Contains(context.Request.Url.AbsolutePath) Then
                        ' A 10-byte body sends 5 bytes, then Abort drops the connection; Continue
                        ' Do skips Close because the response is already aborted.
                        context.Response.OutputStream.Write(body, 0, body.Length \ 2)
                        context.Response.Abort()
                        Continue Do
                    End If
                    context.Response.OutputStream.Write(body, 0, body.Length)
                Else
                    ' A path not in Files gets a 404 with an empty body.
                    context.Response.StatusCode = 404
                End If
                context.Response.Close()
            Loop
        Catch ex As Exception
            ' stopped
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the listener makes the blocked GetContext throw, which ends Serve through its
        ' Catch.
        listener.Close()
    End Sub
End Class
