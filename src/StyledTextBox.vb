' Extends TextBox so that, while its text is empty, a hint string is painted inside it in a chosen
' color and font, and the existing text can be selected when the control is entered. Every
' override runs as a loop over an integer state: each shared step method does one piece of work
' and writes the next state through a ByRef parameter, and state 0 ends the loop. Focus messages
' in WndProc set the DrawPlaceholder flag, and both WndProc and OnPaint check that flag and an
' empty Text before calling PaintPlaceholder. PaintPlaceholder(g) picks alignment flags and
' offsets from TextAlign, while PaintPlaceholder() wraps it with a Graphics that it creates and
' disposes.
Option Strict On

Partial Public NotInheritable Class StyledTextBox

    Inherits TextBox

    ''' <summary>
    ''' Gates both paint paths. It starts True, message 8 forces it True, and message 7 sets it to
    ''' PlaceholderOnFocus in WndProc. Text must also be empty for anything to be drawn.
    ''' </summary>
    Public DrawPlaceholder As Boolean
    ''' <summary>
    ''' Read by OnEnter, which selects only when the box already has text.
    ''' </summary>
    Public SelectAllOnEnter As Boolean
    ''' <summary>
    ''' When False, message 7 clears DrawPlaceholder so the hint disappears while focused; when True
    ''' the hint stays drawn. Changing it does not repaint.
    ''' </summary>
    Public PlaceholderOnFocus As Boolean
    ''' <summary>
    ''' StateSetPlaceholderText trims and repaints, but assigning this field directly does neither.
    ''' </summary>
    Public PlaceholderText As String
    ''' <summary>
    ''' The constructor sets it to SystemColors.GrayText.
    ''' </summary>
    Public PlaceholderColor As Color
    ''' <summary>
    ''' Typed Object but cast with CType to Font at every draw, so a value that is not a Font throws
    ''' InvalidCastException when painting.
    ''' </summary>
    Public PlaceholderFont As Object
    ''' <summary>
    ''' Filled by the shared constructor. Reflection does not promise any order for the methods it
    ''' returns, so an index into this array should not be assumed to name a given method.
    ''' </summary>
    Public Shared MethodPointers As IntPtr()

    ''' <summary>
    ''' Runs before the type is first used, so MethodPointers is ready before any instance exists.
    ''' </summary>
    Shared Sub New()
        InitMethodPointers()
    End Sub

    ''' <summary>
    ''' These private instance wrappers let the shared step methods, which have no MyBase, reach the
    ''' TextBox base implementations. Calling the overrides instead would re-enter the state loops.
    ''' </summary>
    Private Sub BaseWndProc(ByRef m As Message)
        MyBase.WndProc(m)
    End Sub

    Private Sub BaseCreateHandle()
        MyBase.CreateHandle()
    End Sub

    Private Sub BaseOnEnter(e As EventArgs)
        MyBase.OnEnter(e)
    End Sub

    Private Sub BaseOnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

    Private Sub BaseOnTextAlignChanged(e As EventArgs)
        MyBase.OnTextAlignChanged(e)
    End Sub

    ''' <summary>
    ''' Each WndProc step gets all loop locals by reference and writes the next state (22 to 33, or
    ''' 0 to stop). msg holds the message number, read once at the start.
    ''' </summary>
    Private Delegate Sub MessageStep(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)

    ''' <summary>
    ''' The steps of PaintPlaceholder(g) build up flags, bounds and alignment across calls, numbered
    ''' 44 to 49.
    ''' </summary>
    Private Delegate Sub AlignStep(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flags As TextFormatFlags, ByRef bounds As Rectangle, ByRef alignment As HorizontalAlignment, control As StyledTextBox, g As Graphics)

    ''' <summary>
    ''' The WndProc steps, indexed by state less 22.
    ''' </summary>
    Private Shared ReadOnly MessageSteps As MessageStep() = {AddressOf StateCheckSetFocus, AddressOf StateCheckKillFocus, AddressOf StateGoToSetDrawPlaceholder, AddressOf StateSetDrawPlaceholder, AddressOf StateForceDrawBaseWndProc, AddressOf StateBaseWndProc, AddressOf StateCheckDrawPlaceholder, AddressOf StateCheckTextEmpty, AddressOf StateCheckUserPaint, AddressOf StateCheckMessageFalse, AddressOf StateCallDraw, AddressOf StateWndProcDone}

    ''' <summary>
    ''' The steps of PaintPlaceholder(g), indexed by state less 44.
    ''' </summary>
    Private Shared ReadOnly AlignSteps As AlignStep() = {AddressOf StatePrepareDraw, AddressOf StateDrawPlaceholderText, AddressOf StateAlignLeft, AddressOf StateAlignRightAndDraw, AddressOf StateAlignCenter, AddressOf StateAlignDefault}

    Public Sub New()
        ' The hint shows from the start, before any focus message arrives.
        DrawPlaceholder = True
        PlaceholderColor = SystemColors.GrayText
        ' Keeps the Font object the control has now, so a later change to the control's Font does
        ' not change the hint font.
        PlaceholderFont = Font
    End Sub

    Public Shared Sub InitMethodPointers()
        ' Turns the method handle of each public shared method, the State steps and this method
        ' included, into a raw function pointer.
        MethodPointers = GetType(StyledTextBox).GetMethods(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).Select(Function(method) method.MethodHandle.GetFunctionPointer()).ToArray()
    End Sub

    Public Function HidesPlaceholderOnFocus() As Boolean
        ' Inverse of PlaceholderOnFocus. StateSetDrawPlaceholder negates it again, so
        ' DrawPlaceholder ends up equal to PlaceholderOnFocus.
        Return Not PlaceholderOnFocus
    End Function

    ''' <summary>
    ''' Draws the hint on a Graphics of the box's own, disposed whatever happens.
    ''' </summary>
    Public Sub PaintPlaceholder()
        ' Starts at 34, which creates the Graphics. If CreateGraphics throws, there is nothing to
        ' dispose and the exception leaves directly.
        Dim state As Integer = 34
        Dim returnValue As Integer
        Dim returnStack As Integer() = Nothing
        Dim failure As Exception = Nothing
        Dim g As Graphics = Nothing
        Do While state <> 0
            Select Case state
                Case 1
                    ' Reached from state 36 after disposal, when the catch has cleared
                    ' returnStack, so a draw failure surfaces only after the Graphics is freed.
                    Throw failure
                Case 34
                    StateCreateGraphics(state, returnValue, returnStack, failure, g, Me)
                Case 35
                    Try
                        ' On success this step pushes 39 onto returnStack and moves to 36, so
                        ' disposal happens on both the success and failure paths.
                        StateDrawWithGraphics(state, returnValue, returnStack, failure, g, Me)
                    Catch ex As Exception
                        failure = ex
                        ' A Nothing stack is the marker state 36 reads to choose a rethrow (state
                        ' 1) over finishing (39).
                        returnStack = Nothing
                        state = 36
                    End Try
                Case 36
                    ' Success trace: stack {39}, Dispose, then the pop yields state 39 and an
                    ' empty array, and StateDrawDone sets 0.
                    StateDisposeGraphicsAndPop(state, returnValue, returnStack, failure, g, Me)
                Case 37, 38
                    ' Same pop as state 36, without disposing.
                    StatePopReturnState(state, returnValue, returnStack, failure, g, Me)
                Case 39
                    StateDrawDone(state, returnValue, returnStack, failure, g, Me)
            End Select
        Loop
    End Sub

    Public Sub PaintPlaceholder(g As Graphics)
        ' State 44 picks the alignment. Left, center and other values go on to 45 to draw, while
        ' right draws within its own step.
        Dim state As Integer = 44
        Dim returnValue As Integer
        Dim returnStack As Integer() = Nothing
        Dim flags As TextFormatFlags
        Dim bounds As Rectangle
        Dim alignment As HorizontalAlignment
        Do While state <> 0
            ' AlignSteps is indexed by state minus 44, so its entries must stay in the order of
            ' states 44 through 49.
            AlignSteps(state - 44)(state, returnValue, returnStack, flags, bounds, alignment, Me, g)
        Loop
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Message 7: 22, 25 (set flag, invalidate), 27 (base), 31, 33, 0. Message 8: 22, 23, 26,
        ' which forces DrawPlaceholder True, runs base and invalidates. Message 15: 22, 23, 24,
        ' 27, 28, 29, 30, and 32 draws only when DrawPlaceholder is set, Text is empty and
        ' UserPaint is off.
        Dim state As Integer = 22
        Dim returnValue As Integer
        Dim returnStack As Integer() = Nothing
        Dim msg As Integer
        Dim flag As Boolean
        Do While state <> 0
            ' MessageSteps is indexed by state minus 22, so the array order must match states 22
            ' to 33. Inserting an entry shifts every later state.
            MessageSteps(state - 22)(state, returnValue, returnStack, msg, flag, m, Me)
        Loop
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
        ' Text is checked first. SelectAll runs only when the box has text and SelectAllOnEnter is
        ' set. Base OnEnter runs on every path, after SelectAll when both happen.
        Dim state As Integer = 11
        Dim returnValue As Integer
        Dim returnStack As Integer() = Nothing
        Dim flag As Boolean
        Do While state <> 0
            Select Case state
                Case 11
                    StateCheckHasText(state, returnValue, returnStack, flag, Me, e)
                Case 12
                    StateEnterCheckSelectAll(state, returnValue, returnStack, flag, Me, e)
                Case 13
                    StateEnterFalse(state, returnValue, returnStack, flag, Me, e)
                Case 14
                    StateSelectAllAndEnter(state, returnValue, returnStack, flag, Me, e)
                Case 15
                    StateBaseEnter(state, returnValue, returnStack, flag, Me, e)
            End Select
        Loop
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' Base painting runs first so the hint lands on top. It draws with e.Graphics, so unlike
        ' PaintPlaceholder() there is nothing to dispose.
        Dim state As Integer = 17
        Dim returnValue As Integer
        Dim returnStack As Integer() = Nothing
        Dim flag As Boolean
        Do While state <> 0
            Select Case state
                Case 17
                    StateBasePaint(state, returnValue, returnStack, flag, Me, e)
                Case 18
                    StatePaintCheckTextEmpty(state, returnValue, returnStack, flag, Me, e)
                Case 19
                    StatePaintFalse(state, returnValue, returnStack, flag, Me, e)
                Case 20
                    StatePaintDraw(state, returnValue, returnStack, flag, Me, e)
                Case 21
                    StatePaintDone(state, returnValue, returnStack, flag, Me, e)
            End Select
        Loop
    End Sub

    Protected Overrides Sub CreateHandle()
        ' Once the control is disposed, base CreateHandle is skipped and the call does nothing.
        Dim state As Integer = 50
        Dim returnValue As Integer
        Dim returnStack As Integer() = Nothing
        Dim flag As Boolean
        Do While state <> 0
            Select Case state
                Case 50
                    StateCheckNotDisposed(state, returnValue, returnStack, flag, Me)
                Case 51
                    StateCreateHandle(state, returnValue, returnStack, flag, Me)
                Case 52
                    StateCreateHandleDone(state, returnValue, returnStack, flag, Me)
            End Select
        Loop
    End Sub

    Protected Overrides Sub OnTextAlignChanged(e As EventArgs)
        Dim state As Integer
        Dim returnValue As Integer
        Dim returnStack As Integer() = Nothing
        ' A single step with no loop. It invalidates after the base call so the hint is redrawn
        ' with the new alignment flags.
        StateTextAlignChanged(state, returnValue, returnStack, Me, e)
    End Sub

    Public Shared Function StateGetPlaceholderOnFocus(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox) As Boolean
        ' Getter-style steps return the field and set state 0, ending any loop they run in.
        flag = control.PlaceholderOnFocus
        state = 0
        Return flag
    End Function

    Public Shared Sub StateBaseEnter(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox, e As EventArgs)
        control.BaseOnEnter(e)
        state = 0
    End Sub

    Public Shared Sub StateCheckMessageFalse(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        ' flag is forced False, so this step goes to 33 and ends the message path without drawing.
        flag = False
        state = If(flag, 32, 33)
    End Sub

    Public Shared Sub StateSetDrawPlaceholder(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        ' The hint stays drawn while the box has focus only when PlaceholderOnFocus is set.
        control.DrawPlaceholder = Not control.HidesPlaceholderOnFocus()
        ' Invalidate makes the changed flag visible. State 27 then passes the message to base.
        control.Invalidate()
        state = 27
    End Sub

    Public Shared Sub StateBaseWndProc(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        control.BaseWndProc(m)
        ' m is read again after base handling, because base receives m by reference.
        state = If(m.Msg = 15, 28, 31)
    End Sub

    Public Shared Sub StateForceDrawBaseWndProc(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        ' Set before base handling, then invalidated so the hint returns once focus leaves. m.Msg
        ' is 8 here unless base changed it, so this usually continues at 31.
        control.DrawPlaceholder = True
        control.BaseWndProc(m)
        control.Invalidate()
        state = If(m.Msg = 15, 28, 31)
    End Sub

    Public Shared Sub StateSetPlaceholderFont(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), control As StyledTextBox, value As Font)
        control.PlaceholderFont = value
        control.Invalidate()
        state = 0
    End Sub

    Public Shared Sub StateSetPlaceholderText(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), control As StyledTextBox, value As String)
        ' Trim removes surrounding whitespace, so "  Search  " becomes "Search". A Nothing value
        ' throws NullReferenceException here.
        control.PlaceholderText = value.Trim()
        control.Invalidate()
        state = 0
    End Sub

    Public Shared Sub StateEnterFalse(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox, e As EventArgs)
        ' flag is forced False, so this goes to 15, which runs base OnEnter without selecting.
        flag = False
        state = If(flag, 14, 15)
    End Sub

    Public Shared Sub StatePrepareDraw(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flags As TextFormatFlags, ByRef bounds As Rectangle, ByRef alignment As HorizontalAlignment, control As StyledTextBox, g As Graphics)
        ' NoPadding drops TextRenderer's side padding, and EndEllipsis shortens text that does not
        ' fit with an ellipsis.
        flags = TextFormatFlags.NoPadding Or TextFormatFlags.EndEllipsis
        ' Example: a ClientRectangle of (0,0,100,20) with Left alignment becomes (1,1,100,20)
        ' after state 46.
        bounds = control.ClientRectangle
        alignment = control.TextAlign
        Select Case alignment
            Case HorizontalAlignment.Left
                state = 46
            Case HorizontalAlignment.Right
                state = 47
            Case HorizontalAlignment.Center
                state = 48
            ' Any other value goes to 49, which adds no alignment flag and no offset.
            Case Else
                state = 49
        End Select
    End Sub

    Public Shared Sub StateAlignLeft(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flags As TextFormatFlags, ByRef bounds As Rectangle, ByRef alignment As HorizontalAlignment, control As StyledTextBox, g As Graphics)
        flags = flags Or TextFormatFlags.Left
        ' Moves one pixel right and one down. Center and right move only down.
        bounds.Offset(1, 1)
        state = 45
    End Sub

    Public Shared Sub StateCallDraw(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        ' Uses the overload that creates its own Graphics, since WndProc has none to pass.
        control.PaintPlaceholder()
        state = 0
    End Sub

    Public Shared Sub StateDrawWithGraphics(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef g As Graphics, control As StyledTextBox)
        control.PaintPlaceholder(g)
        ' A single return target of 39 lets state 36 finish instead of rethrowing.
        returnStack = New Integer() {39}
        state = 36
    End Sub

    Public Shared Sub StateEnterCheckSelectAll(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox, e As EventArgs)
        flag = control.SelectAllOnEnter
        state = If(flag, 14, 15)
    End Sub

    Public Shared Sub StateAlignCenter(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flags As TextFormatFlags, ByRef bounds As Rectangle, ByRef alignment As HorizontalAlignment, control As StyledTextBox, g As Graphics)
        flags = flags Or TextFormatFlags.HorizontalCenter
        bounds.Offset(0, 1)
        state = 45
    End Sub

    Public Shared Function StateGetPlaceholderColor(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef value As Color, control As StyledTextBox) As Color
        value = control.PlaceholderColor
        state = 0
        Return value
    End Function

    Public Shared Function StateGetPlaceholderFont(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef value As Font, control As StyledTextBox) As Font
        value = CType(control.PlaceholderFont, Font)
        state = 0
        Return value
    End Function

    Public Shared Sub StateCreateHandle(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox)
        ' Reached only when the control is not disposed.
        control.BaseCreateHandle()
        state = 0
    End Sub

    Public Shared Sub StateSetPlaceholderColor(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), control As StyledTextBox, value As Color)
        control.PlaceholderColor = value
        ' Repaints so the new color shows at once. The font and text setters do the same.
        control.Invalidate()
        state = 0
    End Sub

    Public Shared Sub StateCheckHasText(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox, e As EventArgs)
        ' Non-empty text goes to 12. Empty text goes to 13, which skips selection.
        state = If(control.Text.Length > 0, 12, 13)
    End Sub

    Public Shared Sub StateSetPlaceholderOnFocus(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), control As StyledTextBox, value As Boolean)
        ' No Invalidate here, so the change takes effect at the next message 7.
        control.PlaceholderOnFocus = value
        state = 0
    End Sub

    Public Shared Sub StatePopReturnState(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef g As Graphics, control As StyledTextBox)
        ' Nothing means a failure was caught, so state 1 rethrows it.
        If returnStack Is Nothing Then
            state = 1
            Return
        End If
        If returnStack.Length = 0 Then
            state = 39
            Return
        End If
        state = returnStack(0)
        ' An upper bound of Length-2 gives Length-1 elements, so for {39} the bound is -1 and the
        ' array is empty.
        Dim remaining As Integer() = New Integer(returnStack.Length - 2) {}
        Array.Copy(returnStack, 1, remaining, 0, remaining.Length)
        returnStack = remaining
    End Sub

    Public Shared Sub StateCreateGraphics(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef g As Graphics, control As StyledTextBox)
        ' Draws on the window outside any paint event. This loop owns the Graphics and frees it at
        ' 36.
        g = control.CreateGraphics()
        state = 35
    End Sub

    Public Shared Sub StatePaintDone(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox, e As PaintEventArgs)
        state = 0
    End Sub

    Public Shared Sub StateGoToSetDrawPlaceholder(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        state = 27
    End Sub

    Public Shared Sub StateTextAlignChanged(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), control As StyledTextBox, e As EventArgs)
        control.BaseOnTextAlignChanged(e)
        control.Invalidate()
        state = 0
    End Sub

    Public Shared Sub StatePaintDraw(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox, e As PaintEventArgs)
        control.PaintPlaceholder(e.Graphics)
        state = 0
    End Sub

    Public Shared Sub StateCheckUserPaint(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        ' flag is True when the UserPaint style is off, which leads to drawing at 32.
        flag = Not control.GetStyle(ControlStyles.UserPaint)
        state = If(flag, 32, 33)
    End Sub

    Public Shared Sub StateCheckDrawPlaceholder(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        state = If(control.DrawPlaceholder, 29, 31)
    End Sub

    Public Shared Sub StateCheckNotDisposed(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox)
        flag = Not control.IsDisposed
        state = If(flag, 51, 52)
    End Sub

    Public Shared Sub StatePaintFalse(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox, e As PaintEventArgs)
        flag = False
        state = If(flag, 20, 21)
    End Sub

    Public Shared Sub StateAlignRightAndDraw(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flags As TextFormatFlags, ByRef bounds As Rectangle, ByRef alignment As HorizontalAlignment, control As StyledTextBox, g As Graphics)
        flags = flags Or TextFormatFlags.Right
        bounds.Offset(0, 1)
        ' Right alignment draws here and stops, so it never passes through 45. The draw call is
        ' the same as in 45.
        TextRenderer.DrawText(g, control.PlaceholderText, CType(control.PlaceholderFont, Font), bounds, control.PlaceholderColor, If(control.Enabled, control.BackColor, SystemColors.Control), flags)
        state = 0
    End Sub

    Public Shared Sub StateSelectAllAndEnter(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox, e As EventArgs)
        ' SelectAll runs before base OnEnter, so Enter handlers already see the selection.
        control.SelectAll()
        control.BaseOnEnter(e)
        state = 0
    End Sub

    Public Shared Sub StateCheckTextEmpty(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        ' Only an empty Text continues toward drawing.
        state = If(control.Text.Length = 0, 30, 31)
    End Sub

    Public Shared Function StateGetSelectAllOnEnter(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox) As Boolean
        flag = control.SelectAllOnEnter
        state = 0
        Return flag
    End Function

    Public Shared Sub StateCreateHandleDone(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox)
        state = 0
    End Sub

    Public Shared Function StateGetPlaceholderText(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef value As String, control As StyledTextBox) As String
        value = control.PlaceholderText
        state = 0
        Return value
    End Function

    Public Shared Sub StateDisposeGraphicsAndPop(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef g As Graphics, control As StyledTextBox)
        ' Disposes first, so the Graphics is released before either the rethrow or the finish. g
        ' was assigned at 34, so it is set here.
        g.Dispose()
        If returnStack Is Nothing Then
            state = 1
            Return
        End If
        If returnStack.Length = 0 Then
            state = 39
            Return
        End If
        state = returnStack(0)
        Dim remaining As Integer() = New Integer(returnStack.Length - 2) {}
        Array.Copy(returnStack, 1, remaining, 0, remaining.Length)
        returnStack = remaining
    End Sub

    Public Shared Sub StateCheckKillFocus(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        ' Uses msg stored by step 22.
        state = If(msg = 8, 26, 24)
    End Sub

    Public Shared Sub StateAlignDefault(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flags As TextFormatFlags, ByRef bounds As Rectangle, ByRef alignment As HorizontalAlignment, control As StyledTextBox, g As Graphics)
        state = 45
    End Sub

    Public Shared Sub StateDrawDone(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ex As Exception, ByRef g As Graphics, control As StyledTextBox)
        state = 0
    End Sub

    Public Shared Sub StatePaintCheckTextEmpty(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox, e As PaintEventArgs)
        ' The hint is painted only when there is no text.
        flag = control.Text.Length = 0
        state = If(flag, 20, 21)
    End Sub

    Public Shared Sub StateSetSelectAllOnEnter(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), control As StyledTextBox, value As Boolean)
        control.SelectAllOnEnter = value
        state = 0
    End Sub

    Public Shared Sub StateWndProcDone(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        state = 0
    End Sub

    Public Shared Sub StateDrawPlaceholderText(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flags As TextFormatFlags, ByRef bounds As Rectangle, ByRef alignment As HorizontalAlignment, control As StyledTextBox, g As Graphics)
        ' The background is BackColor when the control is enabled and SystemColors.Control when it
        ' is disabled.
        TextRenderer.DrawText(g, control.PlaceholderText, CType(control.PlaceholderFont, Font), bounds, control.PlaceholderColor, If(control.Enabled, control.BackColor, SystemColors.Control), flags)
        state = 0
    End Sub

    Public Shared Sub StateCheckSetFocus(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef msg As Integer, ByRef flag As Boolean, ByRef m As Message, control As StyledTextBox)
        msg = m.Msg
        ' msg is stored so that step 23 reuses it without reading m again.
        state = If(msg = 7, 25, 23)
    End Sub

    Public Shared Sub StateBasePaint(ByRef state As Integer, ByRef returnValue As Integer, ByRef returnStack As Integer(), ByRef flag As Boolean, control As StyledTextBox, e As PaintEventArgs)
        control.BaseOnPaint(e)
        ' Runs after base painting. When DrawPlaceholder is False, 19 skips the text check and
        ' ends.
        state = If(control.DrawPlaceholder, 18, 19)
    End Sub

End Class
