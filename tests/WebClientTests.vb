Imports System.Net

''' <summary>
''' Runs the records stand-in server on a free loopback port for the tests of one class.
''' </summary>
Public NotInheritable Class RecordServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Ends in "/", so relative base paths such as "x/" in NewClient resolve beneath the server's
    ''' root.
    ''' </summary>
    Public ReadOnly Address As Uri
    Private ReadOnly server As New RecordServer()

    Public Sub New()
        ' Port 0 lets the operating system pick a free port. The listener is stopped before the
        ' server binds that port.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        server.Start(port)
        Address = New Uri("http://127.0.0.1:" & port & "/")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs once, after every test of the class that shares this fixture.
        server.Stop()
    End Sub
End Class

''' <summary>
''' xUnit creates one RecordServerFixture for the class and passes it to the constructor of each
''' test instance.
''' </summary>
Public Class WebClientTests
    Implements IClassFixture(Of RecordServerFixture)

    ''' <summary>
    ''' One of the three clients, seen through its Begin and End and its running request.
    ''' </summary>
    Private NotInheritable Class Client
        ''' <summary>
        ''' These delegates give three unrelated client types one shape, so each theory is written
        ''' once.
        ''' </summary>
        Public Begin As Func(Of Integer, Integer, String, AsyncCallback, Object, IAsyncResult)
        Public [End] As Func(Of IAsyncResult, RecordBase())
        Public Request As Func(Of Object)
    End Class

    ''' <summary>
    ''' Each client with the start of its request path: its endpoint name and the query's first piece.
    ''' </summary>
    Public Shared ReadOnly Clients As New TheoryData(Of String, String) From {
        {NameOf(RequestState), "s567263238s567263262"},
        {NameOf(WebOperations), "s567263848s567266376"},
        {NameOf(WebRequestHandler), "s567267231s567266376"}}

    Private ReadOnly address As Uri

    Public Sub New(ByVal fixture As RecordServerFixture)
        address = fixture.Address
    End Sub

    ''' <summary>
    ''' Any kind other than the first two names builds a WebRequestHandler.
    ''' </summary>
    Private Function NewClient(ByVal kind As String, Optional ByVal basePath As String = "") As Client
        Dim baseAddress As New Uri(address, basePath)
        Select Case kind
            Case NameOf(RequestState)
                Dim c As New RequestState With {.BaseAddress = baseAddress}
                ' The Request lambda reads the property at call time, so it returns whichever
                ' request is running then.
                Return New Client With {.Begin = AddressOf c.BeginGetRecords, .End = AddressOf c.EndGetRecords, .Request = Function() c.Request}
            Case NameOf(WebOperations)
                Dim c As New WebOperations With {.BaseAddress = baseAddress}
                Return New Client With {.Begin = AddressOf c.BeginGetRecords, .End = AddressOf c.EndGetRecords, .Request = Function() c.ActiveRequest}
            Case Else
                Dim c As New WebRequestHandler With {.BaseAddress = baseAddress}
                Return New Client With {.Begin = AddressOf c.BeginGetRecords, .End = AddressOf c.EndGetRecords, .Request = Function() c.Request}
        End Select
    End Function

    <Theory, MemberData(NameOf(Clients))>
    Public Sub FetchReturnsTheRecordsOfTheServer(ByVal kind As String, ByVal pathStart As String)
        Dim client As Client = NewClient(kind)
        ' End is called right after Begin, with no callback or state, and must hand back the
        ' parsed records.
        Dim records As RecordBase() = client.End(client.Begin(1, 2, "k", Nothing, Nothing))
        Assert.All(records, Sub(record) Assert.IsType(Of XmlParseContext)(record))
        Assert.Equal({"first", "second", "third"}, records.Select(Function(record) record.Text1))
        ' Number1 is a nullable Integer, so the expected values are typed Integer? to match.
        Assert.Equal(New Integer?() {19, 29, 39}, records.Select(Function(record) record.Number1))
    End Sub

    <Theory, MemberData(NameOf(Clients))>
    Public Sub BeginWhileRunningAndSecondEndThrow(ByVal kind As String, ByVal pathStart As String)
        Dim client As Client = NewClient(kind)
        Dim pending As IAsyncResult = client.Begin(1, 2, "k", Nothing, Nothing)
        ' A second Begin while one is pending throws. After a successful End, a second End on the
        ' same result also throws.
        Assert.Throws(Of InvalidOperationException)(Function() client.Begin(1, 2, "k", Nothing, Nothing))
        client.End(pending)
        Assert.Throws(Of InvalidOperationException)(Function() client.End(pending))
    End Sub

    <Theory, MemberData(NameOf(Clients))>
    Public Sub UnknownPathEndsInWebException(ByVal kind As String, ByVal pathStart As String)
        ' Every request now goes under /x/, which the server answers with 404.
        Dim client As Client = NewClient(kind, "x/")
        Dim pending As IAsyncResult = client.Begin(1, 2, "k", Nothing, Nothing)
        Dim failure As WebException = Assert.Throws(Of WebException)(Function() client.End(pending))
        Assert.Equal(HttpStatusCode.NotFound, DirectCast(failure.Response, HttpWebResponse).StatusCode)
        ' Closing the error response releases its connection before the next request.
        failure.Response.Close()
        ' The failed request no longer holds the client: the next one is sent, and fails the same way.
        failure = Assert.Throws(Of WebException)(Function() client.End(client.Begin(1, 2, "k", Nothing, Nothing)))
        failure.Response.Close()
    End Sub

    <Theory, MemberData(NameOf(Clients))>
    Public Sub NegativeValueAndNothingTextAreLeftOut(ByVal kind As String, ByVal pathStart As String)
        ' A negative start and a Nothing text each leave their piece out, which is why the two
        ' expected tails differ.
        Assert.Equal("/" & pathStart & "s567266431s56726641", RunningPath(kind, -1, 0, "k"))
        Assert.Equal("/" & pathStart & "s567266384s56726643", RunningPath(kind, 0, 0, Nothing))
    End Sub

    ''' <summary>
    ''' The path of the request that Begin starts, read while it runs; End then finishes it.
    ''' </summary>
    Private Function RunningPath(ByVal kind As String, ByVal start As Integer, ByVal count As Integer, ByVal text As String) As String
        Dim client As Client = NewClient(kind)
        Dim pending As IAsyncResult = client.Begin(start, count, text, Nothing, Nothing)
        ' Read between Begin and End, while the request is still running. The Object is cast to
        ' WebRequest to reach its URI.
        Dim path As String = DirectCast(client.Request(), WebRequest).RequestUri.AbsolutePath
        ' Finishing the request frees the client for later use.
        client.End(pending)
        Return path
    End Function
End Class
