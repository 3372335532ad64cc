Partial Public NotInheritable Class WebOperations
    Inherits RequestBase

    ''' <summary>
    ''' Holds the Net.WebRequest from RequestSend until ResponseRead ends it. It is typed Object, so
    ''' every use casts, and a value of the wrong type fails at run time with InvalidCastException.
    ''' </summary>
    Public ActiveRequest As Object
    Public ActiveResponse As Object
    Public ResponseStream As Object
    ''' <summary>
    ''' RequestSend sets IsBusy, and ResponseRead clears it once the reply has been parsed or the
    ''' request has failed. In this class, only ResponseRead sets IsCompleted.
    ''' </summary>
    Public IsBusy As Boolean
    Public IsCompleted As Boolean

    Private Shared ReadOnly BeginSteps As BeginStep(Of WebOperations)() = {AddressOf RequestStart, AddressOf RequestAppendStart, AddressOf RequestCheckCount, AddressOf RequestAppendCount, AddressOf RequestCheckName, AddressOf RequestAppendNameAndBuildUri, AddressOf RequestBuildUri, AddressOf RequestInvalidState, AddressOf RequestSend}

    Private Shared ReadOnly EndSteps As EndStep(Of WebOperations)() = {AddressOf ResponseCheckCompleted, AddressOf ResponseInvalidState, AddressOf ResponseRead}

    ''' <summary>
    ''' The parse steps, indexed by state less 14.
    ''' </summary>
    Private Shared ReadOnly ParseSteps As ParseStep() = {AddressOf ParseStart, AddressOf ParseOpenReader, AddressOf ParseCheckNodeType, AddressOf ParseEnterLoop, AddressOf ParseCheckElementName, AddressOf ParseContinueLoop, AddressOf ParseAddElement, AddressOf ParseReadNext, AddressOf ParseLeaveReader, AddressOf ParseDisposeReader, AddressOf ParseReturn, AddressOf ParseReturn, AddressOf ParseFinish}

    ''' <summary>
    ''' Starts the request for the records; a negative number or a Nothing text is left out of it.
    ''' </summary>
    Public Function BeginGetRecords(ByVal start As Integer, ByVal count As Integer, ByVal name As String, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult
        Return RunBegin(BeginSteps, start, count, name, Me, callback, asyncState)
    End Function

    Public Function EndGetRecords(ByVal asyncResult As IAsyncResult) As RecordBase()
        Return RunEnd(EndSteps, Me, asyncResult)
    End Function

    Public Shared Function ParseRecords(ByVal stream As IO.Stream) As RecordBase()
        Return RunParse(ParseSteps, 2, stream)
    End Function

    ''' <summary>
    ''' Each Parse step does one piece of the XML read and stores the next step number in state. A
    ''' state of 0 marks the end, and steps that leave a non-zero state return Nothing. Element
    ''' nodes go to 18, and every other node kind (text, whitespace, end tags, declarations) goes to
    ''' 17.
    ''' </summary>
    Shared Function ParseCheckNodeType(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()
        nodeType = current.NodeType
        If nodeType = Xml.XmlNodeType.Element Then
            state = 18
        Else
            state = 17
        End If
        Return Nothing
    End Function

    Shared Function ParseDisposeReader(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()
        reader.Dispose()

        ' A Nothing stack goes to state 2 and an empty one goes to 26. Otherwise the head becomes
        ' the next state and is removed.
        If returnStack Is Nothing Then
            state = 2
            Return Nothing
        End If

        If returnStack.Length = 0 Then
            state = 26
            Return Nothing
        Else
            state = returnStack(0)
            ' The upper bound Length - 2 gives Length - 1 slots, so {26} becomes an empty array
            ' and {26, 5} becomes {5}.
            Dim rest As Integer() = New Integer(returnStack.Length - 2) {}
            Array.Copy(returnStack, 1, rest, 0, rest.Length)
            returnStack = rest
            Return Nothing
        End If

    End Function

    Shared Function ParseEnterLoop(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()
        state = 21
        Return Nothing
    End Function

    ''' <summary>
    ''' The count is formatted with InvariantCulture, so the number is written the same way whatever
    ''' the machine's culture is.
    ''' </summary>
    Shared Function RequestAppendCount(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasName As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, start As Integer, count As Integer, name As String, client As WebOperations, callback As AsyncCallback, asyncState As Object) As IAsyncResult

        query &= String.Format(Globalization.CultureInfo.InvariantCulture, HiddenStrings.GetString(-567266431), count)
        ' This is a reference test, so an empty string still counts as a name and is appended.
        ' Only Nothing leaves the name out.
        hasName = name IsNot Nothing
        If hasName Then
            state = 7
        Else
            state = 8
        End If
        Return Nothing
    End Function

    Shared Function RequestCheckCount(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasName As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, start As Integer, count As Integer, name As String, client As WebOperations, callback As AsyncCallback, asyncState As Object) As IAsyncResult
        ' Zero counts as present and is sent. Any negative count leaves the count out of the
        ' query.
        hasCount = count >= 0

        If hasCount Then
            state = 5
        Else
            state = 6
        End If
        Return Nothing
    End Function

    Shared Function RequestBuildUri(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasName As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, start As Integer, count As Integer, name As String, client As WebOperations, callback As AsyncCallback, asyncState As Object) As IAsyncResult
        ' Drops the last character of query. Query must hold at least one character here, or
        ' Remove throws ArgumentOutOfRangeException.
        query = query.Remove(query.Length - 1)
        ' client.BaseAddress is the base, and the fixed prefix plus query is resolved relative to it.
        requestUri = New Uri(client.BaseAddress, String.Concat(HiddenStrings.GetString(-567263848), query))
        ' A client whose IsBusy is still set from RequestSend goes to state 9 rather than 10.
        busy = client.IsBusy
        If busy Then
            state = 9
        Else
            state = 10
        End If
        Return Nothing
    End Function

    Shared Function ParseStart(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()
        ' Every call starts with a fresh list, so records from an earlier reply do not carry over.
        items = New List(Of RecordBase)
        ' The reader reads input directly. ResponseRead disposes the stream only after parsing
        ' returns, so the stream stays open for the whole parse.
        reader = Xml.XmlReader.Create(input)
        state = 15
        Return Nothing
    End Function

    Shared Function ParseOpenReader(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()
        ' Current aliases reader. ParseLeaveReader clears only current, which leaves reader for
        ' disposal.
        current = reader
        state = 21
        Return Nothing
    End Function

    Shared Function RequestStart(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasName As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, start As Integer, count As Integer, name As String, client As WebOperations, callback As AsyncCallback, asyncState As Object) As IAsyncResult
        query = HiddenStrings.GetString(-567266376)
        ' A negative start leaves start out of the query, while zero is sent.
        hasStart = start >= 0
        If hasStart Then
            state = 3
        Else
            state = 4
        End If
        Return Nothing
    End Function

    Shared Function ParseFinish(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()
        ' A reply with no matching elements gives a zero-length array, not Nothing.
        result = items.ToArray
        state = 0
        Return result
    End Function


    Shared Function ResponseCheckCompleted(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef completed As Boolean, ByRef records() As RecordBase, client As WebOperations, asyncResult As IAsyncResult) As RecordBase()
        completed = client.IsCompleted
        If completed Then
            state = 12
        Else
            state = 13
        End If
        Return Nothing
    End Function

    Shared Function ParseCheckElementName(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()
        nodeName = current.Name
        ' Only elements whose name equals this fixed string become records. All other elements
        ' take state 19.
        If nodeName = HiddenStrings.GetString(-567267210) Then
            state = 20
        Else
            state = 19
        End If
        Return Nothing
    End Function

    Shared Function RequestInvalidState(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasName As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, start As Integer, count As Integer, name As String, client As WebOperations, callback As AsyncCallback, asyncState As Object) As IAsyncResult
        ' Throws InvalidOperationException. Nothing is sent, and no client field is changed.
        Throw New InvalidOperationException()
    End Function

    ''' <summary>
    ''' Pops returnStack in the same way as ParseDisposeReader, but leaves the reader open.
    ''' </summary>
    Shared Function ParseReturn(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()

        If returnStack Is Nothing Then
            state = 2
            Return Nothing
        End If

        If returnStack.Length = 0 Then
            state = 26
            Return Nothing
        Else
            state = returnStack(0)
            Dim rest As Integer() = New Integer(returnStack.Length - 2) {}
            Array.Copy(returnStack, 1, rest, 0, rest.Length)
            returnStack = rest
            Return Nothing
        End If

    End Function

    Shared Function ResponseRead(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef completed As Boolean, ByRef records() As RecordBase, client As WebOperations, asyncResult As IAsyncResult) As RecordBase()
        ' EndGetResponse waits if the reply has not arrived yet, and it rethrows any failure of
        ' the request, such as a WebException for an HTTP error status. In that case, as when the
        ' reply cannot be parsed, the stream is disposed and IsBusy cleared before the failure goes
        ' on, so the client can send again.
        Try
            client.ActiveResponse = DirectCast(client.ActiveRequest, Net.WebRequest).EndGetResponse(asyncResult)
            client.ResponseStream = DirectCast(client.ActiveResponse, Net.WebResponse).GetResponseStream

            ' Parsing finishes before the stream is disposed. The records are built from strings
            ' returned by ReadOuterXml, not from the stream.
            records = ParseRecords(DirectCast(client.ResponseStream, IO.Stream))
        Catch
            TryCast(client.ResponseStream, IO.Stream)?.Dispose()
            client.IsBusy = False
            Throw
        End Try
        DirectCast(client.ResponseStream, IO.Stream).Dispose()

        ' Both references are cleared, and IsBusy drops once the records are ready.
        client.ActiveResponse = Nothing
        client.ActiveRequest = Nothing

        client.IsCompleted = True
        client.IsBusy = False


        state = 0
        Return records
    End Function

    Shared Function ParseReadNext(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()
        ' Read returns False at the end of input, which leads to state 22.
        hasMore = current.Read
        If hasMore Then
            state = 16
        Else
            state = 22
        End If
        Return Nothing
    End Function

    Shared Function RequestCheckName(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasName As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, start As Integer, count As Integer, name As String, client As WebOperations, callback As AsyncCallback, asyncState As Object) As IAsyncResult
        ' Uses the same reference test as RequestAppendCount, so an empty name still goes to state
        ' 7.
        hasName = name IsNot Nothing
        If hasName Then
            state = 7
        Else
            state = 8
        End If
        Return Nothing
    End Function


    Shared Function RequestAppendNameAndBuildUri(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasName As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, start As Integer, count As Integer, name As String, client As WebOperations, callback As AsyncCallback, asyncState As Object) As IAsyncResult

        ' EscapeDataString percent-encodes reserved characters. For example, "a b&c" is sent as
        ' "a%20b%26c" and cannot split into extra query fields.
        query &= String.Format(Globalization.CultureInfo.InvariantCulture, HiddenStrings.GetString(-567266415), System.Uri.EscapeDataString(name))
        ' Applies the same trim of the last character as RequestBuildUri.
        query = query.Remove(query.Length - 1)
        requestUri = New Uri(client.BaseAddress, String.Concat(HiddenStrings.GetString(-567263848), query))
        busy = client.IsBusy
        If busy Then
            state = 9
        Else
            state = 10
        End If
        Return Nothing
    End Function


    Shared Function RequestAppendStart(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasName As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, start As Integer, count As Integer, name As String, client As WebOperations, callback As AsyncCallback, asyncState As Object) As IAsyncResult

        ' The start value is formatted with InvariantCulture, like the count.
        query &= String.Format(Globalization.CultureInfo.InvariantCulture, HiddenStrings.GetString(-567266384), start)

        hasCount = (count >= 0)
        If hasCount Then
            state = 5
        Else
            state = 6
        End If
        Return Nothing
    End Function

    Shared Function RequestSend(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasName As Boolean, ByRef requestUri As Uri, ByRef busy As Boolean, ByRef asyncResult As IAsyncResult, start As Integer, count As Integer, name As String, client As WebOperations, callback As AsyncCallback, asyncState As Object) As IAsyncResult

        ' Any earlier ActiveRequest is replaced. The returned IAsyncResult must reach ResponseRead
        ' for EndGetResponse.
        client.IsBusy = True
        client.ActiveRequest = Net.WebRequest.Create(requestUri)
        ' BeginGetResponse returns at once. The callback runs when the reply arrives, with
        ' asyncState as its AsyncState.
        asyncResult = DirectCast(client.ActiveRequest, Net.WebRequest).BeginGetResponse(callback, asyncState)
        state = 0
        Return asyncResult
    End Function

    Shared Function ParseAddElement(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()
        ' ReadOuterXml takes the whole element with its children and moves the reader past its end
        ' tag. As a result, a matching element nested inside it does not become a record of its
        ' own.
        items.Add(New XmlParseContext(current.ReadOuterXml))

        hasMore = Not current.EOF

        If hasMore Then
            state = 16
        Else
            state = 22
        End If
        Return Nothing
    End Function

    Shared Function ResponseInvalidState(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef completed As Boolean, ByRef records() As RecordBase, client As WebOperations, asyncResult As IAsyncResult) As RecordBase()
        Throw New InvalidOperationException()
    End Function


    Shared Function ParseLeaveReader(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()
        current = Nothing
        ' Pushing 26 makes the pop in the step at state 23 resume at 26. For example, {26} pops to
        ' state 26 and leaves an empty stack.
        returnStack = {26}
        state = 23
        Return Nothing
    End Function

    Shared Function ParseContinueLoop(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef items As List(Of RecordBase), ByRef reader As Xml.XmlReader, ByRef current As Xml.XmlReader, ByRef nodeType As Xml.XmlNodeType, ByRef nodeName As String, ByRef hasMore As Boolean, ByRef result() As RecordBase, input As IO.Stream) As RecordBase()
        state = 21
        Return Nothing
    End Function

End Class
