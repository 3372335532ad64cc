''' <summary>
''' Holds the steps of the download state machine.
''' </summary>
''' <remarks></remarks>
Partial Public NotInheritable Class WebRequestHandler
    Inherits RequestBase

    ''' <summary>
    ''' Request, Response and ResponseStream hold the download in flight as Object and are cast to
    ''' Net.WebRequest, Net.WebResponse and IO.Stream where they are used. BeginDownload sets
    ''' Request. EndDownload fills the other two, then clears Request and Response after a
    ''' successful parse.
    ''' </summary>
    Public Request As Object
    Public Response As Object
    Public ResponseStream As Object

    ''' <summary>
    ''' BeginDownload raises IsBusy, and EndDownload lowers it on both success and failure. While
    ''' IsBusy is set, the URI-building steps route to UnsupportedBegin, so a second BeginGetRecords
    ''' throws InvalidOperationException. IsComplete is set once a reply has been parsed, and
    ''' CheckComplete then routes any later EndGetRecords to UnsupportedEnd.
    ''' </summary>
    Public IsBusy As Boolean
    Public IsComplete As Boolean

    ''' <summary>
    ''' Function pointers of the public shared methods declared here, step functions included,
    ''' filled once by the shared constructor.
    ''' </summary>
    Public Shared MethodPointers As IntPtr()

    Shared Sub New()
        InitMethodPointers()
    End Sub

    Public Shared Sub InitMethodPointers()
        ' Without FlattenHierarchy only this class's own public shared methods are returned, in
        ' whatever order GetMethods yields them. This includes InitMethodPointers and ParseRecords
        ' as well as the steps.
        MethodPointers = GetType(WebRequestHandler).GetMethods(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).Select(Function(method) method.MethodHandle.GetFunctionPointer()).ToArray()
    End Sub

    ''' <summary>
    ''' The targets the steps set line up with these slots counted from state 2. StartQuery is 2,
    ''' AppendStart 3, CheckCount 4, AppendCount 5, CheckFilter 6, AppendFilter 7, BuildUri 8,
    ''' UnsupportedBegin 9 and BeginDownload 10. Every step returns Nothing except the last, which
    ''' sets state 0 and returns the IAsyncResult.
    ''' </summary>
    Private Shared ReadOnly BeginSteps As BeginStep(Of WebRequestHandler)() = {AddressOf StartQuery, AddressOf AppendStart, AddressOf CheckCount, AddressOf AppendCount, AddressOf CheckFilter, AddressOf AppendFilter, AddressOf BuildUri, AddressOf UnsupportedBegin, AddressOf BeginDownload}

    ''' <summary>
    ''' CheckComplete picks 12 for UnsupportedEnd or 13 for EndDownload, which matches these slots
    ''' counted from state 11.
    ''' </summary>
    Private Shared ReadOnly EndSteps As EndStep(Of WebRequestHandler)() = {AddressOf CheckComplete, AddressOf UnsupportedEnd, AddressOf EndDownload}

    ''' <summary>
    ''' The parse steps, indexed by state less 14.
    ''' </summary>
    Private Shared ReadOnly ParseSteps As ParseStep() = {AddressOf OpenReader, AddressOf UseMainReader, AddressOf CheckNodeType, AddressOf SkipNode, AddressOf CheckNodeName, AddressOf SkipElement, AddressOf AddRecord, AddressOf ReadNext, AddressOf PushReturnState, AddressOf PopState, Nothing, Nothing, AddressOf ReturnRecords}

    ''' <summary>
    ''' Starts the request for the records; a negative number or a Nothing text is left out of it.
    ''' </summary>
    Public Function BeginGetRecords(ByVal start As Integer, ByVal count As Integer, ByVal filter As String, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' The handler itself goes in as the machine's argument, so the steps can read BaseAddress
        ' and set IsBusy and Request on it.
        Return RunBegin(BeginSteps, start, count, filter, Me, callback, asyncState)
    End Function

    Public Function EndGetRecords(ByVal asyncResult As IAsyncResult) As RecordBase()
        ' This throws InvalidOperationException if a reply was already parsed. It also passes on
        ' any request or parse error raised in EndDownload.
        Return RunEnd(EndSteps, Me, asyncResult)
    End Function

    Public Shared Function ParseRecords(ByVal stream As IO.Stream) As RecordBase()
        ' Because this is public and shared, any stream of the expected XML can be parsed without
        ' a handler; EndDownload uses it on the response stream.
        Return RunParse(ParseSteps, 1, stream)
    End Function

    Public Shared Function CheckNodeType(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByVal ex As Exception, ByRef records As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef subReader As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result As RecordBase(), ByVal stream As IO.Stream) As RecordBase()
        nodeType = subReader.NodeType
        ' Only element nodes go on to the name check (18). Text, whitespace, comments,
        ' declarations and end tags go to SkipNode (17), which just reads on.
        state = If(nodeType = Xml.XmlNodeType.Element, 18, 17)
        Return Nothing
    End Function

    Public Shared Function EndDownload(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef complete As Boolean, ByRef records As RecordBase(), ByVal handler As WebRequestHandler, ByVal asyncResult As IAsyncResult) As RecordBase()
        ' EndGetResponse rethrows any error from the request. Then, as when the reply cannot be
        ' parsed, the stream is disposed and IsBusy cleared before the error goes on, so the
        ' handler can send again.
        Try
            ' EndGetResponse must get the IAsyncResult that BeginDownload returned from
            ' BeginGetResponse on this same request.
            handler.Response = DirectCast(handler.Request, Net.WebRequest).EndGetResponse(asyncResult)
            handler.ResponseStream = DirectCast(handler.Response, Net.WebResponse).GetResponseStream()
            records = ParseRecords(DirectCast(handler.ResponseStream, IO.Stream))
        Catch
            TryCast(handler.ResponseStream, IO.Stream)?.Dispose()
            handler.IsBusy = False
            Throw
        End Try

        ' On success the stream is closed and Request and Response are released, so the next
        ' BeginGetRecords builds fresh objects.
        DirectCast(handler.ResponseStream, IO.Stream).Dispose()
        handler.Response = Nothing
        handler.Request = Nothing
        handler.IsComplete = True
        handler.IsBusy = False
        ' State 0 together with a non-Nothing result ends the end-side run with the parsed
        ' records.
        state = 0
        Return records
    End Function

    Public Shared Function SkipNode(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByVal ex As Exception, ByRef records As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef subReader As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result As RecordBase(), ByVal stream As IO.Stream) As RecordBase()
        ' State 21 is ReadNext's slot, so a non-element node is passed over simply by reading the
        ' next node.
        state = 21
        Return Nothing
    End Function

    Public Shared Function AppendStart(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef url As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasFilter As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal filter As String, ByVal handler As WebRequestHandler, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' The invariant culture keeps the number free of any culture-specific formatting; for
        ' example, 1000 is written as plain digits whatever the thread culture.
        url = url & String.Format(Globalization.CultureInfo.InvariantCulture, HiddenStrings.GetString(-567266384), start)

        ' This step repeats CheckCount's test itself, so state 4 is reached only when start was
        ' negative and left out. For example, start 0 and count -1 append the start value, give
        ' hasCount False and go to state 6, CheckFilter.
        hasCount = count >= 0
        state = If(hasCount, 5, 6)
        Return Nothing
    End Function

    Public Shared Function CheckComplete(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef complete As Boolean, ByRef records As RecordBase(), ByVal handler As WebRequestHandler, ByVal asyncResult As IAsyncResult) As RecordBase()
        complete = handler.IsComplete
        ' A handler whose IsComplete is already set goes to 12 and throws; otherwise 13 reads the
        ' reply.
        state = If(complete, 12, 13)
        Return Nothing
    End Function

    Public Shared Function CheckNodeName(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByVal ex As Exception, ByRef records As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef subReader As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result As RecordBase(), ByVal stream As IO.Stream) As RecordBase()
        nodeName = subReader.Name
        ' Only elements whose name equals the stored string become records (20). Any other element
        ' goes to SkipElement (19), which reads into that element's children rather than past
        ' them, so matching elements nested inside it are still found.
        state = If(nodeName = HiddenStrings.GetString(-567267210), 20, 19)
        Return Nothing
    End Function

    Public Shared Function UseMainReader(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByVal ex As Exception, ByRef records As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef subReader As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result As RecordBase(), ByVal stream As IO.Stream) As RecordBase()
        ' The main reader stands in as the sub-reader, and state 21 performs the first Read, since
        ' a new XmlReader sits before the first node.
        subReader = reader
        state = 21
        Return Nothing
    End Function

    Public Shared Function UnsupportedEnd(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef complete As Boolean, ByRef records As RecordBase(), ByVal handler As WebRequestHandler, ByVal asyncResult As IAsyncResult) As RecordBase()
        ' Reached when EndGetRecords is called on a handler whose reply was already parsed.
        Throw New InvalidOperationException
    End Function

    Public Shared Function PushReturnState(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByVal ex As Exception, ByRef records As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef subReader As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result As RecordBase(), ByVal stream As IO.Stream) As RecordBase()
        subReader = Nothing
        ' Pushing 26 makes PopState (23) dispose the reader and then jump to ReturnRecords.
        ' subReader is cleared first because it refers to the same reader.
        stack = New Integer() {26}
        state = 23
        Return Nothing
    End Function

    Public Shared Function CheckCount(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef url As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasFilter As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal filter As String, ByVal handler As WebRequestHandler, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        hasCount = count >= 0
        state = If(hasCount, 5, 6)
        Return Nothing
    End Function

    Public Shared Function PopState(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByVal ex As Exception, ByRef records As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef subReader As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result As RecordBase(), ByVal stream As IO.Stream) As RecordBase()

        ' The reader is disposed before the next state is chosen, on each of the three branches
        ' below.
        reader.Dispose()

        If stack Is Nothing Then

            state = 1

        Else

            ' An empty stack sends control straight to 26, ReturnRecords.
            If stack.Length = 0 Then state = 26 : Return Nothing
            state = stack(0)
            Dim remaining As Integer()
            ' The upper bound Length - 2 gives Length - 1 slots, one fewer than the stack. For
            ' example, stack {26} sets state 26, ReDim remaining(-1) makes an empty array, Copy
            ' moves nothing and stack becomes empty.
            ReDim remaining(stack.Length - 2)
            System.Array.Copy(stack, 1, remaining, 0, remaining.Length)
            stack = remaining

        End If
        Return Nothing
    End Function

    Public Shared Function CheckFilter(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef url As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasFilter As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal filter As String, ByVal handler As WebRequestHandler, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' Only Nothing is left out; a zero-length filter still counts as given and goes to
        ' AppendFilter (7).
        hasFilter = filter IsNot Nothing
        state = If(hasFilter, 7, 8)
        Return Nothing
    End Function

    Public Shared Function BeginDownload(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef url As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasFilter As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal filter As String, ByVal handler As WebRequestHandler, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' IsBusy is set before the request is created, so a concurrent begin routes to
        ' UnsupportedBegin once it reaches the busy check.
        handler.IsBusy = True
        handler.Request = Net.WebRequest.Create(requestUri)
        ' callback and asyncState pass through unchanged, and the returned IAsyncResult is the one
        ' EndGetRecords must later be given.
        asyncResult = DirectCast(handler.Request, Net.WebRequest).BeginGetResponse(callback, asyncState)
        state = 0
        Return asyncResult
    End Function

    Public Shared Function StartQuery(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef url As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasFilter As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal filter As String, ByVal handler As WebRequestHandler, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult

        ' url restarts from the stored text on every call, and each later step appends to it.
        url = HiddenStrings.GetString(-567266376)

        ' Zero counts as a given start; only negative values are left out. For example, start 0
        ' goes to 3 (AppendStart) and start -1 goes to 4 (CheckCount).
        hasStart = start >= 0
        state = If(hasStart, 3, 4)
        Return Nothing
    End Function

    Public Shared Function ReturnRecords(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByVal ex As Exception, ByRef records As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef subReader As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result As RecordBase(), ByVal stream As IO.Stream) As RecordBase()

        ' The list built since OpenReader becomes an array in document order; if no element
        ' matched, the array is empty, not Nothing.
        result = records.ToArray
        state = 0
        Return result
    End Function

    ''' <summary>
    ''' Adds the current element as a record and moves to the next node.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function AddRecord(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByVal ex As Exception, ByRef records As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef subReader As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result As RecordBase(), ByVal stream As IO.Stream) As RecordBase()

        ' ReadOuterXml returns the element's own markup with all its children as one string, which
        ' XmlParseContext wraps.
        records.Add(New XmlParseContext(subReader.ReadOuterXml))

        ' ReadOuterXml has already moved to the node after the element, which is checked next.
        hasMore = Not subReader.EOF
        ' Going straight back to 16 instead of 21 avoids a second Read, which would skip the node
        ' right after the element.
        state = If(hasMore, 16, 22)
        Return Nothing
    End Function

    Public Shared Function UnsupportedBegin(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef url As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasFilter As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal filter As String, ByVal handler As WebRequestHandler, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        Throw New InvalidOperationException
    End Function

    Public Shared Function SkipElement(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByVal ex As Exception, ByRef records As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef subReader As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result As RecordBase(), ByVal stream As IO.Stream) As RecordBase()
        state = 21
        Return Nothing
    End Function

    Public Shared Function OpenReader(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByVal ex As Exception, ByRef records As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef subReader As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result As RecordBase(), ByVal stream As IO.Stream) As RecordBase()
        records = New List(Of RecordBase)
        reader = Xml.XmlReader.Create(stream)
        state = 15
        Return Nothing
    End Function

    Public Shared Function ReadNext(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByVal ex As Exception, ByRef records As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef subReader As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result As RecordBase(), ByVal stream As IO.Stream) As RecordBase()
        ' Read returns False at the end of input, and 22 (PushReturnState) starts the wind-down.
        hasMore = subReader.Read
        state = If(hasMore, 16, 22)
        Return Nothing
    End Function

    Public Shared Function AppendFilter(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef url As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasFilter As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal filter As String, ByVal handler As WebRequestHandler, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' EscapeDataString percent-encodes the filter; for example, "a b&c" becomes "a%20b%26c".
        url = url & String.Format(Globalization.CultureInfo.InvariantCulture, HiddenStrings.GetString(-567266415), Uri.EscapeDataString(filter))
        ' This step repeats BuildUri's trimming and URI build, so a filtered request never passes
        ' through state 8.
        url = url.Remove(url.Length - 1)
        ' The stored prefix plus url is resolved against handler.BaseAddress by the Uri(Uri,
        ' String) constructor.
        requestUri = New Uri(handler.BaseAddress, HiddenStrings.GetString(-567267231) & url)
        busy = handler.IsBusy
        ' A busy handler goes to 9, where UnsupportedBegin throws; otherwise 10 sends the request.
        state = If(busy, 9, 10)
        Return Nothing
    End Function

    Public Shared Function AppendCount(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef url As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasFilter As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal filter As String, ByVal handler As WebRequestHandler, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' The count is formatted with the invariant culture, as the start value is.
        url = url & String.Format(Globalization.CultureInfo.InvariantCulture, HiddenStrings.GetString(-567266431), count)
        ' This step repeats CheckFilter's test, so state 6 is reached only when count was negative
        ' and left out.
        hasFilter = filter IsNot Nothing
        state = If(hasFilter, 7, 8)
        Return Nothing
    End Function

    Public Shared Function BuildUri(ByRef state As Integer, ByRef reserved As Integer, ByRef stack As Integer(), ByRef url As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasFilter As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal filter As String, ByVal handler As WebRequestHandler, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' Removing the final character runs whichever pieces were appended, since AppendFilter
        ' repeats this same step.
        url = url.Remove(url.Length - 1)
        requestUri = New Uri(handler.BaseAddress, HiddenStrings.GetString(-567267231) & url)
        ' The busy test comes after the URI is built, so a malformed address throws before any
        ' busy check.
        busy = handler.IsBusy
        state = If(busy, 9, 10)
        Return Nothing
    End Function

End Class
