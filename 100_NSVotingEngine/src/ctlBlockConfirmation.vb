' A user control for editing signal confirmation settings: how many bars before and after a signal
' count, whether any, all or a minimum percentage of signals must fire, and that percentage.
' Initialize loads the values, stores the optional delegate and sets up the controls.
' ValidateInput should run before GetValues, because GetValues converts the text boxes without
' checking them first. The percentage is held as a fraction outside the control and shown as a
' whole percent inside it. When a delegate is supplied, clicking a field or option reports a
' parameter name through the delegate instead of editing values normally.
Imports CallaRo
Imports CallaRo.CStrategyBlockBase

Friend Class ctlBlockConfirmation
    Inherits CallaRo.ctlBase

    ''' <summary>
    ''' Set by Initialize. When it is not Nothing, every click handler below calls it with a
    ''' parameter name, and some typing is suppressed.
    ''' </summary>
    Public mdelAddParam As DelegateAddStrategyFinderParameter


    Protected Overrides Sub TranslateForm()
        fraTolerance.Text = TL("Confirmation Tolerance")
        fraConfirmation.Text = TL("Minimum number of Signals")

        lblVotingToleranceBefore.Text = TL("Before signal:")
        lblVotingToleranceAfter.Text = TL("After signal:")

        lblBarsBefore.Text = TL("bars")
        lblBarsAfter.Text = TL("bars")
        lblPercent.Text = TL("%")

        optAny.Text = TL("An&y")
        optAll.Text = TL("&All")
        optPercent.Text = TL("At &Least")

        ToolTip1.SetToolTip(optAny, TL("A single signal is enough to confirm."))
        ToolTip1.SetToolTip(optAll, TL("All need to fire to confirm."))
        ToolTip1.SetToolTip(optPercent, TL("The specified percentage of signals is required to confirm."))
        ToolTip1.SetToolTip(txtToleranceBefore, TL("Enter the number of bars prior to the signal, in which period signals are considered for confirmation."))
        ToolTip1.SetToolTip(txtToleranceAfter, TL("Enter the number of bars after the signal, in which period signals are considered for confirmation."))
        ToolTip1.SetToolTip(txtConfirmPct, TL("Enter the percentage of signals required to confirm."))
    End Sub

    ''' <summary>
    ''' Shared by all three options, so the percentage box is enabled exactly while "At Least" is
    ''' selected.
    ''' </summary>
    Private Sub CheckedChanged(sender As System.Object, e As System.EventArgs) Handles optPercent.CheckedChanged, optAny.CheckedChanged, optAll.CheckedChanged
        txtConfirmPct.Enabled = optPercent.Checked
    End Sub

    ''' <summary>
    ''' Without a delegate, an unchecked sender gets checked and the other options get cleared.
    ''' Comparison binds tighter than And, so each line sets a button to "was unchecked and is the
    ''' sender". For example, if optAny is clicked while unchecked, optAny becomes True And True,
    ''' and the others become False.
    ''' </summary>
    Private Sub optAll_Click(sender As System.Object, e As System.EventArgs) Handles optPercent.Click, optAny.Click, optAll.Click
        If mdelAddParam Is Nothing Then
            If Not DirectCast(sender, RadioButton).Checked Then
                optAll.Checked = optAll.Checked = False And sender Is optAll
                optAny.Checked = optAny.Checked = False And sender Is optAny
                optPercent.Checked = optPercent.Checked = False And sender Is optPercent
            End If
        Else

            ' Every option click reports the same "ConfirmMethod" integer name, with True and 0,
            ' 2, 1, while the text boxes pass False, 0, 0, 0.
            mdelAddParam(New String() {Nothing, Nothing, "ConfirmMethod"}, CallaRo.enuFieldType.INPUT_INTEGER, True, 0, 2, 1)
        End If
    End Sub

    Private Sub txtToleranceBefore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtToleranceBefore.Click
        If mdelAddParam IsNot Nothing Then
            mdelAddParam(New String() {Nothing, Nothing, "ToleranceBefore"}, CallaRo.enuFieldType.INPUT_INTEGER, False, 0, 0, 0)
        End If
    End Sub

    Private Sub txtToleranceAfter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtToleranceAfter.Click
        If mdelAddParam IsNot Nothing Then
            mdelAddParam(New String() {Nothing, Nothing, "ToleranceAfter"}, CallaRo.enuFieldType.INPUT_INTEGER, False, 0, 0, 0)
        End If
    End Sub

    Private Sub txtConfirmPct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConfirmPct.Click
        If mdelAddParam IsNot Nothing Then
            mdelAddParam(New String() {Nothing, Nothing, "ConfirmPct"}, CallaRo.enuFieldType.INPUT_DOUBLE, False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Only the After box swallows KeyDown in delegate mode; the Before box has no such handler.
    ''' </summary>
    Private Sub txtToleranceAfter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtToleranceAfter.KeyDown
        If mdelAddParam IsNot Nothing Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Only digits and backspace can be typed, so a minus sign or decimal point cannot be entered
    ''' from the keyboard. Pasted text still bypasses this filter, so ValidateInput rechecks the
    ''' values.
    ''' </summary>
    Private Sub txtTolerance_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtToleranceBefore.KeyPress, txtToleranceAfter.KeyPress
        If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And Not (e.KeyChar = ControlChars.Back) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' In delegate mode every keystroke is discarded. Otherwise any character is accepted and left
    ''' to ValidateInput.
    ''' </summary>
    Private Sub txtConfirmPct_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtConfirmPct.KeyPress
        If mdelAddParam IsNot Nothing Then e.Handled = True
    End Sub


    ''' <summary>
    ''' A negative timeframe disables the After tolerance and forces it to 0, so GetValues then
    ''' returns 0 for it.
    ''' </summary>
    Friend Sub UpdateToleranceUI(ByVal nTimeframe As Integer)
        txtToleranceAfter.Enabled = nTimeframe >= 0
        lblVotingToleranceAfter.Enabled = nTimeframe >= 0
        If nTimeframe < 0 Then txtToleranceAfter.Text = CStr(0)
    End Sub

    Friend Sub Initialize(ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer, ByVal nTimeframe As Integer, ByVal nConfirmMethod As CBlockConfirmation.enuConfirmationMethod, ByVal fConfirmPct As Single, ByVal delAddParam As DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam

        txtToleranceBefore.Text = nToleranceBefore.ToString
        txtToleranceAfter.Text = nToleranceAfter.ToString
        UpdateToleranceUI(nTimeframe)
        ' A fraction is turned into a displayed percent, e.g. 0.75 becomes "75".
        txtConfirmPct.Text = (100 * fConfirmPct).ToString

        ' Setting Checked raises CheckedChanged, which enables or disables the percentage box. A
        ' value not listed here leaves every option unchecked.
        Select Case nConfirmMethod
            Case CBlockConfirmation.enuConfirmationMethod.enuAny
                optAny.Checked = True
            Case CBlockConfirmation.enuConfirmationMethod.enuAll
                optAll.Checked = True
            Case CBlockConfirmation.enuConfirmationMethod.enuPercentage
                optPercent.Checked = True
        End Select

        If mdelAddParam IsNot Nothing Then
            txtToleranceBefore.Cursor = Cursors.Hand
            txtToleranceAfter.Cursor = Cursors.Hand
            txtConfirmPct.Cursor = Cursors.Hand
            optAny.Cursor = Cursors.Hand
            optAll.Cursor = Cursors.Hand
            optPercent.Cursor = Cursors.Hand
        End If

        TranslateForm()
    End Sub

    ''' <summary>
    ''' CInt and CSng throw on non-numeric text, so call ValidateInput first. The percentage is
    ''' returned as a fraction, e.g. "75" gives 0.75.
    ''' </summary>
    Friend Sub GetValues(ByRef nToleranceBefore As Integer, ByRef nToleranceAfter As Integer, ByRef nConfirmMethod As CBlockConfirmation.enuConfirmationMethod, ByRef fConfirmPct As Single)
        nToleranceBefore = CInt(txtToleranceBefore.Text)
        nToleranceAfter = CInt(txtToleranceAfter.Text)
        fConfirmPct = CSng(txtConfirmPct.Text) / 100

        ' Select Case True picks the first option whose Checked is True. If none is checked, the
        ' ByRef nConfirmMethod keeps the value the caller passed in.
        Dim nCase As Boolean
        nCase = True
        Select Case nCase
            Case optAny.Checked
                nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuAny
            Case optAll.Checked
                nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuAll
            Case optPercent.Checked
                nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuPercentage
        End Select
    End Sub


    ''' <summary>
    ''' Returns False after showing a message for the first failing check. Each numeric test comes
    ''' before its CInt or CSng, so the conversion only runs on text that IsNumeric accepted.
    ''' </summary>
    Friend Function ValidateInput() As Boolean
        ValidateInput = False

        If Not IsNumeric(txtToleranceBefore.Text) Then
            MsgBox(TL("The confirmation tolerance 'Before signal' needs to be a numeric value!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        If CInt(txtToleranceBefore.Text) < 0 Then
            MsgBox(TL("The confirmation tolerance 'Before signal' cannot be negative!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        If Not IsNumeric(txtToleranceAfter.Text) Then
            MsgBox(TL("The confirmation tolerance 'After signal' needs to be a numeric value!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        If CInt(txtToleranceAfter.Text) < 0 Then
            MsgBox(TL("The confirmation tolerance 'After signal' cannot be negative!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        If Not IsNumeric(txtConfirmPct.Text) Then
            MsgBox(TL("The confirmation percentage needs to be a numeric value!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        ' The range check is on the fraction, so 0 and 100 pass but 150 (1.5) or -5 (-0.05) fail.
        Dim fConfirmPct As Single = CSng(txtConfirmPct.Text) / 100
        If fConfirmPct < 0 Or fConfirmPct > 1 Then
            MsgBox(TL("The confirmation percentage needs to be between 0% and 100%!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        ValidateInput = True
    End Function

End Class
