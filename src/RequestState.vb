' Builds a query from optional start, count and key values, sends it as an asynchronous web
' request, and parses the XML reply into records. Each public entry point hands one of three step
' tables to the base type's runner: BeginSteps to build and send, EndSteps to collect the reply,
' and ParseSteps to read the XML. Steps share data only through their ByRef variables and the
' state number they write, so a branch is taken by writing a different number. The fields Request,
' Response and ResponseStream carry one request from the Begin call to the End call, and
' EndResponse parses while the stream is still open.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Xml

''' <summary>
''' Holds the lifecycle of one web request. IsBusy is set when a request starts and cleared once
''' its response has been parsed or the request has failed. IsCompleted is set only when the
''' response has been parsed. Each shared method is one step: it writes the next step number into
''' state, and 0 marks a finished call whose return value is the result.
''' </summary>
Public NotInheritable Class RequestState
    Inherits RequestBase

    ''' <summary>
    ''' Holds the WebRequest made by BeginRequest, typed as Object and cast at each use; EndResponse
    ''' sets it to Nothing after a successful parse.
    ''' </summary>
    Public Request As Object
    ''' <summary>
    ''' Holds the WebResponse from EndGetResponse; it is set to Nothing once the records are read.
    ''' </summary>
    Public Response As Object
    ''' <summary>
    ''' Holds the response body stream. EndResponse disposes it on success and on failure but leaves
    ''' the reference in place.
    ''' </summary>
    Public ResponseStream As Object
    Public IsBusy As Boolean
    Public IsCompleted As Boolean

    ''' <summary>
    ''' Read the table as state less 2. StartQuery writes 3 (AppendStart) or 4 (CheckCount), and the
    ''' chain continues up to 10 for BeginRequest. State 9, chosen when IsBusy is already set, lands
    ''' on the Nothing slot. Example: start 0, count -1 and key Nothing run StartQuery, AppendStart,
    ''' CheckKey and BuildUri, then BeginRequest when the instance is not busy.
    ''' </summary>
    Private Shared ReadOnly BeginSteps As BeginStep(Of RequestState)() = {AddressOf StartQuery, AddressOf AppendStart, AddressOf CheckCount, AddressOf AppendCount, AddressOf CheckKey, AddressOf AppendKeyAndBuildUri, AddressOf BuildUri, Nothing, AddressOf BeginRequest}

    ''' <summary>
    ''' Read the table as state less 11. CheckCompleted writes 13 to reach EndResponse, or 12, the
    ''' Nothing slot, when the records were already collected.
    ''' </summary>
    Private Shared ReadOnly EndSteps As EndStep(Of RequestState)() = {AddressOf CheckCompleted, Nothing, AddressOf EndResponse}

    ''' <summary>
    ''' The parse steps, indexed by state less 14.
    ''' </summary>
    Private Shared ReadOnly ParseSteps As ParseStep() = {AddressOf CreateReader, AddressOf CopyReader, AddressOf CheckNodeType, AddressOf SkipNode, AddressOf CheckElementName, AddressOf SkipElement, AddressOf AddRecordAndRead, AddressOf ReadNextNode, AddressOf ClearReader, AddressOf DisposeReaderAndReturn, AddressOf PopReturnState, AddressOf PopReturnState, AddressOf ReturnRecords}

    ''' <summary>
    ''' Starts the request for the records; a negative number or a Nothing text is left out of it.
    ''' </summary>
    Public Function BeginGetRecords(ByVal start As Integer, ByVal count As Integer, ByVal keyText As String, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' Passes Me as the owner, so the steps read BaseAddress and IsBusy and store the request
        ' on this instance.
        Return RunBegin(BeginSteps, start, count, keyText, Me, callback, asyncState)
    End Function

    Public Function EndGetRecords(ByVal asyncResult As IAsyncResult) As RecordBase()
        ' Must be given the IAsyncResult that BeginGetRecords returned, because EndResponse passes
        ' it to the stored request's EndGetResponse.
        Return RunEnd(EndSteps, Me, asyncResult)
    End Function

    Public Shared Function ParseRecords(ByVal stream As Stream) As RecordBase()
        ' Works on any readable XML stream; the parse steps dispose only the XmlReader built over
        ' the stream, not the stream itself.
        Return RunParse(ParseSteps, 1, stream)
    End Function

    Public Shared Function EndResponse(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef completed As Boolean, ByRef records As RecordBase(), ByVal owner As RequestState, ByVal asyncResult As IAsyncResult) As RecordBase()
        ' The XML must be fully read into records before the stream is disposed a few lines down,
        ' because the reader pulls its data from that stream.
        ' A failed request or reply disposes the stream and clears IsBusy before the error goes on.
        Try
            ' Completes the pending request; server and connection errors surface here and go to
            ' the Catch.
            owner.Response = DirectCast(owner.Request, WebRequest).EndGetResponse(asyncResult)
            owner.ResponseStream = DirectCast(owner.Response, WebResponse).GetResponseStream()
            records = ParseRecords(DirectCast(owner.ResponseStream, Stream))
        Catch
            ' TryCast and ?. let this line run even when no stream was obtained.
            TryCast(owner.ResponseStream, Stream)?.Dispose()
            owner.IsBusy = False
            ' Throw without an operand passes on the original exception with its stack trace.
            Throw
        End Try
        DirectCast(owner.ResponseStream, Stream).Dispose()
        owner.Response = Nothing
        owner.Request = Nothing
        ' Once IsCompleted is set, a further End call is routed to the empty slot of EndSteps.
        owner.IsCompleted = True
        owner.IsBusy = False
        state = 0
        Return records
    End Function

    Public Shared Function CopyReader(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        ' reader is the loop's working copy. sourceReader keeps the same object so it can still be
        ' disposed after ClearReader sets reader to Nothing.
        reader = sourceReader
        ' State 21 is ReadNextNode, which moves onto the first node before any check.
        state = 21
        Return Nothing
    End Function

    Public Shared Function ReadNextNode(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        ' Read steps into an element's children, so elements nested inside a non-matching element
        ' are still visited.
        hasNode = reader.Read()
        ' State 16 runs CheckNodeType on the new node; state 22 starts cleanup at the end of
        ' input.
        state = If(hasNode, 16, 22)
        Return Nothing
    End Function

    Public Shared Function CheckKey(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasKey As Boolean, ByRef requestUri As Uri, ByRef isBusy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal keyText As String, ByVal owner As RequestState, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' Only Nothing leaves the key out; an empty string still adds the key fragment.
        hasKey = keyText IsNot Nothing
        state = If(hasKey, 7, 8)
        Return Nothing
    End Function

    Public Shared Function AppendStart(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasKey As Boolean, ByRef requestUri As Uri, ByRef isBusy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal keyText As String, ByVal owner As RequestState, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' Formatting with InvariantCulture keeps the number's text the same whatever the machine's
        ' culture.
        query = String.Concat(query, String.Format(CultureInfo.InvariantCulture, HiddenStrings.GetString(-567266384), start))
        ' AppendStart checks count itself, so CheckCount is reached only when start was negative.
        hasCount = count >= 0
        state = If(hasCount, 5, 6)
        Return Nothing
    End Function

    Public Shared Function CheckElementName(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        nodeName = reader.Name
        ' Only elements with this name become records; any other element goes to 19 and is read
        ' into, not skipped.
        state = If(nodeName = HiddenStrings.GetString(-567267210), 20, 19)
        Return Nothing
    End Function

    Public Shared Function AppendKeyAndBuildUri(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasKey As Boolean, ByRef requestUri As Uri, ByRef isBusy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal keyText As String, ByVal owner As RequestState, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' EscapeDataString percent-encodes the key, so characters such as & or = cannot split it
        ' into extra query parts.
        query = String.Concat(query, String.Format(CultureInfo.InvariantCulture, HiddenStrings.GetString(-567266415), Uri.EscapeDataString(keyText)))
        ' Drops the final character of the assembled query, which is the end of the last fragment
        ' appended.
        query = query.Remove(query.Length - 1)
        ' The path fragment and query are resolved against BaseAddress using the standard relative
        ' Uri rules.
        requestUri = New Uri(owner.BaseAddress, String.Concat(HiddenStrings.GetString(-567263238), query))
        isBusy = owner.IsBusy
        ' State 9 has no step in BeginSteps; state 10 is BeginRequest.
        state = If(isBusy, 9, 10)
        Return Nothing
    End Function

    Public Shared Function CheckCompleted(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef completed As Boolean, ByRef records As RecordBase(), ByVal owner As RequestState, ByVal asyncResult As IAsyncResult) As RecordBase()
        completed = owner.IsCompleted
        ' State 13 reaches EndResponse; state 12 is taken when the records were already collected.
        state = If(completed, 12, 13)
        Return Nothing
    End Function

    Public Shared Function CheckNodeType(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        nodeType = reader.NodeType
        ' Text, whitespace, comments and other non-element nodes go to SkipNode (17); elements go
        ' to the name check (18).
        state = If(nodeType = XmlNodeType.Element, 18, 17)
        Return Nothing
    End Function

    Public Shared Function DisposeReaderAndReturn(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        ' This is the same object the loop read through as reader. XmlReader.Create leaves the
        ' stream open by default, so EndResponse disposes the stream itself.
        sourceReader.Dispose()
        ' Pops like PopReturnState. ClearReader pushed {26}, so this step returns 26 and leaves an
        ' empty stack.
        If returnStack Is Nothing Then
            state = 1
            Return Nothing
        End If
        If returnStack.Length = 0 Then
            state = 26
            Return Nothing
        End If
        state = returnStack(0)
        Dim remaining As Integer() = New Integer(returnStack.Length - 2) {}
        Array.Copy(returnStack, 1, remaining, 0, remaining.Length)
        returnStack = remaining
        Return Nothing
    End Function

    Public Shared Function BuildUri(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasKey As Boolean, ByRef requestUri As Uri, ByRef isBusy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal keyText As String, ByVal owner As RequestState, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' Ends the query the same way AppendKeyAndBuildUri does, but with no key: the last
        ' character is dropped before the Uri is built.
        query = query.Remove(query.Length - 1)
        requestUri = New Uri(owner.BaseAddress, String.Concat(HiddenStrings.GetString(-567263238), query))
        isBusy = owner.IsBusy
        state = If(isBusy, 9, 10)
        Return Nothing
    End Function

    Public Shared Function CheckCount(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasKey As Boolean, ByRef requestUri As Uri, ByRef isBusy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal keyText As String, ByVal owner As RequestState, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' Zero counts as present; only a negative count is left out.
        hasCount = count >= 0
        state = If(hasCount, 5, 6)
        Return Nothing
    End Function

    Public Shared Function ClearReader(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        ' Only reader is cleared; sourceReader still refers to the same reader, so
        ' DisposeReaderAndReturn can dispose it.
        reader = Nothing
        ' Pushes 26 as the return state, so that after step 23 disposes the reader, control
        ' reaches ReturnRecords.
        returnStack = New Integer() {26}
        state = 23
        Return Nothing
    End Function

    Public Shared Function AddRecordAndRead(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        ' ReadOuterXml returns the whole element with its children and leaves the reader on the
        ' node after it.
        records.Add(New XmlParseContext(reader.ReadOuterXml()))
        hasNode = Not reader.EOF
        ' Goes to 16, not 21, because the reader already sits on the next node and another Read
        ' would pass it by. Example: for <a/><a/> the second a is checked straight away.
        state = If(hasNode, 16, 22)
        Return Nothing
    End Function

    Public Shared Function StartQuery(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasKey As Boolean, ByRef requestUri As Uri, ByRef isBusy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal keyText As String, ByVal owner As RequestState, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' The query starts from a fixed prefix, and each optional part is appended to it.
        query = HiddenStrings.GetString(-567263262)
        ' Zero is a valid start; -1 or below leaves start out of the query.
        hasStart = start >= 0
        state = If(hasStart, 3, 4)
        Return Nothing
    End Function

    Public Shared Function PopReturnState(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        ' Uses the same pop logic as DisposeReaderAndReturn but disposes nothing. Nothing leads to
        ' 1, and an empty stack leads to 26.
        If returnStack Is Nothing Then
            state = 1
            Return Nothing
        End If
        If returnStack.Length = 0 Then
            state = 26
            Return Nothing
        End If
        state = returnStack(0)
        Dim remaining As Integer() = New Integer(returnStack.Length - 2) {}
        Array.Copy(returnStack, 1, remaining, 0, remaining.Length)
        returnStack = remaining
        Return Nothing
    End Function

    Public Shared Function SkipNode(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        ' Returns to ReadNextNode to move past this node.
        state = 21
        Return Nothing
    End Function

    Public Shared Function AppendCount(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasKey As Boolean, ByRef requestUri As Uri, ByRef isBusy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal keyText As String, ByVal owner As RequestState, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' Runs after AppendStart, so when both values are present the count fragment follows the
        ' start fragment.
        query = String.Concat(query, String.Format(CultureInfo.InvariantCulture, HiddenStrings.GetString(-567266431), count))
        ' Evaluates the key here as CheckKey would, so that step is not visited.
        hasKey = keyText IsNot Nothing
        state = If(hasKey, 7, 8)
        Return Nothing
    End Function

    Public Shared Function ReturnRecords(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        ' ToArray copies the list, so the returned array does not change along with it.
        result = records.ToArray()
        state = 0
        Return result
    End Function

    Public Shared Function BeginRequest(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasKey As Boolean, ByRef requestUri As Uri, ByRef isBusy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal keyText As String, ByVal owner As RequestState, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        ' Marks the instance busy. AppendKeyAndBuildUri and BuildUri check this flag, and
        ' EndResponse clears it once the reply is parsed or has failed.
        owner.IsBusy = True
        owner.Request = WebRequest.Create(requestUri)
        ' Starts the request without blocking. The callback runs when the response is ready, and
        ' the returned IAsyncResult is what EndGetRecords needs.
        asyncResult = DirectCast(owner.Request, WebRequest).BeginGetResponse(callback, asyncState)
        state = 0
        Return asyncResult
    End Function

    Public Shared Function SkipElement(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        ' Continues to ReadNextNode, which moves into this element's children rather than skipping
        ' them.
        state = 21
        Return Nothing
    End Function

    Public Shared Function CreateReader(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()
        records = New List(Of RecordBase)()
        ' Reading starts at the stream's current position.
        sourceReader = XmlReader.Create(stream)
        ' State 15 is CopyReader.
        state = 15
        Return Nothing
    End Function
End Class
