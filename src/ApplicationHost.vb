' Starts the Windows Forms application through a numbered state loop in Main. State 1 moves to 2,
' and 2 sets the text rendering default and pushes 4 as the return state. State 3 pops that value,
' and 4 runs the application and writes 0 to end the loop. If setting the text rendering fails,
' the cleared return stack turns state 3 into 5, which rethrows the failure. OnCreateMainForm
' assigns the main form when the host asks for it.
Imports System.ComponentModel
Imports Microsoft.VisualBasic.ApplicationServices

<EditorBrowsable(EditorBrowsableState.Never)>
Public NotInheritable Class ApplicationHost
    Inherits WindowsFormsApplicationBase

    <STAThread()>
    Public Shared Sub Main(ByVal args As String())
        Dim state As Integer = 1
        Dim handlerState As Integer
        Dim returnStack As Integer() = Nothing
        Dim failure As Exception = Nothing
        Do While state <> 0
            Select Case state
                Case 1
                    BeginStartup(state, handlerState, returnStack, failure, args)
                Case 2
                    Try
                        ConfigureTextRendering(state, handlerState, returnStack, failure, args)
                    Catch ex As Exception
                        failure = ex
                        returnStack = Nothing
                        state = 3
                    End Try
                Case 3
                    PopReturnState(state, handlerState, returnStack, failure, args)
                Case 4
                    RunApplication(state, handlerState, returnStack, failure, args)
                Case 5
                    Throw failure
            End Select
        Loop
    End Sub

    Protected Overrides Sub OnCreateMainForm()
        Dim state As Integer
        Dim handlerState As Integer
        Dim returnStack As Integer() = Nothing
        CreateMainForm(state, handlerState, returnStack, Me)
    End Sub

    Public Shared Sub BeginStartup(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByVal args As String())
        state = 2
    End Sub

    Public Shared Sub ConfigureTextRendering(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByVal args As String())
        ' Windows Forms rejects this call once a window exists, so it has to come before Run.
        System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(WindowsFormsApplicationBase.UseCompatibleTextRendering)
        ' State 3 pops this 4 and leaves an empty stack behind.
        returnStack = New Integer() {4}
        state = 3
    End Sub

    Public Shared Sub RunApplication(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByVal args As String())
        MyProject.Host().Run(args)
        state = 0
    End Sub

    Public Shared Sub PopReturnState(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal failure As Exception, ByVal args As String())
        If returnStack Is Nothing Then
            state = 5
            Return
        End If
        ' An empty stack also leads to running the application.
        If returnStack.Length = 0 Then
            state = 4
            Return
        End If
        state = returnStack(0)
        ' An upper bound of Length - 2 makes an array one element shorter; for {4} the bound is
        ' -1, which gives an empty array.
        Dim remaining As Integer() = New Integer(returnStack.Length - 2) {}
        Array.Copy(returnStack, 1, remaining, 0, remaining.Length)
        returnStack = remaining
    End Sub

    Public Shared Sub CreateMainForm(ByRef state As Integer, ByRef handlerState As Integer, ByRef returnStack As Integer(), ByVal app As ApplicationHost)
        app.MainForm = My.Forms.MainForm
        state = 0
    End Sub
End Class
