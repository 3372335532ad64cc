Imports System.Xml

Public Class RecordTests
    ''' <summary>
    ''' The 22 attributes of a record, each value its place in the order the parse reads them.
    ''' </summary>
    Private Const Attributes As String = "s567263272='1' s567263275='2' s567263302='3' s567263349='t4' s567263334='true' s567264151='false' s567264132='true' s567264180='8' s567267251='9' s567267322='t10' s567264167='11' s567264216='12' s567264195='t13' s567267079='x' s567264253='15' s567264233='t16' s567264028='17' s567267271='18' s567267275='t19' s567264053='t20' s567264060='t21' s567264045='22'"

    <Fact>
    Public Sub EachAttributeFillsItsField()
        Dim record As New XmlParseContext("<s567267210 " & Attributes & " />")
        Assert.Equal(1, record.Number7)
        Assert.Equal(2, record.Number8)
        Assert.Equal(3, record.Number2)
        Assert.Equal("t4", record.Text1)
        Assert.Equal(True, record.Flag)
        Assert.False(record.Flag2)
        Assert.True(record.Flag3)
        Assert.Equal(8, record.Number3)
        Assert.Equal(9, record.Number1)
        Assert.Equal("t10", record.Text2)
        Assert.Equal(11, record.Number6)
        Assert.Equal(12, record.Number9)
        Assert.Equal("t13", record.Text5)
        Assert.Equal("x"c, record.Letter)
        Assert.Equal(15, record.Number10)
        Assert.Equal("t16", record.Text7)
        Assert.Equal(17, record.Number11)
        Assert.Equal(18, record.Number5)
        Assert.Equal("t19", record.Text3)
        Assert.Equal("t20", record.Text6)
        Assert.Equal("t21", record.Text4)
        Assert.Equal(22, record.Number4)
    End Sub

    <Fact>
    Public Sub NestedRecordElementOverwritesTheOuterValues()
        ' A non-empty record is read on to its end tag, so a nested element of the same name is
        ' read as the record again and its values win.
        Dim record As New XmlParseContext("<s567267210 " & Attributes & "><s567267210 " & Attributes.Replace("'t4'", "'inner'") & " /></s567267210>")
        Assert.Equal("inner", record.Text1)
    End Sub

    <Fact>
    Public Sub MalformedXmlThrowsTheXmlException()
        Assert.Throws(Of XmlException)(Function() New XmlParseContext("<s567267210 " & Attributes & "><x></s567267210>"))
    End Sub
End Class
