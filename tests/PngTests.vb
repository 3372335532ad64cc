Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text

Public Class PngTests
    Private Shared ReadOnly Signature As Byte() = {137, 80, 78, 71, 13, 10, 26, 10}

    ''' <summary>
    ''' Saves a 3x2 32bpp ARGB bitmap as PNG under the temp folder. Mono writes its IHDR as width 3,
    ''' height 2, bit depth 8, colour type 6 (truecolour with alpha), compression, filter and
    ''' interlace 0.
    ''' </summary>
    Private Shared Function SavePng() As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        Using bitmap As New Bitmap(3, 2, PixelFormat.Format32bppArgb)
            bitmap.SetPixel(1, 1, Color.FromArgb(128, 10, 20, 30))
            bitmap.Save(path, ImageFormat.Png)
        End Using
        Return path
    End Function

    Private Shared Function BigEndian(bytes As Byte(), offset As Integer) As UInteger
        Return (CUInt(bytes(offset)) << 24) Or (CUInt(bytes(offset + 1)) << 16) Or (CUInt(bytes(offset + 2)) << 8) Or CUInt(bytes(offset + 3))
    End Function

    <Fact>
    Public Sub SignatureCheckAcceptsOnlyTheEightPngBytes()
        Assert.True(StreamHelpers.IsPngSignature(CType(Signature.Clone(), Byte())))
        ' A wrong first byte must stay refused though the seven after it match, and a wrong last
        ' byte shows that the compare reaches the end.
        For Each index As Integer In {0, 7}
            Dim bytes As Byte() = CType(Signature.Clone(), Byte())
            bytes(index) = CByte(bytes(index) Xor 1)
            Assert.False(StreamHelpers.IsPngSignature(bytes), "byte " & index)
        Next
        Assert.False(StreamHelpers.IsPngSignature(Signature.Take(7).ToArray()))
        Assert.False(StreamHelpers.IsPngSignature(Signature.Concat({CByte(0)}).ToArray()))
    End Sub

    <Fact>
    Public Sub ReadingOneChunkGivesItsTypeLengthDataAndCrc()
        Dim path As String = SavePng()
        Try
            Dim file As Byte() = IO.File.ReadAllBytes(path)
            Using stream As New FileStream(path, FileMode.Open, FileAccess.Read)
                stream.Position = 8
                Dim chunk As NameRegistry = StreamHelpers.ReadChunk(stream)
                Assert.Equal("IHDR", chunk.GetName())
                Assert.Equal(13UI, chunk.Length)
                Assert.Equal(file.Skip(16).Take(13).ToArray(), DirectCast(chunk.Data, MemoryStream).ToArray())
                Assert.Equal(BigEndian(file, 29), chunk.Crc)
                ' The chunk was read to the end of its CRC and no further: the next one follows.
                Assert.Equal(33L, stream.Position)
            End Using
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ChunkWhoseCrcDoesNotMatchThrows()
        Dim path As String = SavePng()
        Try
            Dim file As Byte() = IO.File.ReadAllBytes(path)
            file(24) = CByte(file(24) Xor 1) ' IHDR's bit depth; its CRC stays as written
            IO.File.WriteAllBytes(path, file)
            Using stream As New FileStream(path, FileMode.Open, FileAccess.Read)
                stream.Position = 8
                Assert.Throws(Of Exception)(Function() StreamHelpers.ReadChunk(stream))
            End Using
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ReadImageRefusesAFileThatIsNotPng()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        Try
            ' Eight bytes and no more, so a reader that went on would fail at once, not on a length.
            IO.File.WriteAllBytes(path, Encoding.ASCII.GetBytes("GIF89a").Concat({CByte(3), CByte(0)}).ToArray())
            ' A file that another reader holds open, sharing it for reading only, is read all the same.
            Using holder As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
                Assert.Throws(Of ArgumentException)(Function() StreamHelpers.ReadImage(path))
            End Using
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub GetTextGivesTheCharactersOfTheSameCodes()
        Assert.Equal(String.Empty, StreamHelpers.GetText(New Byte() {}))
        ' 233 is not ASCII: a decoding that is not byte for byte would change it.
        Assert.Equal("IEND" & ChrW(233), StreamHelpers.GetText(New Byte() {73, 69, 78, 68, 233}))
    End Sub

    <Fact>
    Public Sub Adler32GivesTheStandardValues()
        Assert.Equal(&H11E60398UI, Adler32Reader.ComputeFrom(1UI, New MemoryStream(Encoding.ASCII.GetBytes("Wikipedia"))))
        ' Continuing from the value of "Wiki" (s2 in the high half, s1 in the low) gives the whole.
        Dim wiki As UInteger = Adler32Reader.ComputeFrom(1UI, New MemoryStream(Encoding.ASCII.GetBytes("Wiki")))
        Assert.Equal(&H11E60398UI, Adler32Reader.ComputeFrom(wiki, New MemoryStream(Encoding.ASCII.GetBytes("pedia"))))
        ' Sums past 65521 wrap (value from zlib.adler32 of 5000 bytes &HFF).
        Assert.Equal(&H54B27596UI, Adler32Reader.ComputeFrom(1UI, New MemoryStream(Enumerable.Repeat(CByte(255), 5000).ToArray())))
        Assert.Equal(1UI, Adler32Reader.ComputeFrom(1UI, New MemoryStream()))
    End Sub

    <Fact>
    Public Sub Crc32GivesTheStandardValueFromTheStreamPosition()
        Dim stream As New MemoryStream(Encoding.ASCII.GetBytes("xx123456789"))
        stream.Position = 2
        Assert.Equal(&HCBF43926UI, Crc32.Compute(stream))
    End Sub

    <Fact>
    Public Sub ChunksAreEqualWhenNameAndCrcMatch()
        Dim chunk As New NameRegistry(13UI, "IHDR", New MemoryStream({CByte(1)}), &H9D74661AUI)
        Assert.True(chunk.Equals(New NameRegistry(4UI, "IHDR", New MemoryStream(), &H9D74661AUI)))
        Assert.False(chunk.Equals(New NameRegistry(13UI, "IDAT", New MemoryStream({CByte(1)}), &H9D74661AUI)))
        Assert.False(chunk.Equals(New NameRegistry(13UI, "IHDR", New MemoryStream({CByte(1)}), &H9D74661BUI)))
    End Sub

    <Fact>
    Public Sub HeaderComesFromChunksReadOneByOne()
        Dim path As String = SavePng()
        Try
            Dim chunks As New List(Of NameRegistry)
            Using stream As New FileStream(path, FileMode.Open, FileAccess.Read)
                stream.Position = 8
                Do
                    chunks.Add(StreamHelpers.ReadChunk(stream))
                Loop Until chunks.Last().GetName() = "IEND"
                Assert.Equal(stream.Length, stream.Position)
            End Using
            Dim header As ResultReader = New ParseContext(chunks).Header
            Assert.Equal(3UI, header.Width)
            Assert.Equal(2UI, header.Height)
            Assert.Equal(ParseContext.ObjectKindEnum.Bits8, header.BitDepth)
            Assert.Equal(ParseContext.ParseState.TruecolorAlpha, header.ColorType)
            Assert.Equal(ParseContext.ResultKindEnum.Deflate, header.CompressionMethod)
            Assert.Equal(ParseContext.ScopeKindEnum.Adaptive, header.FilterMethod)
            Assert.Equal(ParseContext.ParseFlags.None, header.InterlaceMethod)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub
End Class
