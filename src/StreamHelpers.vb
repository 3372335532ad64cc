' Computes Adler-32 checksums over streams and reads PNG files into lists of chunk objects,
' checking the file signature and each chunk's CRC. Most routines run as a loop that dispatches on
' an integer nextState to step methods, which share the loop's locals through ByRef parameters.
' Each step does its work and sets the next state, and a state of 0 ends the loop; the last step's
' return value is the routine's result. ReadImage opens the file and calls IsPngSignature on its
' first eight bytes, then calls ReadChunk repeatedly (which uses BigEndian, GetText and
' Crc32.Compute) until a chunk's name matches a fixed string. Within StreamHelpers the state
' numbers do not overlap: ReadImage uses 2 to 7, IsPngSignature 8 to 16, ReadChunk 17 to 25 and
' GetText 26 to 29, while ComputeFrom uses 1 to 4.
Imports System.IO

Partial Public NotInheritable Class Adler32Reader
    ''' <summary>
    ''' Filled by InitMethodPointers with the native entry point of each public shared method of
    ''' Adler32Reader.
    ''' </summary>
    Public Shared MethodPointers As IntPtr()

    ''' <summary>
    ''' Runs once before any shared member is first used, so MethodPointers is filled before any
    ''' caller can read it.
    ''' </summary>
    Shared Sub New()
        InitMethodPointers()
    End Sub

    Public Shared Sub InitMethodPointers()
        ' Each call builds a new array and replaces the previous one.
        MethodPointers = GetType(Adler32Reader).GetMethods(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).Select(Function(method) method.MethodHandle.GetFunctionPointer()).ToArray()
    End Sub

    ''' <summary>
    ''' The Adler-32 of the stream from its position to its end, continued from initial.
    ''' </summary>
    Public Shared Function ComputeFrom(initial As UInteger, stream As Stream) As UInteger
        ' Starts at state 1 (BeginChecksum), which reads the first byte; states 2 and 3 process
        ' bytes one by one, and state 4 builds the checksum. Only ReturnChecksum returns a value,
        ' and it is the last step, so result holds the checksum when nextState reaches 0. Example:
        ' one byte 97 with initial 1 gives s1 = 1 and s2 = 0, then s1 = 98 and s2 = 98 after the
        ' update, so the result is 98 << 16 + 98 = 6422626.
        Dim nextState As Integer = 1
        Dim callerState As Integer
        Dim stateStack As Integer() = Nothing
        Dim s1, s2, checksum As UInteger
        Dim buffer As Byte() = Nothing
        Dim bytesRead As Integer
        Dim hasData As Boolean
        Dim result As UInteger
        Do While nextState <> 0
            Select Case nextState
                Case 1
                    result = BeginChecksum(nextState, callerState, stateStack, s1, s2, buffer, bytesRead, hasData, checksum, initial, stream)
                Case 2
                    result = UpdateChecksum(nextState, callerState, stateStack, s1, s2, buffer, bytesRead, hasData, checksum, initial, stream)
                Case 3
                    result = CheckBytesRead(nextState, callerState, stateStack, s1, s2, buffer, bytesRead, hasData, checksum, initial, stream)
                Case 4
                    result = ReturnChecksum(nextState, callerState, stateStack, s1, s2, buffer, bytesRead, hasData, checksum, initial, stream)
            End Select
        Loop
        Return result
    End Function

    Public Shared Function CheckBytesRead( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef s1 As UInteger, _
        ByRef s2 As UInteger, _
        ByRef buffer As Byte(), _
        ByRef bytesRead As Integer, _
        ByRef hasData As Boolean, _
        ByRef checksum As UInteger, _
        initial As UInteger, _
        stream As Stream) _
        As UInteger
        ' Reached only after BeginChecksum's first read; later reads are tested inside
        ' UpdateChecksum itself.
        hasData = bytesRead <> 0
        ' With data left this gives 2, and at the end of the stream 4. A read count of 0 is the only
        ' end-of-stream signal.
        nextState = If(hasData, 2, 4)
        ' Nothing is 0 for UInteger; the dispatcher overwrites result at every step, so only the
        ' last step's value counts.
        Return Nothing
    End Function

    Public Shared Function ReturnChecksum( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef s1 As UInteger, _
        ByRef s2 As UInteger, _
        ByRef buffer As Byte(), _
        ByRef bytesRead As Integer, _
        ByRef hasData As Boolean, _
        ByRef checksum As UInteger, _
        initial As UInteger, _
        stream As Stream) _
        As UInteger
        ' s2 goes in the high 16 bits and s1 in the low 16. If no byte was read, s1 and s2 are
        ' still the two halves of initial, so initial comes back unchanged; for an empty stream
        ' and initial 1 the result is 1.
        checksum = (s2 << 16) + s1
        nextState = 0
        Return checksum
    End Function

    ''' <summary>
    ''' Starting from 1 means s1 = 1 and s2 = 0, the Adler-32 start, so this is the checksum of the
    ''' stream from its current position. Only nextState and checksum are written; callerState and
    ''' stateStack are not read.
    ''' </summary>
    Public Shared Function Compute(ByRef nextState As Integer, ByRef callerState As Integer, ByRef stateStack As Integer(), ByRef checksum As UInteger, stream As Stream) As UInteger
        checksum = ComputeFrom(1UI, stream)
        nextState = 0
        Return checksum
    End Function

    Public Shared Function UpdateChecksum( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef s1 As UInteger, _
        ByRef s2 As UInteger, _
        ByRef buffer As Byte(), _
        ByRef bytesRead As Integer, _
        ByRef hasData As Boolean, _
        ByRef checksum As UInteger, _
        initial As UInteger, _
        stream As Stream) _
        As UInteger

        ' Folds in the byte read by the previous step (BeginChecksum or the previous
        ' UpdateChecksum), so buffer(0) must hold an unprocessed byte on entry. Widening to Long
        ' keeps each sum exact before the Mod, and Mod 65521, the Adler-32 modulus, keeps s1 and
        ' s2 below 65521.
        s1 = CUInt((CLng(s1) + CLng(buffer(0))) Mod 65521L)
        ' s2 adds the already updated s1, so it accumulates the running s1 after every byte;
        ' swapping these two lines would change every checksum.
        s2 = CUInt((CLng(s2) + CLng(s1)) Mod 65521L)
        ' Reads one byte ahead. A count of 0 sends control to ReturnChecksum, and the last byte
        ' has already been counted by then.
        bytesRead = stream.Read(buffer, 0, 1)
        hasData = bytesRead <> 0
        nextState = If(hasData, 2, 4)
        Return Nothing
    End Function

    Public Shared Function BeginChecksum( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef s1 As UInteger, _
        ByRef s2 As UInteger, _
        ByRef buffer As Byte(), _
        ByRef bytesRead As Integer, _
        ByRef hasData As Boolean, _
        ByRef checksum As UInteger, _
        initial As UInteger, _
        stream As Stream) _
        As UInteger

        ' initial carries a previous checksum: its low half restarts s1 and its high half restarts
        ' s2. Passing one call's result as initial to a call over the next stream therefore
        ' continues the same running sums.
        s1 = initial And &HFFFFUI
        s2 = (initial >> 16) And &HFFFFUI
        ' A one-byte buffer: the stream is read a single byte per step.
        buffer = New Byte(0) {}
        ' The count is left for CheckBytesRead; buffer(0) is used only if the count is not 0.
        bytesRead = stream.Read(buffer, 0, 1)
        nextState = 3
        Return Nothing
    End Function

End Class

Partial Public NotInheritable Class StreamHelpers
    ''' <summary>
    ''' Set by InitSignature from the shared constructor. IsPngSignature takes both the expected
    ''' header length and the bytes it compares from this array.
    ''' </summary>
    Public Shared PngSignature As Integer()
    ''' <summary>
    ''' Filled in the shared constructor with the native entry point of each public shared method of
    ''' StreamHelpers.
    ''' </summary>
    Public Shared MethodPointers As IntPtr()

    ''' <summary>
    ''' One shape for all nine signature steps so they fit in one array. Every value a step changes
    ''' is ByRef, so it lands back in IsPngSignature's locals.
    ''' </summary>
    Private Delegate Function SignatureStep(ByRef nextState As Integer, ByRef callerState As Integer, ByRef stateStack As Integer(), ByRef isValid As Boolean, ByRef lengthMatches As Boolean, ByRef lastIndex As Integer, ByRef index As Integer, ByRef mismatch As Boolean, ByRef result As Boolean, bytes As Byte()) As Boolean

    ''' <summary>
    ''' One shape for the nine chunk steps. fileStream is passed by value because steps only read
    ''' from it; all other chunk state is ByRef and lives in ReadChunk's locals.
    ''' </summary>
    Private Delegate Function ChunkStep(ByRef nextState As Integer, ByRef callerState As Integer, ByRef stateStack As Integer(), ByRef lengthBytes As Byte(), ByRef length As Long, ByRef crcStream As MemoryStream, ByRef buffer As Byte(), ByRef readEnd As Long, ByRef readPosition As Long, ByRef crcBytes As Byte(), ByRef expectedCrc As UInteger, ByRef typeBytes As Byte(), ByRef chunkType As String, ByRef dataStream As MemoryStream, ByRef dataLength As Long, ByRef dataPosition As Long, ByRef actualCrc As UInteger, ByRef crcMismatch As Boolean, ByRef chunk As NameRegistry, fileStream As FileStream) As NameRegistry

    ''' <summary>
    ''' The signature steps, indexed by state less 8.
    ''' </summary>
    Private Shared ReadOnly SignatureSteps As SignatureStep() = {AddressOf CheckSignatureLength, AddressOf BeginSignatureCheck, AddressOf CompareSignatureByte, AddressOf MarkSignatureMismatch, AddressOf NextSignatureByte, AddressOf CheckSignatureEnd, AddressOf ContinueSignatureCheck, AddressOf ReturnInvalidSignature, AddressOf ReturnSignatureResult}

    ''' <summary>
    ''' The chunk steps, indexed by state less 17.
    ''' </summary>
    Private Shared ReadOnly ChunkSteps As ChunkStep() = {AddressOf BeginChunk, AddressOf ReadChunkByte, AddressOf CheckReadEnd, AddressOf ReadCrcAndType, AddressOf CopyDataByte, AddressOf CheckDataCopyEnd, AddressOf VerifyCrc, AddressOf ThrowBadChunk, AddressOf CreateChunk}

    ''' <summary>
    ''' In VB, shared field initializers such as the two step arrays run before this body, so the
    ''' arrays exist before any shared member is used.
    ''' </summary>
    Shared Sub New()
        ' The literal arguments are bound to temporaries for the ByRef parameters, so the
        ' nextState that InitSignature writes is discarded; only its setting of PngSignature has
        ' an effect.
        InitSignature(0, 0, Nothing)
        MethodPointers = GetType(StreamHelpers).GetMethods(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).Select(Function(method) method.MethodHandle.GetFunctionPointer()).ToArray()
    End Sub

    ''' <summary>
    ''' The big-endian value of four bytes from offset, as PNG writes lengths, sizes and CRCs.
    ''' </summary>
    Friend Shared Function BigEndian(bytes As Byte(), Optional offset As Integer = 0) As UInteger
        ' The byte at offset is the most significant: {0, 0, 0, 13} gives 13, and {1, 2, 3, 4}
        ' gives 16909060. Each byte is converted to UInteger before the shift because VB masks a
        ' Byte's shift count to 0..7, so shifting the Byte itself by 24 would leave it unmoved.
        ' offset + 3 must lie inside the array.
        Return (CUInt(bytes(offset)) << 24) Or (CUInt(bytes(offset + 1)) << 16) Or (CUInt(bytes(offset + 2)) << 8) Or CUInt(bytes(offset + 3))
    End Function

    ''' <summary>
    ''' Reads the PNG file at path chunk by chunk up to its end chunk.
    ''' </summary>
    Public Shared Function ReadImage(path As String) As ParseContext
        ' Starts at OpenImage (2). A good file runs 2 → 4 → 6, then repeats 5 until a chunk's name
        ' matches, then 7; a bad signature runs 2 → 3, which throws. The chunk that stops the loop
        ' is checked but never added, so the context holds only the chunks before it.
        Dim nextState As Integer = 2
        Dim callerState As Integer
        Dim stateStack As Integer() = Nothing
        Dim fileStream As FileStream = Nothing
        Dim header As Byte() = Nothing
        Dim isInvalid, isEnd As Boolean
        Dim chunks As List(Of NameRegistry) = Nothing
        Dim chunk As NameRegistry = Nothing
        Dim result As ParseContext = Nothing
        Do While nextState <> 0
            Select Case nextState
                Case 2
                    result = OpenImage(nextState, callerState, stateStack, fileStream, header, isInvalid, chunks, chunk, isEnd, result, path)
                Case 3
                    result = ThrowInvalidImage(nextState, callerState, stateStack, fileStream, header, isInvalid, chunks, chunk, isEnd, result, path)
                Case 4
                    result = ReadFirstChunk(nextState, callerState, stateStack, fileStream, header, isInvalid, chunks, chunk, isEnd, result, path)
                Case 5
                    result = AddChunkAndReadNext(nextState, callerState, stateStack, fileStream, header, isInvalid, chunks, chunk, isEnd, result, path)
                Case 6
                    result = CheckEndChunk(nextState, callerState, stateStack, fileStream, header, isInvalid, chunks, chunk, isEnd, result, path)
                Case 7
                    result = CreateContext(nextState, callerState, stateStack, fileStream, header, isInvalid, chunks, chunk, isEnd, result, path)
            End Select
        Loop
        Return result
    End Function

    ''' <summary>
    ''' Whether bytes are the eight bytes of the PNG signature.
    ''' </summary>
    Public Shared Function IsPngSignature(bytes As Byte()) As Boolean
        ' Starts at 8, so nextState - 8 indexes SignatureSteps from 0. Eight matching bytes run 8
        ' → 9 → 13, then 10 → 12 eight times, then 14 → 16. A wrong length runs 8 → 15, and a
        ' first mismatch runs 10 → 11 → 14 → 16. Only steps 15 and 16 set nextState to 0, and both
        ' return the verdict, so returned ends as that verdict.
        Dim nextState As Integer = 8
        Dim callerState As Integer
        Dim stateStack As Integer() = Nothing
        Dim isValid, lengthMatches, mismatch, result As Boolean
        Dim lastIndex, index As Integer
        Dim returned As Boolean
        Do While nextState <> 0
            returned = SignatureSteps(nextState - 8)(nextState, callerState, stateStack, isValid, lengthMatches, lastIndex, index, mismatch, result, bytes)
        Loop
        Return returned
    End Function

    ''' <summary>
    ''' Reads one chunk (length, type, data and CRC) from the file's position and checks its CRC.
    ''' </summary>
    Public Shared Function ReadChunk(fileStream As FileStream) As NameRegistry
        ' Starts at 17, so nextState - 17 indexes ChunkSteps. Example with length 2: step 17 sets
        ' readEnd = 6, steps 19 and 18 copy six bytes (type, then data) into crcStream, and step
        ' 20 reads the CRC and type. Steps 22 and 21 then copy the two data bytes, and step 23
        ' goes to 25, or to 24 if the CRC differs. The file is left at the next chunk's length
        ' field.
        Dim nextState As Integer = 17
        Dim callerState As Integer
        Dim stateStack As Integer() = Nothing
        Dim lengthBytes As Byte() = Nothing
        Dim buffer As Byte() = Nothing
        Dim crcBytes As Byte() = Nothing
        Dim typeBytes As Byte() = Nothing
        Dim length, readEnd, readPosition, dataLength, dataPosition As Long
        Dim crcStream As MemoryStream = Nothing
        Dim dataStream As MemoryStream = Nothing
        Dim expectedCrc, actualCrc As UInteger
        Dim chunkType As String = Nothing
        Dim crcMismatch As Boolean
        Dim chunk As NameRegistry = Nothing
        Dim result As NameRegistry = Nothing
        Do While nextState <> 0
            result = ChunkSteps(nextState - 17)(nextState, callerState, stateStack, lengthBytes, length, crcStream, buffer, readEnd, readPosition, crcBytes, expectedCrc, typeBytes, chunkType, dataStream, dataLength, dataPosition, actualCrc, crcMismatch, chunk, fileStream)
        Loop
        Return result
    End Function

    ''' <summary>
    ''' The text whose characters have the codes of source's bytes.
    ''' </summary>
    Public Shared Function GetText(source As Byte()) As String
        ' Starts at BeginText (26). CheckTextLoop (28) tests the index before the first character,
        ' so an empty array goes straight to 29 and gives an empty string.
        Dim nextState As Integer = 26
        Dim callerState As Integer
        Dim stateStack As Integer() = Nothing
        Dim text As String = Nothing
        Dim bytes As Byte() = Nothing
        Dim index As Integer
        Dim current As Byte
        Dim hasMore As Boolean
        Dim result As String = Nothing
        Do While nextState <> 0
            Select Case nextState
                Case 26
                    result = BeginText(nextState, callerState, stateStack, text, bytes, index, current, hasMore, result, source)
                Case 27
                    result = AppendTextChar(nextState, callerState, stateStack, text, bytes, index, current, hasMore, result, source)
                Case 28
                    result = CheckTextLoop(nextState, callerState, stateStack, text, bytes, index, current, hasMore, result, source)
                Case 29
                    result = ReturnText(nextState, callerState, stateStack, text, bytes, index, current, hasMore, result, source)
            End Select
        Loop
        Return result
    End Function

    ''' <summary>
    ''' Reads the four CRC bytes that follow the data, then takes the type back from the start of
    ''' crcStream and sets up the copy of the data.
    ''' </summary>
    Public Shared Function ReadCrcAndType( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef lengthBytes As Byte(), _
        ByRef length As Long, _
        ByRef crcStream As MemoryStream, _
        ByRef buffer As Byte(), _
        ByRef readEnd As Long, _
        ByRef readPosition As Long, _
        ByRef crcBytes As Byte(), _
        ByRef expectedCrc As UInteger, _
        ByRef typeBytes As Byte(), _
        ByRef chunkType As String, _
        ByRef dataStream As MemoryStream, _
        ByRef dataLength As Long, _
        ByRef dataPosition As Long, _
        ByRef actualCrc As UInteger, _
        ByRef crcMismatch As Boolean, _
        ByRef chunk As NameRegistry, _
        fileStream As FileStream) _
        As NameRegistry

        ' The file is now just past the type and data, so the next four bytes are the stored CRC,
        ' read big-endian; after this read the file is at the next chunk's start.
        crcBytes = New Byte(3) {}
        fileStream.Read(crcBytes, 0, 4)
        expectedCrc = BigEndian(crcBytes)
        ' crcStream was filled from position 0 with the type and then the data. Rewinding and
        ' reading four bytes takes the type back and leaves crcStream at the first data byte,
        ' where CopyDataByte continues.
        crcStream.Seek(0L, SeekOrigin.Begin)
        typeBytes = New Byte(3) {}
        crcStream.Read(typeBytes, 0, 4)
        chunkType = GetText(typeBytes)
        dataStream = New MemoryStream
        dataLength = length
        ' dataPosition runs from 1 to dataLength inclusive, so exactly length bytes are copied;
        ' with length 0, CheckDataCopyEnd goes straight to VerifyCrc with an empty dataStream.
        dataPosition = 1L
        nextState = 22
        Return Nothing
    End Function

    Public Shared Function ThrowInvalidImage( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef fileStream As FileStream, _
        ByRef header As Byte(), _
        ByRef isInvalid As Boolean, _
        ByRef chunks As List(Of NameRegistry), _
        ByRef chunk As NameRegistry, _
        ByRef isEnd As Boolean, _
        ByRef result As ParseContext, _
        path As String) _
        As ParseContext

        ' Reached from OpenImage when the first eight bytes are not the signature; the exception
        ' ends ReadImage, and its message comes from HiddenStrings.
        Throw New ArgumentException(HiddenStrings.GetString(-567265133))
    End Function

    Public Shared Function CreateChunk( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef lengthBytes As Byte(), _
        ByRef length As Long, _
        ByRef crcStream As MemoryStream, _
        ByRef buffer As Byte(), _
        ByRef readEnd As Long, _
        ByRef readPosition As Long, _
        ByRef crcBytes As Byte(), _
        ByRef expectedCrc As UInteger, _
        ByRef typeBytes As Byte(), _
        ByRef chunkType As String, _
        ByRef dataStream As MemoryStream, _
        ByRef dataLength As Long, _
        ByRef dataPosition As Long, _
        ByRef actualCrc As UInteger, _
        ByRef crcMismatch As Boolean, _
        ByRef chunk As NameRegistry, _
        fileStream As FileStream) _
        As NameRegistry

        ' Rewound so the chunk's stream reads its data from the first byte. length came from
        ' BigEndian, so it fits in a UInteger and CUInt cannot overflow.
        dataStream.Seek(0, SeekOrigin.Begin)
        ' Reached only when VerifyCrc found a match, so expectedCrc here equals the CRC computed
        ' over type and data.
        chunk = New NameRegistry(CUInt(length), chunkType, dataStream, expectedCrc)
        nextState = 0
        Return chunk
    End Function

    Public Shared Function BeginChunk( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef lengthBytes As Byte(), _
        ByRef length As Long, _
        ByRef crcStream As MemoryStream, _
        ByRef buffer As Byte(), _
        ByRef readEnd As Long, _
        ByRef readPosition As Long, _
        ByRef crcBytes As Byte(), _
        ByRef expectedCrc As UInteger, _
        ByRef typeBytes As Byte(), _
        ByRef chunkType As String, _
        ByRef dataStream As MemoryStream, _
        ByRef dataLength As Long, _
        ByRef dataPosition As Long, _
        ByRef actualCrc As UInteger, _
        ByRef crcMismatch As Boolean, _
        ByRef chunk As NameRegistry, _
        fileStream As FileStream) _
        As NameRegistry

        ' A chunk begins with its data length as four big-endian bytes.
        lengthBytes = New Byte(3) {}
        fileStream.Read(lengthBytes, 0, 4)
        length = BigEndian(lengthBytes)
        ' Holds type and data in memory: VerifyCrc hashes it, and ReadCrcAndType reads the type
        ' and data back from it.
        crcStream = New MemoryStream
        buffer = New Byte(0) {}
        ' readEnd adds the four type bytes to the data length because the CRC covers both;
        ' readPosition runs from 1 to readEnd inclusive, so length 13 puts 17 bytes in crcStream.
        readEnd = length + 4L
        readPosition = 1L
        nextState = 19
        Return Nothing
    End Function

    Public Shared Function CheckTextLoop( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef text As String, _
        ByRef bytes As Byte(), _
        ByRef index As Integer, _
        ByRef current As Byte, _
        ByRef hasMore As Boolean, _
        ByRef result As String, _
        source As Byte()) _
        As String

        ' Only the first test of the loop comes through here; AppendTextChar repeats the test
        ' after each character.
        hasMore = index < bytes.Length
        nextState = If(hasMore, 27, 29)
        Return Nothing
    End Function

    Public Shared Function ReturnInvalidSignature( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef isValid As Boolean, _
        ByRef lengthMatches As Boolean, _
        ByRef lastIndex As Integer, _
        ByRef index As Integer, _
        ByRef mismatch As Boolean, _
        ByRef result As Boolean, _
        bytes As Byte()) _
        As Boolean

        ' Reached when the byte count differs from the signature's length, before any byte is
        ' compared.
        isValid = False
        result = isValid
        nextState = 0
        Return result
    End Function

    Public Shared Function CheckSignatureEnd( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef isValid As Boolean, _
        ByRef lengthMatches As Boolean, _
        ByRef lastIndex As Integer, _
        ByRef index As Integer, _
        ByRef mismatch As Boolean, _
        ByRef result As Boolean, _
        bytes As Byte()) _
        As Boolean

        ' Entered once, straight after BeginSignatureCheck with index 0; with the eight-byte
        ' signature lastIndex is 7, so control goes to CompareSignatureByte (10).
        nextState = If(index > lastIndex, 14, 10)
        Return False
    End Function

    Public Shared Function ThrowBadChunk( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef lengthBytes As Byte(), _
        ByRef length As Long, _
        ByRef crcStream As MemoryStream, _
        ByRef buffer As Byte(), _
        ByRef readEnd As Long, _
        ByRef readPosition As Long, _
        ByRef crcBytes As Byte(), _
        ByRef expectedCrc As UInteger, _
        ByRef typeBytes As Byte(), _
        ByRef chunkType As String, _
        ByRef dataStream As MemoryStream, _
        ByRef dataLength As Long, _
        ByRef dataPosition As Long, _
        ByRef actualCrc As UInteger, _
        ByRef crcMismatch As Boolean, _
        ByRef chunk As NameRegistry, _
        fileStream As FileStream) _
        As NameRegistry

        ' Reached when the CRC read from the file differs from the one computed over type and
        ' data; the exception leaves ReadChunk and ReadImage without returning the chunk.
        Throw New Exception(HiddenStrings.GetString(-567264950))
    End Function

    Public Shared Function AddChunkAndReadNext( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef fileStream As FileStream, _
        ByRef header As Byte(), _
        ByRef isInvalid As Boolean, _
        ByRef chunks As List(Of NameRegistry), _
        ByRef chunk As NameRegistry, _
        ByRef isEnd As Boolean, _
        ByRef result As ParseContext, _
        path As String) _
        As ParseContext

        ' Adds the chunk that the previous step already found not to be the end chunk, then reads
        ' the next one, so the list keeps file order.
        chunks.Add(chunk)
        chunk = ReadChunk(fileStream)
        ' The same test as CheckEndChunk: a match leads to CreateContext without adding this
        ' chunk, and any other name loops back to 5.
        isEnd = chunk.GetName() = HiddenStrings.GetString(-567264276)
        nextState = If(isEnd, 7, 5)
        Return Nothing
    End Function

    Public Shared Function CheckDataCopyEnd( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef lengthBytes As Byte(), _
        ByRef length As Long, _
        ByRef crcStream As MemoryStream, _
        ByRef buffer As Byte(), _
        ByRef readEnd As Long, _
        ByRef readPosition As Long, _
        ByRef crcBytes As Byte(), _
        ByRef expectedCrc As UInteger, _
        ByRef typeBytes As Byte(), _
        ByRef chunkType As String, _
        ByRef dataStream As MemoryStream, _
        ByRef dataLength As Long, _
        ByRef dataPosition As Long, _
        ByRef actualCrc As UInteger, _
        ByRef crcMismatch As Boolean, _
        ByRef chunk As NameRegistry, _
        fileStream As FileStream) _
        As NameRegistry

        ' Entered once from ReadCrcAndType; CopyDataByte repeats the test after each byte.
        nextState = If(dataPosition > dataLength, 23, 21)
        Return Nothing
    End Function

    Public Shared Function CompareSignatureByte( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef isValid As Boolean, _
        ByRef lengthMatches As Boolean, _
        ByRef lastIndex As Integer, _
        ByRef index As Integer, _
        ByRef mismatch As Boolean, _
        ByRef result As Boolean, _
        bytes As Byte()) _
        As Boolean

        ' The Byte widens to Integer, so the two values compare as numbers from 0 to 255.
        mismatch = Not (PngSignature(index) = bytes(index))
        ' A mismatch goes to 11, which ends the scan, so the remaining bytes are not compared.
        nextState = If(mismatch, 11, 12)
        Return False
    End Function

    Public Shared Function BeginSignatureCheck( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef isValid As Boolean, _
        ByRef lengthMatches As Boolean, _
        ByRef lastIndex As Integer, _
        ByRef index As Integer, _
        ByRef mismatch As Boolean, _
        ByRef result As Boolean, _
        bytes As Byte()) _
        As Boolean

        ' CheckSignatureLength has already made bytes the same length as PngSignature, so
        ' bytes(index) stays in range for every index up to lastIndex.
        lastIndex = PngSignature.Length - 1
        index = 0
        nextState = 13
        Return False
    End Function

    Public Shared Function BeginText( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef text As String, _
        ByRef bytes As Byte(), _
        ByRef index As Integer, _
        ByRef current As Byte, _
        ByRef hasMore As Boolean, _
        ByRef result As String, _
        source As Byte()) _
        As String

        text = String.Empty
        ' bytes keeps the source array, and index starts at its first element.
        bytes = source
        index = 0
        nextState = 28
        Return Nothing
    End Function

    Public Shared Function AppendTextChar( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef text As String, _
        ByRef bytes As Byte(), _
        ByRef index As Integer, _
        ByRef current As Byte, _
        ByRef hasMore As Boolean, _
        ByRef result As String, _
        source As Byte()) _
        As String

        current = bytes(index)
        ' ChrW maps each byte from 0 to 255 to the character with that code, so the text has
        ' exactly one character per byte.
        text &= ChrW(current)
        index += 1
        hasMore = index < bytes.Length
        nextState = If(hasMore, 27, 29)
        Return Nothing
    End Function

    Public Shared Sub InitSignature( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer())

        ' IsPngSignature takes both its expected length and its bytes from this array, so
        ' replacing it changes which headers are accepted.
        PngSignature = New Integer() {137, 80, 78, 71, 13, 10, 26, 10}
        ' From the shared constructor this write reaches only a temporary and has no effect.
        nextState = 2
    End Sub

    Public Shared Function ReadFirstChunk( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef fileStream As FileStream, _
        ByRef header As Byte(), _
        ByRef isInvalid As Boolean, _
        ByRef chunks As List(Of NameRegistry), _
        ByRef chunk As NameRegistry, _
        ByRef isEnd As Boolean, _
        ByRef result As ParseContext, _
        path As String) _
        As ParseContext

        chunks = New List(Of NameRegistry)
        ' The first chunk starts right after the eight-byte header, where OpenImage left the file.
        ' It is added to the list only by AddChunkAndReadNext, after CheckEndChunk finds it is not
        ' the end chunk.
        chunk = ReadChunk(fileStream)
        nextState = 6
        Return Nothing
    End Function

    Public Shared Function ContinueSignatureCheck( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef isValid As Boolean, _
        ByRef lengthMatches As Boolean, _
        ByRef lastIndex As Integer, _
        ByRef index As Integer, _
        ByRef mismatch As Boolean, _
        ByRef result As Boolean, _
        bytes As Byte()) _
        As Boolean

        ' The end of the byte loop and a mismatch both meet here before ReturnSignatureResult.
        nextState = 16
        Return False
    End Function

    Public Shared Function ReturnText( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef text As String, _
        ByRef bytes As Byte(), _
        ByRef index As Integer, _
        ByRef current As Byte, _
        ByRef hasMore As Boolean, _
        ByRef result As String, _
        source As Byte()) _
        As String

        ' GetText's loop keeps this returned value as its result.
        result = text
        nextState = 0
        Return result
    End Function

    Public Shared Function CopyDataByte( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef lengthBytes As Byte(), _
        ByRef length As Long, _
        ByRef crcStream As MemoryStream, _
        ByRef buffer As Byte(), _
        ByRef readEnd As Long, _
        ByRef readPosition As Long, _
        ByRef crcBytes As Byte(), _
        ByRef expectedCrc As UInteger, _
        ByRef typeBytes As Byte(), _
        ByRef chunkType As String, _
        ByRef dataStream As MemoryStream, _
        ByRef dataLength As Long, _
        ByRef dataPosition As Long, _
        ByRef actualCrc As UInteger, _
        ByRef crcMismatch As Boolean, _
        ByRef chunk As NameRegistry, _
        fileStream As FileStream) _
        As NameRegistry

        ' ReadCrcAndType left crcStream at the first data byte, so successive calls copy the data
        ' bytes in order.
        crcStream.Read(buffer, 0, 1)
        dataStream.WriteByte(buffer(0))
        dataPosition = dataPosition + 1L
        nextState = If(dataPosition > dataLength, 23, 21)
        Return Nothing
    End Function

    Public Shared Function CreateContext( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef fileStream As FileStream, _
        ByRef header As Byte(), _
        ByRef isInvalid As Boolean, _
        ByRef chunks As List(Of NameRegistry), _
        ByRef chunk As NameRegistry, _
        ByRef isEnd As Boolean, _
        ByRef result As ParseContext, _
        path As String) _
        As ParseContext

        ' chunks holds every chunk before the end chunk, in file order; the end chunk is held only
        ' in chunk and is not passed to the context.
        result = New ParseContext(chunks)
        nextState = 0
        Return result
    End Function

    Public Shared Function ReturnSignatureResult( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef isValid As Boolean, _
        ByRef lengthMatches As Boolean, _
        ByRef lastIndex As Integer, _
        ByRef index As Integer, _
        ByRef mismatch As Boolean, _
        ByRef result As Boolean, _
        bytes As Byte()) _
        As Boolean

        ' isValid was set True by CheckSignatureLength and cleared only by MarkSignatureMismatch.
        result = isValid
        nextState = 0
        Return result
    End Function

    Public Shared Function CheckReadEnd( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef lengthBytes As Byte(), _
        ByRef length As Long, _
        ByRef crcStream As MemoryStream, _
        ByRef buffer As Byte(), _
        ByRef readEnd As Long, _
        ByRef readPosition As Long, _
        ByRef crcBytes As Byte(), _
        ByRef expectedCrc As UInteger, _
        ByRef typeBytes As Byte(), _
        ByRef chunkType As String, _
        ByRef dataStream As MemoryStream, _
        ByRef dataLength As Long, _
        ByRef dataPosition As Long, _
        ByRef actualCrc As UInteger, _
        ByRef crcMismatch As Boolean, _
        ByRef chunk As NameRegistry, _
        fileStream As FileStream) _
        As NameRegistry

        ' Entered once from BeginChunk; ReadChunkByte repeats the test itself. With length 0,
        ' readEnd is 4 and only the type is read.
        nextState = If(readPosition > readEnd, 20, 18)
        Return Nothing
    End Function

    Public Shared Function ReadChunkByte( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef lengthBytes As Byte(), _
        ByRef length As Long, _
        ByRef crcStream As MemoryStream, _
        ByRef buffer As Byte(), _
        ByRef readEnd As Long, _
        ByRef readPosition As Long, _
        ByRef crcBytes As Byte(), _
        ByRef expectedCrc As UInteger, _
        ByRef typeBytes As Byte(), _
        ByRef chunkType As String, _
        ByRef dataStream As MemoryStream, _
        ByRef dataLength As Long, _
        ByRef dataPosition As Long, _
        ByRef actualCrc As UInteger, _
        ByRef crcMismatch As Boolean, _
        ByRef chunk As NameRegistry, _
        fileStream As FileStream) _
        As NameRegistry

        ' Each byte goes to crcStream in file order, so crcStream ends up holding the type
        ' followed by the data.
        fileStream.Read(buffer, 0, 1)
        crcStream.WriteByte(buffer(0))
        readPosition = readPosition + 1L
        nextState = If(readPosition > readEnd, 20, 18)
        Return Nothing
    End Function

    Public Shared Function NextSignatureByte( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef isValid As Boolean, _
        ByRef lengthMatches As Boolean, _
        ByRef lastIndex As Integer, _
        ByRef index As Integer, _
        ByRef mismatch As Boolean, _
        ByRef result As Boolean, _
        bytes As Byte()) _
        As Boolean

        index += 1
        ' index past lastIndex gives 14, otherwise 10. index runs from 0 to lastIndex
        ' inclusive, so all eight bytes are compared when every byte matches.
        nextState = If(index > lastIndex, 14, 10)
        Return False
    End Function

    Public Shared Function VerifyCrc( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef lengthBytes As Byte(), _
        ByRef length As Long, _
        ByRef crcStream As MemoryStream, _
        ByRef buffer As Byte(), _
        ByRef readEnd As Long, _
        ByRef readPosition As Long, _
        ByRef crcBytes As Byte(), _
        ByRef expectedCrc As UInteger, _
        ByRef typeBytes As Byte(), _
        ByRef chunkType As String, _
        ByRef dataStream As MemoryStream, _
        ByRef dataLength As Long, _
        ByRef dataPosition As Long, _
        ByRef actualCrc As UInteger, _
        ByRef crcMismatch As Boolean, _
        ByRef chunk As NameRegistry, _
        fileStream As FileStream) _
        As NameRegistry

        crcStream.Seek(0L, SeekOrigin.Begin)
        ' Computed over crcStream from its start, which covers the four type bytes and the data
        ' but neither the length nor the stored CRC.
        actualCrc = Crc32.Compute(crcStream)
        ' expectedCrc came from the four bytes that follow the data, read by ReadCrcAndType.
        crcMismatch = Not (expectedCrc = actualCrc)
        nextState = If(crcMismatch, 24, 25)
        Return Nothing
    End Function

    Public Shared Function CheckSignatureLength( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef isValid As Boolean, _
        ByRef lengthMatches As Boolean, _
        ByRef lastIndex As Integer, _
        ByRef index As Integer, _
        ByRef mismatch As Boolean, _
        ByRef result As Boolean, _
        bytes As Byte()) _
        As Boolean

        ' Starts as valid; only a byte mismatch or a length mismatch makes the result False.
        isValid = True
        ' A wrong length, including an empty array, goes to 15 without comparing bytes; a null
        ' array raises a NullReferenceException here.
        lengthMatches = bytes.Length = PngSignature.Length
        nextState = If(lengthMatches, 9, 15)
        Return False
    End Function

    Public Shared Function CheckEndChunk( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef fileStream As FileStream, _
        ByRef header As Byte(), _
        ByRef isInvalid As Boolean, _
        ByRef chunks As List(Of NameRegistry), _
        ByRef chunk As NameRegistry, _
        ByRef isEnd As Boolean, _
        ByRef result As ParseContext, _
        path As String) _
        As ParseContext

        ' Checks only the first chunk; later chunks are checked in AddChunkAndReadNext. If the
        ' first chunk already matches the fixed string from HiddenStrings, the context gets an
        ' empty list.
        isEnd = chunk.GetName() = HiddenStrings.GetString(-567264276)
        nextState = If(isEnd, 7, 5)
        Return Nothing
    End Function

    Public Shared Function MarkSignatureMismatch( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef isValid As Boolean, _
        ByRef lengthMatches As Boolean, _
        ByRef lastIndex As Integer, _
        ByRef index As Integer, _
        ByRef mismatch As Boolean, _
        ByRef result As Boolean, _
        bytes As Byte()) _
        As Boolean

        ' Clears the verdict and jumps to 14, so the remaining comparisons are skipped.
        isValid = False
        nextState = 14
        Return False
    End Function

    Public Shared Function OpenImage( _
        ByRef nextState As Integer, _
        ByRef callerState As Integer, _
        ByRef stateStack As Integer(), _
        ByRef fileStream As FileStream, _
        ByRef header As Byte(), _
        ByRef isInvalid As Boolean, _
        ByRef chunks As List(Of NameRegistry), _
        ByRef chunk As NameRegistry, _
        ByRef isEnd As Boolean, _
        ByRef result As ParseContext, _
        path As String) _
        As ParseContext

        ' The file is opened for reading only, so a read-only file or one that another process
        ' reads opens too. A missing file, or one that another process has open for writing, raises
        ' an exception here.
        fileStream = New FileStream(path, FileMode.Open, FileAccess.Read)
        ' Eight bytes, the signature's length, read from the start of the file; any bytes the read
        ' does not fill stay 0 and are compared like the others.
        header = New Byte(7) {}
        fileStream.Read(header, 0, 8)
        isInvalid = Not IsPngSignature(header)
        ' An invalid signature goes to 3, which throws; otherwise step 4 reads chunks starting at
        ' file position 8.
        nextState = If(isInvalid, 3, 4)
        Return Nothing
    End Function
End Class
