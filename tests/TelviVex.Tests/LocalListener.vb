Imports System.IO
Imports System.Net
Imports System.Threading

''' <summary>
''' An HTTP listener on this machine for the tests: records every request and answers each with
''' the next queued reply (404 when none is queued).
''' </summary>
Public Class LocalListener
    Implements IDisposable

    ''' <summary>
    ''' One recorded request. Body is the whole input stream read as text, and Headers is the
    ''' collection taken from the request object.
    ''' </summary>
    Public Class Seen
        Public Method As String
        Public PathAndQuery As String
        Public Headers As Specialized.NameValueCollection
        Public ContentType As String
        Public Body As String
    End Class

    ''' <summary>
    ''' A queued answer; a Reply left at its defaults gives status 200, an empty body and no extra
    ''' headers.
    ''' </summary>
    Public Class Reply
        Public Status As Integer = 200
        Public Body As String = ""
        Public Headers As New Dictionary(Of String, String)
    End Class

    Public ReadOnly BaseUrl As String
    ''' <summary>
    ''' Requests and Replies are shared with the serve thread, so each change to them is made inside
    ''' a SyncLock on the collection itself.
    ''' </summary>
    Public ReadOnly Requests As New List(Of Seen)
    Public ReadOnly Replies As New Queue(Of Reply)
    Private ReadOnly listener As New HttpListener

    Public Sub New()
        ' HttpListener prefixes must end with a slash, so BaseUrl keeps the trailing one.
        BaseUrl = "http://localhost:" & FreePort() & "/"
        listener.Prefixes.Add(BaseUrl)
        ' The listener is started before the thread so that IsListening is already True when serve
        ' enters its loop; otherwise the loop would end at once.
        listener.Start()
        Dim t As New Thread(AddressOf serve)
        ' A background thread does not keep the test process alive if Dispose is never called.
        t.IsBackground = True
        t.Start()
    End Sub

    Public Shared Function FreePort() As Integer
        ' Binding port 0 on loopback lets the system choose an unused port, which is read back and
        ' then released so another listener or process can take it.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    ''' <summary>Starts a stand-in server of the build (port, then data folder) and waits until it listens.</summary>
    Public Shared Function StartServer(exe As String, port As Integer, folder As String) As Process
        ' The server gets the port and the folder, with the folder quoted so a path with spaces
        ' stays one argument. Reading the redirected output asynchronously keeps that pipe from
        ' filling.
        StartServer = Process.Start(New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe), port & " """ & folder & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        StartServer.BeginOutputReadLine()
        ' It is polled with TCP connects, up to 100 tries 100 ms apart, which is about ten seconds
        ' in all; the first connect that succeeds ends the wait.
        For i = 1 To 100
            Try
                Using c As New Sockets.TcpClient("127.0.0.1", port)
                    Exit For
                End Using
            Catch ex As Sockets.SocketException
                Thread.Sleep(100)
            End Try
        Next
    End Function

    Public Sub Answer(status As Integer, body As String, ParamArray headerPairs As String())
        Dim r As New Reply With {.Status = status, .Body = body}
        ' headerPairs alternate name, value, name, value. The loop stops at Length - 2, so a
        ' trailing name with no value is dropped: ("A","1","B") gives only A = 1. A repeated name
        ' keeps its last value.
        For i = 0 To headerPairs.Length - 2 Step 2
            r.Headers(headerPairs(i)) = headerPairs(i + 1)
        Next
        SyncLock Replies
            Replies.Enqueue(r)
        End SyncLock
    End Sub

    Private Sub serve()
        Try
            While listener.IsListening
                Dim ctx As HttpListenerContext = listener.GetContext()
                ' The request is recorded before a reply is chosen, so a test can see it even when
                ' nothing was queued.
                Dim s As New Seen With {.Method = ctx.Request.HttpMethod, .PathAndQuery = ctx.Request.Url.PathAndQuery,
                    .Headers = ctx.Request.Headers, .ContentType = ctx.Request.ContentType}
                Using reader As New StreamReader(ctx.Request.InputStream)
                    s.Body = reader.ReadToEnd()
                End Using
                SyncLock Requests
                    Requests.Add(s)
                End SyncLock
                ' With nothing queued, the answer is a 404 with an empty body.
                Dim r As New Reply With {.Status = 404}
                SyncLock Replies
                    If Replies.Count > 0 Then r = Replies.Dequeue()
                End SyncLock
                For Each h In r.Headers
                    ctx.Response.AddHeader(h.Key, h.Value)
                Next
                ' ContentLength64 takes the UTF-8 byte count, not the string length; "é" is one
                ' character but two bytes.
                Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(r.Body)
                ctx.Response.StatusCode = r.Status
                ' Every answer, the default 404 included, is sent as UTF-8 JSON.
                ctx.Response.ContentType = "application/json; charset=utf-8"
                ctx.Response.ContentLength64 = bytes.Length
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                ctx.Response.Close()
            End While
        Catch ex As Exception
            ' Dispose stops the listener, which ends GetContext.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub
End Class
