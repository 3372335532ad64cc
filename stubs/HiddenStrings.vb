''' <summary>
''' Stand-in for the program's hidden strings: it decodes nothing and holds none of them. Each id
''' gives a name of its own, "s" followed by the id's digits without the sign, so every chunk name,
''' query piece, XML name and message that the code asks for is such a name.
''' </summary>
Public NotInheritable Class HiddenStrings
    Public Shared Function GetString(id As Integer) As String
        Return "s" & Math.Abs(CLng(id)).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
