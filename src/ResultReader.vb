''' <summary>
''' Holds two unsigned dimensions and five values typed by ParseContext enums, and reads each one
''' through a shared getter. Each getter follows the step convention: it copies the field into the
''' ByRef value, writes 0 to state to mark the call finished, and returns the same value.
''' </summary>
Public NotInheritable Class ResultReader
    ''' <summary>
    ''' Stored as UInteger, so the full range from 0 to 4,294,967,295 fits; GetWidth widens it to
    ''' Long.
    ''' </summary>
    Public Width As UInteger
    Public Height As UInteger
    Public BitDepth As ParseContext.ObjectKindEnum
    Public ColorType As ParseContext.ParseState
    Public CompressionMethod As ParseContext.ResultKindEnum
    Public FilterMethod As ParseContext.ScopeKindEnum
    Public InterlaceMethod As ParseContext.ParseFlags

    Public Shared Function GetCompressionMethod(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As ParseContext.ResultKindEnum, ByVal reader As ResultReader) As ParseContext.ResultKindEnum
        ' Enum fields come back as their own enum type without conversion; only GetBitDepth turns
        ' its value into a number.
        value = reader.CompressionMethod
        ' State 0 marks the call as finished; the ByRef value and the return value carry the same
        ' result.
        state = 0
        Return value
    End Function

    Public Shared Function GetInterlaceMethod(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As ParseContext.ParseFlags, ByVal reader As ResultReader) As ParseContext.ParseFlags
        value = reader.InterlaceMethod
        state = 0
        Return value
    End Function

    Public Shared Function GetBitDepth(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As Integer, ByVal reader As ResultReader) As Integer
        ' CInt gives the enum's underlying numeric value as an Integer.
        value = CInt(reader.BitDepth)
        state = 0
        Return value
    End Function

    Public Shared Function GetWidth(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As Long, ByVal reader As ResultReader) As Long
        ' UInteger widens to Long without loss: 4,294,967,295 stays positive, where a conversion
        ' to Integer would overflow.
        value = reader.Width
        state = 0
        Return value
    End Function

    Public Shared Function GetFilterMethod(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As ParseContext.ScopeKindEnum, ByVal reader As ResultReader) As ParseContext.ScopeKindEnum
        value = reader.FilterMethod
        state = 0
        Return value
    End Function

    Public Shared Function GetHeight(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As Long, ByVal reader As ResultReader) As Long
        ' This follows the same widening rule as Width, so the full UInteger range arrives
        ' unchanged.
        value = reader.Height
        state = 0
        Return value
    End Function

    Public Shared Function GetColorType(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByRef value As ParseContext.ParseState, ByVal reader As ResultReader) As ParseContext.ParseState
        value = reader.ColorType
        state = 0
        Return value
    End Function
End Class
