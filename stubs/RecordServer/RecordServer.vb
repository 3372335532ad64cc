Imports System.IO
Imports System.Net
Imports System.Threading

''' <summary>
''' Stand-in for the records web service, which is not to be had and whose protocol strings are
''' hidden. It answers a GET on a path that begins with one of the three clients' endpoint names,
''' as the strings stand-in spells them, with records.xml beside it, and 404 otherwise. Its only
''' argument is the port it listens on at 127.0.0.1.
''' </summary>
Public NotInheritable Class RecordServer
    Private Shared ReadOnly Endpoints As String() = {"s567263238", "s567263848", "s567267231"}
    Private ReadOnly listener As New HttpListener()

    Public Shared Sub Main(ByVal args As String())
        Dim server As New RecordServer()
        server.Start(Integer.Parse(args(0)))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub Start(ByVal port As Integer)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Public Sub [Stop]()
        listener.Close()
    End Sub

    Private Sub Answer(ByVal result As IAsyncResult)
        If Not listener.IsListening Then Return
        Dim context As HttpListenerContext = listener.EndGetContext(result)
        listener.BeginGetContext(AddressOf Answer, Nothing)
        Dim requested As String = context.Request.Url.AbsolutePath.Substring(1)
        If context.Request.HttpMethod = "GET" AndAlso Endpoints.Any(Function(name) requested.StartsWith(name, StringComparison.Ordinal)) Then
            Dim body As Byte() = File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(New Uri(GetType(RecordServer).Assembly.CodeBase).LocalPath), "records.xml"))
            context.Response.ContentType = "text/xml"
            context.Response.OutputStream.Write(body, 0, body.Length)
        Else
            context.Response.StatusCode = 404
        End If
        context.Response.Close()
    End Sub
End Class
