Imports System.IO

''' <summary>
''' The chunks of one PNG image, in file order, and the header that its first chunk (IHDR) holds.
''' </summary>
Public NotInheritable Class ParseContext
    Public Chunks As List(Of NameRegistry)
    Public Header As ResultReader

    ''' <summary>Bit depth.</summary>
    Public Enum ObjectKindEnum
        Bits1 = 1
        Bits2 = 2
        Bits4 = 4
        Bits8 = 8
        Bits16 = 16
    End Enum

    ''' <summary>Colour type.</summary>
    Public Enum ParseState
        Grayscale = 0
        Truecolor = 2
        Indexed = 3
        GrayscaleAlpha = 4
        TruecolorAlpha = 6
    End Enum

    ''' <summary>Compression method.</summary>
    Public Enum ResultKindEnum
        Deflate = 0
    End Enum

    ''' <summary>Filter method.</summary>
    Public Enum ScopeKindEnum
        Adaptive = 0
    End Enum

    ''' <summary>Interlace method.</summary>
    Public Enum ParseFlags
        None = 0
        Adam7 = 1
    End Enum

    Public Sub New(chunks As List(Of NameRegistry))
        Me.Chunks = chunks
        Dim data As Byte() = DirectCast(chunks(0).Data, MemoryStream).ToArray()
        Header = New ResultReader With {
            .Width = StreamHelpers.BigEndian(data, 0),
            .Height = StreamHelpers.BigEndian(data, 4),
            .BitDepth = CType(data(8), ObjectKindEnum),
            .ColorType = CType(data(9), ParseState),
            .CompressionMethod = CType(data(10), ResultKindEnum),
            .FilterMethod = CType(data(11), ScopeKindEnum),
            .InterlaceMethod = CType(data(12), ParseFlags)}
    End Sub
End Class
