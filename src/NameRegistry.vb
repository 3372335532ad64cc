Partial Public NotInheritable Class NameRegistry

    ''' <summary>
    ''' The Equals steps compare only the name and the CRC, so Length and Data play no part in
    ''' equality.
    ''' </summary>
    Public Length As UInteger
    Public Name As String
    Public Data As Object
    Public Crc As UInteger
    Public Shared AllKeys As List(Of String)
    Public Shared MainKeys As List(Of String)
    Public Shared ExtraKeys As List(Of String)

    Shared Sub New()
        InitializeKeyLists(0, 0, Nothing)
    End Sub

    Public Sub New(length As UInteger, name As String, data As IO.MemoryStream, crc As UInteger)
        Me.Length = length
        Me.Name = name
        Me.Data = data
        Me.Crc = crc
    End Sub

    Public Function GetName() As String
        Return GetName(0, 0, Nothing, Nothing, Me)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim state As Integer = 4
        Dim auxState As Integer
        Dim returnStack As Integer() = Nothing
        Dim result, matches, returnValue As Boolean
        Dim right As NameRegistry = TryCast(obj, NameRegistry)
        Do While state <> 0
            Select Case state
                Case 4
                    EqualsCompare(state, auxState, returnStack, result, matches, returnValue, Me, right)
                Case 5
                    EqualsReturnTrue(state, auxState, returnStack, result, matches, returnValue, Me, right)
                Case 6
                    EqualsReturnResult(state, auxState, returnStack, result, matches, returnValue, Me, right)
            End Select
        Loop
        Return returnValue
    End Function

    Shared Function EqualsReturnTrue(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef result As Boolean, ByRef matches As Boolean, ByRef returnValue As Boolean, left As NameRegistry, right As NameRegistry) As Boolean

        result = True
        returnValue = result

        state = 0
        Return returnValue
    End Function

    Shared Function EqualsReturnResult(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef result As Boolean, ByRef matches As Boolean, ByRef returnValue As Boolean, left As NameRegistry, right As NameRegistry) As Boolean
        returnValue = result
        state = 0
        Return returnValue
    End Function


    ''' <summary>
    ''' Each call replaces all three shared lists with new instances, so references taken earlier
    ''' keep the old contents.
    ''' </summary>
    Shared Sub InitializeKeyLists(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer())

        ' AllKeys holds four keys of its own, then all 11 MainKeys entries, then all 3 ExtraKeys
        ' entries, in the same order, for 4 + 11 + 3 = 18 entries. A key changed in MainKeys or
        ' ExtraKeys needs the same change here.
        AllKeys = New List(Of String)({HiddenStrings.GetString(-567264497), HiddenStrings.GetString(-567264486), HiddenStrings.GetString(-567264495), HiddenStrings.GetString(-567264276), HiddenStrings.GetString(-567264261), HiddenStrings.GetString(-567264266), HiddenStrings.GetString(-567264307), HiddenStrings.GetString(-567264296), HiddenStrings.GetString(-567264297), HiddenStrings.GetString(-567264350), HiddenStrings.GetString(-567264327), HiddenStrings.GetString(-567264332), HiddenStrings.GetString(-567264381), HiddenStrings.GetString(-567264354), HiddenStrings.GetString(-567264363), HiddenStrings.GetString(-567265184), HiddenStrings.GetString(-567265153), HiddenStrings.GetString(-567265206)})
        MainKeys = New List(Of String)({HiddenStrings.GetString(-567264261), HiddenStrings.GetString(-567264266), HiddenStrings.GetString(-567264307), HiddenStrings.GetString(-567264296), HiddenStrings.GetString(-567264297), HiddenStrings.GetString(-567264350), HiddenStrings.GetString(-567264327), HiddenStrings.GetString(-567264332), HiddenStrings.GetString(-567264381), HiddenStrings.GetString(-567264354), HiddenStrings.GetString(-567264363)})
        ExtraKeys = New List(Of String)({HiddenStrings.GetString(-567265184), HiddenStrings.GetString(-567265153), HiddenStrings.GetString(-567265206)})
        state = 2
    End Sub

    Shared Function GetName(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef value As String, registry As NameRegistry) As String

        value = registry.Name
        state = 0
        Return value
    End Function


    Shared Function EqualsCompare(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef result As Boolean, ByRef matches As Boolean, ByRef returnValue As Boolean, left As NameRegistry, right As NameRegistry) As Boolean
        ' Result starts False, so a step that only copies result returns False when there is no
        ' match.
        result = False

        ' And evaluates both sides. If left or right is Nothing, this throws
        ' NullReferenceException.
        matches = ((left.GetName() = right.GetName()) And (left.Crc = right.Crc))

        If matches Then
            state = 5
        Else
            state = 6
        End If

        ' This False is not the answer; only a step that sets state to 0 gives it.
        Return False
    End Function

    Shared Function GetData(ByRef state As Integer, ByRef auxState As Integer, ByRef returnStack As Integer(), ByRef stream As IO.MemoryStream, registry As NameRegistry) As IO.MemoryStream

        ' Nothing passes through as Nothing, and any other value that is not a MemoryStream throws
        ' InvalidCastException. The caller gets the stored stream itself, so reading it moves its
        ' Position for later callers too.
        stream = DirectCast(registry.Data, IO.MemoryStream)
        state = 0
        Return stream
    End Function

End Class
