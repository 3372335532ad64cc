Imports System.Globalization
Imports System.Reflection
Imports System.Threading

Public Class MainFormTests
    Private Shared Sub Apply(form As MainForm, amount As String, operation As RadioButton)
        form.InputTextBox.Text = amount
        operation.Checked = True
        form.Button1.PerformClick()
    End Sub

    <Fact>
    Public Sub Button1RunsTheCheckedOperationOnTheBalance()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            Using form As New MainForm()
                form.Show()
                Apply(form, "2.5", form.RadioButton1)
                Assert.Equal("2.5", form.OutputBox.Text)
                Apply(form, "1", form.RadioButton2)
                Assert.Equal("1.5", form.OutputBox.Text)
                Apply(form, "0.25", form.RadioButton3)
                Assert.Equal("1.25", form.OutputBox.Text)
            End Using
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub AnAmountThatIsNotANumberLeavesTheBalanceAndIsSelected()
        Using form As New MainForm()
            form.Show()
            Apply(form, "4", form.RadioButton1)
            For Each amount As String In {"abc", ""}
                form.InputTextBox.Text = amount
                form.InputTextBox.Select(1, 0)
                form.Button1.Focus()
                form.Button1.PerformClick()
                Assert.Equal("4", form.OutputBox.Text)
                Assert.True(form.InputTextBox.Focused)
                Assert.Equal(amount, form.InputTextBox.SelectedText)
            Next
            Dim addCount As FieldInfo = GetType(MainForm).GetField("AddCount", BindingFlags.NonPublic Or BindingFlags.Instance)
            Assert.Equal(1, addCount.GetValue(form))
        End Using
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheInputBox()
        Using form As New MainForm()
            form.Show()
            form.InputTextBox.Text = "12"
            form.ClearButton.PerformClick()
            Assert.Equal("", form.InputTextBox.Text)
            form.InputTextBox.Text = "12"
            form.ClearMenuItem.PerformClick()
            Assert.Equal("", form.InputTextBox.Text)
        End Using
    End Sub
End Class
