Imports System.IO
Imports System.Xml

''' <summary>
''' What the three records clients share: the service's base address, and the runners of their
''' step machines. Each runner calls the step for the current state until the state is 0; the
''' steps are indexed by state less the entry state, and a state with no step throws.
''' </summary>
Public MustInherit Class RequestBase
    Public BaseAddress As Uri

    Protected Delegate Function BeginStep(Of TOwner)(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef query As String, ByRef hasStart As Boolean, ByRef hasCount As Boolean, ByRef hasKey As Boolean, ByRef requestUri As Uri, ByRef isBusy As Boolean, ByRef asyncResult As IAsyncResult, ByVal start As Integer, ByVal count As Integer, ByVal keyText As String, ByVal owner As TOwner, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult

    Protected Delegate Function EndStep(Of TOwner)(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef completed As Boolean, ByRef records As RecordBase(), ByVal owner As TOwner, ByVal asyncResult As IAsyncResult) As RecordBase()

    Protected Delegate Function ParseStep(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByRef records As List(Of RecordBase), ByRef sourceReader As XmlReader, ByRef reader As XmlReader, ByRef nodeType As XmlNodeType, ByRef nodeName As String, ByRef hasNode As Boolean, ByRef result As RecordBase(), ByVal stream As Stream) As RecordBase()

    ''' <summary>
    ''' Builds the request's address from the three values and sends it: states 2 to 10.
    ''' </summary>
    Protected Shared Function RunBegin(Of TOwner)(steps As BeginStep(Of TOwner)(), start As Integer, count As Integer, keyText As String, owner As TOwner, callback As AsyncCallback, asyncState As Object) As IAsyncResult
        Dim state As Integer = 2
        Dim handlerState As Integer
        Dim returnStack As Integer() = Nothing
        Dim query As String = Nothing
        Dim hasStart, hasCount, hasKey, isBusy As Boolean
        Dim requestUri As Uri = Nothing
        Dim asyncResult As IAsyncResult = Nothing
        Dim returned As IAsyncResult = Nothing
        Do While state <> 0
            Dim current As BeginStep(Of TOwner) = steps(state - 2)
            If current Is Nothing Then Throw New InvalidOperationException()
            returned = current(state, handlerState, returnStack, query, hasStart, hasCount, hasKey, requestUri, isBusy, asyncResult, start, count, keyText, owner, callback, asyncState)
        Loop
        Return returned
    End Function

    ''' <summary>
    ''' Ends the request and parses its reply: states 11 to 13.
    ''' </summary>
    Protected Shared Function RunEnd(Of TOwner)(steps As EndStep(Of TOwner)(), owner As TOwner, asyncResult As IAsyncResult) As RecordBase()
        Dim state As Integer = 11
        Dim handlerState As Integer
        Dim returnStack As Integer() = Nothing
        Dim completed As Boolean
        Dim records As RecordBase() = Nothing
        Dim returned As RecordBase() = Nothing
        Do While state <> 0
            Dim current As EndStep(Of TOwner) = steps(state - 11)
            If current Is Nothing Then Throw New InvalidOperationException()
            returned = current(state, handlerState, returnStack, completed, records, owner, asyncResult)
        Loop
        Return returned
    End Function

    ''' <summary>
    ''' Reads the records of a reply: states 14 to 26. An exception while the reader is open
    ''' (states 15 to 22) goes to the dispose-and-pop step 23 with a Nothing stack, and the pop
    ''' sends it to rethrowState, which throws it again.
    ''' </summary>
    Protected Shared Function RunParse(steps As ParseStep(), rethrowState As Integer, stream As Stream) As RecordBase()
        Dim state As Integer = 14
        Dim handlerState As Integer
        Dim returnStack As Integer() = Nothing
        Dim failure As Exception = Nothing
        Dim records As List(Of RecordBase) = Nothing
        Dim sourceReader As XmlReader = Nothing
        Dim reader As XmlReader = Nothing
        Dim nodeType As XmlNodeType
        Dim nodeName As String = Nothing
        Dim hasNode As Boolean
        Dim result As RecordBase() = Nothing
        Dim returned As RecordBase() = Nothing
        Do While state <> 0
            If state = rethrowState Then Throw failure
            Dim current As ParseStep = steps(state - 14)
            If current Is Nothing Then Throw New InvalidOperationException()
            Try
                returned = current(state, handlerState, returnStack, failure, records, sourceReader, reader, nodeType, nodeName, hasNode, result, stream)
            Catch ex As Exception When state >= 15 AndAlso state <= 22
                failure = ex
                returnStack = Nothing
                state = 23
            End Try
        Loop
        Return returned
    End Function
End Class
