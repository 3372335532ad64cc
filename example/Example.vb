Imports System.IO

''' <summary>
''' Uses the program's public parts as a caller would:
'''   records URL   the records that each of the three clients brings back from URL
'''   adler FILE    the Adler-32 of FILE
'''   textbox       a window with a StyledTextBox beside a plain TextBox
''' </summary>
Module Example
    Function Main(ByVal args As String()) As Integer
        Select Case If(args.Length > 0, args(0), "")
            Case "records"
                ShowRecords("RequestState", New RequestState With {.BaseAddress = New Uri(args(1))})
                ShowRecords("WebOperations", New WebOperations With {.BaseAddress = New Uri(args(1))})
                ShowRecords("WebRequestHandler", New WebRequestHandler With {.BaseAddress = New Uri(args(1))})
            Case "adler"
                Using stream As FileStream = File.OpenRead(args(1))
                    Console.WriteLine(Adler32Reader.ComputeFrom(1UI, stream).ToString("X8"))
                End Using
            Case "textbox"
                ShowTextBoxes()
            Case Else
                Console.WriteLine("usage: Example.exe records URL | adler FILE | textbox")
                Return 1
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' The client object is late bound: the three clients share no interface, only these two calls.
    ''' </summary>
    Private Sub ShowRecords(ByVal title As String, ByVal client As Object)
        Dim asyncResult As IAsyncResult = client.BeginGetRecords(-1, -1, Nothing, Nothing, Nothing)
        Dim records As RecordBase() = client.EndGetRecords(asyncResult)
        Console.WriteLine("{0}: {1} records", title, records.Length)
        For Each record As RecordBase In records
            Console.WriteLine("  {0} | {1} | {2} | {3}", record.Text1, record.Number1, record.Flag, record.Letter)
        Next
    End Sub

    Private Sub ShowTextBoxes()
        Dim form As New Form With {.Text = "StyledTextBox", .ClientSize = New Size(420, 60)}
        Dim styled As New StyledTextBox With {.Location = New Point(10, 20), .Width = 190, .PlaceholderText = "Type here", .SelectAllOnEnter = True, .TabIndex = 1}
        Dim plain As New TextBox With {.Location = New Point(220, 20), .Width = 190, .Text = "A plain TextBox", .TabIndex = 0}
        form.Controls.Add(styled)
        form.Controls.Add(plain)
        Application.Run(form)
    End Sub
End Module
