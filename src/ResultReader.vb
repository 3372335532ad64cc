''' <summary>
''' Holds one parsed result. Each getter copies a field into value, returns it, and sets state to 0
''' to mark the call finished.
''' </summary>
Public NotInheritable Class ResultReader
    Public FirstNumber As UInteger
    Public SecondNumber As UInteger
    Public ObjectKind As ParseContext.ObjectKindEnum
    Public State As ParseContext.ParseState
    Public ResultKind As ParseContext.ResultKindEnum
    Public ScopeKind As ParseContext.ScopeKindEnum
    Public Flags As ParseContext.ParseFlags

    Public Shared Function GetResultKind(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As ParseContext.ResultKindEnum, ByVal reader As ResultReader) As ParseContext.ResultKindEnum
        value = reader.ResultKind
        state = 0
        Return value
    End Function

    Public Shared Function GetFlags(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As ParseContext.ParseFlags, ByVal reader As ResultReader) As ParseContext.ParseFlags
        value = reader.Flags
        state = 0
        Return value
    End Function

    Public Shared Function GetObjectKind(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As Integer, ByVal reader As ResultReader) As Integer
        ' CInt yields the enum's underlying number, which callers receive instead of the named
        ' kind.
        value = CInt(reader.ObjectKind)
        state = 0
        Return value
    End Function

    Public Shared Function GetFirstNumber(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As Long, ByVal reader As ResultReader) As Long
        ' UInteger widens to Long without loss, so values up to 4294967295 stay positive.
        value = reader.FirstNumber
        state = 0
        Return value
    End Function

    Public Shared Function GetScopeKind(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As ParseContext.ScopeKindEnum, ByVal reader As ResultReader) As ParseContext.ScopeKindEnum
        value = reader.ScopeKind
        state = 0
        Return value
    End Function

    Public Shared Function GetSecondNumber(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As Long, ByVal reader As ResultReader) As Long
        ' This follows the same widening rule as FirstNumber, so the full UInteger range arrives
        ' unchanged.
        value = reader.SecondNumber
        state = 0
        Return value
    End Function

    Public Shared Function GetState(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As ParseContext.ParseState, ByVal reader As ResultReader) As ParseContext.ParseState
        value = reader.State
        state = 0
        Return value
    End Function
End Class
