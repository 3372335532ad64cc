' Keeps a running decimal balance that the user changes by typing an amount and choosing one of
' three operations, each counted separately. Button1_Click parses the input, calls a helper that
' only computes the new value, and then stores it in Balance. The statistics menu later reads
' Balance and the counters. The other handlers clear the input, close the form, and restyle the
' input and output boxes together.
Partial Public Class MainForm
    ''' <summary>
    ''' The counters rise by one per successful click for the matching operation, and the clear
    ''' handlers never reset them.
    ''' </summary>
    Dim SubtractCount As Integer
    Dim AddCount As Integer
    Dim TakeCount As Integer
    Dim Balance As Decimal
    Dim SecondValue As Decimal

    ''' <summary>
    ''' Returns the result without storing it; Balance changes only if the caller assigns it.
    ''' </summary>
    Private Function AddAmount(ByVal value As Decimal) As Decimal
        AddAmount = Balance + value
    End Function

    Private Function SubtractAmount(ByVal value As Decimal) As Decimal
        SubtractAmount = Balance - value
    End Function

    ''' <summary>
    ''' Does the same arithmetic as SubtractAmount, but its uses are counted in TakeCount instead of
    ''' SubtractCount.
    ''' </summary>
    Private Function TakeAmount(ByVal value As Decimal) As Decimal
        TakeAmount = Balance - value
    End Function

    ''' <summary>
    ''' Applies the chosen operation to the balance; an amount that is not a number changes nothing
    ''' and is selected for typing again.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Dim amount As Decimal
        If Not Decimal.TryParse(InputTextBox.Text, amount) Then
            InputTextBox.Focus()
            InputTextBox.SelectAll()
            Return
        End If
        ' With no radio button checked, Balance and the counters stay unchanged, yet the output
        ' box is still refreshed. For example, with Balance 10 and the first button checked,
        ' typing 2.5 gives 12.5 and AddCount 1.
        If RadioButton1.Checked Then
            Balance = AddAmount(amount)
            AddCount += 1
        ElseIf RadioButton2.Checked Then
            Balance = SubtractAmount(amount)
            SubtractCount += 1
        ElseIf RadioButton3.Checked Then
            Balance = TakeAmount(amount)
            TakeCount += 1
        End If
        OutputBox.Text = Balance.ToString("")
    End Sub

    Private Sub ClearButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ClearButton.Click
        ' Only the input is cleared, so Balance, the counters and the output box keep their
        ' values.
        InputTextBox.Clear()
        InputTextBox.Focus()
    End Sub

    Private Sub ClearMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ClearMenuItem.Click
        InputTextBox.Clear()
        InputTextBox.Focus()
    End Sub

    Private Sub StatisticsMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StatisticsMenuItem.Click
        Dim message As String
        ' The counts appear only for a nonzero balance. Adding 5 and then subtracting 5 leaves
        ' Balance 0, so this branch is skipped despite two operations.
        If Balance <> 0 Then
            message = "" & AddCount.ToString() & Environment.NewLine & "" & SubtractCount.ToString() & Environment.NewLine & "" & TakeCount.ToString() & Environment.NewLine & Environment.NewLine & "" & Balance.ToString("")
            MessageBox.Show(message, "", MessageBoxButtons.OK)
        Else
            message = ""
            MessageBox.Show(message, "", MessageBoxButtons.OK)
        End If
    End Sub

    Private Sub AboutMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AboutMenuItem.Click
        Dim message As String
        message = "" & Environment.NewLine & Environment.NewLine & "" & Environment.NewLine & "" & Environment.NewLine & "" & Environment.NewLine & ""
        MessageBox.Show(message, "", MessageBoxButtons.OK)
    End Sub

    Private Sub ExitMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitMenuItem.Click
        Me.Close()
    End Sub

    Private Sub FontMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FontMenuItem.Click
        Dim fontChooser As FontDialog = FontDialog1
        ' The dialog opens on the input box's current font, and the result goes to both boxes so
        ' they stay alike.
        fontChooser.Font = InputTextBox.Font
        fontChooser.ShowDialog()
        InputTextBox.Font = fontChooser.Font
        OutputBox.Font = fontChooser.Font
        fontChooser = Nothing
    End Sub

    Private Sub ColorMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ColorMenuItem.Click
        Dim colorChooser As ColorDialog = ColorDialog1
        ' Same pattern for back color: it starts from the input box's color and is applied to both
        ' boxes.
        colorChooser.Color = InputTextBox.BackColor
        colorChooser.ShowDialog()
        InputTextBox.BackColor = colorChooser.Color
        OutputBox.BackColor = colorChooser.Color
        colorChooser = Nothing
    End Sub

End Class
