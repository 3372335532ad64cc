Imports System.IO

''' <summary>
''' One record of the service, kept as its XML text, with the fields its parse fills.
''' </summary>
Public MustInherit Class RecordBase
    ''' <summary>
    ''' Built once in the constructor and never replaced, so every caller of GetXmlStream shares
    ''' this one stream and its position.
    ''' </summary>
    Private ReadOnly xmlStream As MemoryStream

    ''' <summary>
    ''' All these fields start as Nothing, so a field that no setter touched stays distinct from an
    ''' empty string or 0.
    ''' </summary>
    Public Text1 As String
    Public Text2 As String
    Public Text3 As String
    Public Text4 As String
    Public Number1 As Integer?
    Public Number2 As Integer?
    Public Number3 As Integer?
    Public Number4 As Integer?
    Public Number5 As Integer?
    Public Number6 As Integer?
    Public Flag As Boolean?
    Public Letter As Char?

    Protected Sub New(ByVal xml As String)
        ' A Nothing xml makes GetBytes throw, so no record exists without its text; the stream
        ' starts at position 0.
        xmlStream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(xml))
    End Sub

    ''' <summary>
    ''' The record's XML as UTF-8.
    ''' </summary>
    Public Function GetXmlStream() As MemoryStream
        ' Returns the same instance each time, so a reader that reads it to the end leaves the
        ' next caller at the end unless it seeks back to 0.
        Return xmlStream
    End Function

    ''' <summary>
    ''' Each setter only assigns its public field, with no check, so assigning the field directly
    ''' has the same effect.
    ''' </summary>
    Public Sub SetText1(ByVal value As String)
        Text1 = value
    End Sub

    Public Sub SetText2(ByVal value As String)
        Text2 = value
    End Sub

    Public Sub SetText3(ByVal value As String)
        Text3 = value
    End Sub

    Public Sub SetText4(ByVal value As String)
        Text4 = value
    End Sub

    Public Sub SetNumber1(ByVal value As Integer?)
        Number1 = value
    End Sub

    Public Sub SetNumber2(ByVal value As Integer?)
        Number2 = value
    End Sub

    Public Sub SetNumber3(ByVal value As Integer?)
        Number3 = value
    End Sub

    Public Sub SetNumber4(ByVal value As Integer?)
        Number4 = value
    End Sub

    Public Sub SetNumber5(ByVal value As Integer?)
        Number5 = value
    End Sub

    Public Sub SetNumber6(ByVal value As Integer?)
        Number6 = value
    End Sub

    Public Sub SetFlag(ByVal value As Boolean?)
        Flag = value
    End Sub

    Public Sub SetLetter(ByVal value As Char?)
        Letter = value
    End Sub
End Class
