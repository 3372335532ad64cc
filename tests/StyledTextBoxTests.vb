''' <summary>
''' Checks where and when a StyledTextBox draws its hint by finding the hint's colour in captured
''' pixels. NewBox builds a box with a large red hint on white, and RedColumns reports which pixel
''' columns contain red. One test paints the hint straight into an off-screen bitmap for each
''' alignment and checks where the red columns fall, with no window needed. The other tests show the
''' box on a form beside a button and move focus between them. One copies the box's screen area
''' through RedColumnsOnScreen to see whether the hint is drawn; the other checks the selection and
''' the count of Enter events after each entry.
''' </summary>
Public Class StyledTextBoxTests
    Private Shared Function NewBox() As StyledTextBox
        Dim box As New StyledTextBox()
        box.Font = New Font(FontFamily.GenericSansSerif, 20, FontStyle.Bold)
        box.PlaceholderFont = box.Font
        box.PlaceholderColor = Color.Red
        box.PlaceholderText = "WWW"
        box.BackColor = Color.White
        box.Width = 300
        Return box
    End Function

    ''' <summary>
    ''' The columns that hold a pixel of the hint's colour, Color.Red (near it on a 16-bit screen).
    ''' </summary>
    Private Shared Function RedColumns(bitmap As Bitmap) As List(Of Integer)
        ' Holds each column at most once, in ascending order, so Min and Max give the hint's left
        ' and right edges.
        Dim columns As New List(Of Integer)
        For x As Integer = 0 To bitmap.Width - 1
            For y As Integer = 0 To bitmap.Height - 1
                Dim pixel As Color = bitmap.GetPixel(x, y)
                ' Pure red (255, 0, 0) passes this test and white (255, 255, 255) fails it on
                ' green and blue.
                If pixel.R > 200 AndAlso pixel.G < 50 AndAlso pixel.B < 50 Then
                    columns.Add(x)
                    ' Leaves only the y loop, so the scan moves on to the next column after the
                    ' first red pixel.
                    Exit For
                End If
            Next
        Next
        Return columns
    End Function

    Private Shared Function RedColumnsOnScreen(box As StyledTextBox) As List(Of Integer)
        ' Lets pending paint messages run so the screen shows the box's current state before it is
        ' copied.
        Application.DoEvents()
        Using bitmap As New Bitmap(box.Width, box.Height)
            Using g As Graphics = Graphics.FromImage(bitmap)
                ' Copies from the top-left of the box's client area. The bitmap uses the outer
                ' Width and Height, so it can reach slightly past the client area.
                g.CopyFromScreen(box.PointToScreen(Point.Empty), Point.Empty, bitmap.Size)
            End Using
            Return RedColumns(bitmap)
        End Using
    End Function

    <Fact>
    Public Sub HintIsDrawnWhereEachAlignmentPutsIt()
        Using box As StyledTextBox = NewBox()
            Dim raised As Integer
            ' Three alignments are set but 2 is expected, so setting Left, the starting value,
            ' must not raise the event.
            AddHandler box.TextAlignChanged, Sub() raised += 1
            Dim width As Integer = box.ClientSize.Width
            For Each alignment As HorizontalAlignment In {HorizontalAlignment.Left, HorizontalAlignment.Center, HorizontalAlignment.Right}
                box.TextAlign = alignment
                Dim columns As List(Of Integer)
                Using bitmap As New Bitmap(width, box.ClientSize.Height)
                    Using g As Graphics = Graphics.FromImage(bitmap)
                        ' With a white background, only the hint's own pixels can match
                        ' RedColumns.
                        g.Clear(Color.White)
                        ' Draws the hint without the control being on screen.
                        box.PaintPlaceholder(g)
                    End Using
                    columns = RedColumns(bitmap)
                End Using
                Assert.NotEmpty(columns)
                Select Case alignment
                    Case HorizontalAlignment.Left
                        Assert.InRange(columns.Min(), 0, 10)
                    Case HorizontalAlignment.Center
                        ' The hint's centre is the midpoint of its first and last red column. For
                        ' example, with width 296 and columns 120 to 176, the midpoint is 148,
                        ' which is inside 138..158.
                        Assert.InRange((columns.Min() + columns.Max()) \ 2, width \ 2 - 10, width \ 2 + 10)
                    Case HorizontalAlignment.Right
                        ' The right edge may touch width, since the range's upper bound is
                        ' inclusive.
                        Assert.InRange(columns.Max(), width - 10, width)
                End Select
            Next
            Assert.Equal(2, raised)
        End Using
    End Sub

    <Fact>
    Public Sub PaintShowsTheHintOnlyWhileTheBoxIsEmptyAndUnfocused()
        Using form As New Form()
            Dim other As New Button()
            Dim box As StyledTextBox = NewBox()
            ' Puts the box below the button, which sits at the form's top-left.
            box.Top = 40
            form.Controls.Add(other)
            form.Controls.Add(box)
            ' A manual start at the screen origin keeps the box on the visible screen, where
            ' CopyFromScreen can see it.
            form.StartPosition = FormStartPosition.Manual
            form.Location = Point.Empty
            form.Show()
            ' The box is empty and unfocused here, so the hint must appear.
            other.Focus()
            Assert.NotEmpty(RedColumnsOnScreen(box))
            box.Focus()
            ' Focus alone hides the hint, even though the box is still empty.
            Assert.Empty(RedColumnsOnScreen(box))
            other.Focus()
            Assert.NotEmpty(RedColumnsOnScreen(box))
            box.Text = "abc"
            ' Text alone hides the hint, even after focus has left.
            Assert.Empty(RedColumnsOnScreen(box))
        End Using
    End Sub

    <Fact>
    Public Sub EnteringTheBoxSelectsAllOnlyWhenAskedAndRaisesEnterOnce()
        Using form As New Form()
            Dim other As New Button()
            Dim box As New StyledTextBox()
            box.Top = 40
            box.Text = "abcd"
            form.Controls.Add(other)
            form.Controls.Add(box)
            form.Show()
            Dim entered As Integer
            ' Added after Show, so only the entries made inside the loop are counted.
            AddHandler box.Enter, Sub() entered += 1
            For Each selectAll As Boolean In {False, True}
                box.SelectAllOnEnter = selectAll
                ' Selects "b". Without SelectAllOnEnter this selection survives leaving and
                ' re-entering; with it, the whole "abcd" is selected.
                box.Select(1, 1)
                other.Focus()
                box.Focus()
                Assert.Equal(If(selectAll, "abcd", "b"), box.SelectedText)
            Next
            ' Each pass enters the box once, so any doubled Enter event would push the count past
            ' 2.
            Assert.Equal(2, entered)
        End Using
    End Sub
End Class
