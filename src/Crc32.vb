Imports System.IO

''' <summary>
''' The CRC-32 that PNG chunks carry: reflected polynomial &amp;HEDB88320, with the start value and
''' the final XOR both &amp;HFFFFFFFF.
''' </summary>
Public NotInheritable Class Crc32
    ''' <summary>
    ''' The CRC-32 of the stream from its position to its end.
    ''' </summary>
    Public Shared Function Compute(ByVal stream As Stream) As UInteger
        Dim crc As UInteger = &HFFFFFFFFUI
        Dim value As Integer = stream.ReadByte()
        Do While value >= 0
            crc = crc Xor CUInt(value)
            For bit As Integer = 1 To 8
                crc = If((crc And 1UI) <> 0UI, (crc >> 1) Xor &HEDB88320UI, crc >> 1)
            Next
            value = stream.ReadByte()
        Loop
        Return crc Xor &HFFFFFFFFUI
    End Function
End Class
