' Binds a CITSPutProtection settings object to a panel of checkboxes, radio buttons, text boxes,
' combo boxes and numeric spinners, with three matching rows for OptionContracts(0) to (2).
' Initialize stores the object and fills the controls from it. From then on, each control's change
' handler writes its value back into that stored object and raises UpdatePutProtectionSettings, so
' listeners see edits as they happen. ValidateInput checks the text fields, and GetValues rewrites
' every setting from the controls before handing the object back; GetValues converts text with
' CSng and CInt, so ValidateInput must pass first.
Imports CallaRo.modLocalize
Friend Class ctlPutProtection
    Inherits CallaRo.ctlBase

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Overrides the base translation hook with no work; this control passes only its validation
    ''' messages through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
    End Sub

    ''' <summary>
    ''' Settings object given to Initialize. The handlers dereference it with no Nothing check, so
    ''' Initialize must set it before the user can change any control.
    ''' </summary>
    Private moPutProtection As CITSPutProtection
    ''' <summary>
    ''' True while controls are being filled from code. It starts True, so chkInverseSymbol's
    ''' handler ignores changes until Initialize finishes; that handler is the only code that reads
    ''' it.
    ''' </summary>
    Private mbSetFromCode As Boolean = True


    ''' <summary>
    ''' Fills every control from the given settings and keeps a reference to them for the handlers
    ''' below.
    ''' </summary>
    Friend Sub Initialize(ByVal oPutProtection As CITSPutProtection)
        mbSetFromCode = True
        moPutProtection = oPutProtection
        ' Apart from chkInverseSymbol's, no handler checks mbSetFromCode. Each assignment below
        ' that actually changes a control therefore fires its handler, which writes the value
        ' straight back into the same settings and raises UpdatePutProtectionSettings.
        Me.chkApplyIndexPutProtection.Checked = oPutProtection.Used
        Me.optProtectWholeAccount.Checked = oPutProtection.ProtectWholeAccount
        Me.optProtectCurrentExposure.Checked = Not oPutProtection.ProtectWholeAccount
        Me.txtPutSymbol.Text = oPutProtection.Symbol
        ' InverseSymbol is only displayed here; the checkbox value goes back into the settings
        ' only in GetValues.
        Me.chkInverseSymbol.Checked = oPutProtection.InverseSymbol
        Me.txtMinimumMovetoAdjust.Text = oPutProtection.MinimumMove.ToString
        Me.chkRecalcLevelAlways.Checked = oPutProtection.RecalcLevelAlways
        Me.txtMinimumIncreaseInExposure.Text = oPutProtection.MinIncreaseInExposure.ToString
        Me.chkOnlyAdjustWhenIncreasing.Checked = oPutProtection.OnlyAdjustWhenIncreasing
        Me.txtRollDays.Text = oPutProtection.RollDays.ToString
        Me.chkPutClosePositions.Checked = oPutProtection.ClosePositionsWhenViolated
        Me.chkPutResumeTrading.Checked = oPutProtection.ResumeTrading
        Me.txtPutResumeLevel.Text = oPutProtection.ResumeTradingLevel.ToString

        ' Each contract row maps signed or boolean fields onto two-item combos. A positive Action
        ' or ProtectionAboveBellow selects item 0, and zero or negative selects item 1; Call =
        ' True selects item 0. A stored Action of 0 comes back as -1 if setting the index fires
        ' the handler.
        Me.chkOptionContract1.Checked = oPutProtection.OptionContracts(0).Use
        Me.cmbAction1.SelectedIndex = If(oPutProtection.OptionContracts(0).Action > 0, 0, 1)
        Me.cmbPutCall1.SelectedIndex = If(oPutProtection.OptionContracts(0).Call = True, 0, 1)
        ' ProtectionPerc is a fraction and the spinner shows percent, so 0.05 shows as 5. A
        ' product outside the spinner's Minimum to Maximum makes the Value assignment throw.
        Me.numProtectionLevel1.Value = oPutProtection.OptionContracts(0).ProtectionPerc * 100
        Me.cmbAboveBellow1.SelectedIndex = If(oPutProtection.OptionContracts(0).ProtectionAboveBellow > 0, 0, 1)

        Me.chkOptionContract2.Checked = oPutProtection.OptionContracts(1).Use
        Me.cmbAction2.SelectedIndex = If(oPutProtection.OptionContracts(1).Action > 0, 0, 1)
        Me.cmbPutCall2.SelectedIndex = If(oPutProtection.OptionContracts(1).Call = True, 0, 1)
        Me.numProtectionLevel2.Value = oPutProtection.OptionContracts(1).ProtectionPerc * 100
        Me.cmbAboveBellow2.SelectedIndex = If(oPutProtection.OptionContracts(1).ProtectionAboveBellow > 0, 0, 1)

        Me.chkOptionContract3.Checked = oPutProtection.OptionContracts(2).Use
        Me.cmbAction3.SelectedIndex = If(oPutProtection.OptionContracts(2).Action > 0, 0, 1)
        Me.cmbPutCall3.SelectedIndex = If(oPutProtection.OptionContracts(2).Call = True, 0, 1)
        Me.numProtectionLevel3.Value = oPutProtection.OptionContracts(2).ProtectionPerc * 100
        Me.cmbAboveBellow3.SelectedIndex = If(oPutProtection.OptionContracts(2).ProtectionAboveBellow > 0, 0, 1)
        ' Cleared only at the end, so the inverse handler stays inert while chkInverseSymbol is
        ' set above.
        mbSetFromCode = False
    End Sub

    Private Sub chkApplyIndexPutProtection_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkApplyIndexPutProtection.CheckedChanged
        moPutProtection.Used = Me.chkApplyIndexPutProtection.Checked
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub

    ''' <summary>
    ''' Stores the text untrimmed on each keystroke; GetValues later stores the trimmed text.
    ''' </summary>
    Private Sub txtPutSymbol_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtPutSymbol.TextChanged
        moPutProtection.Symbol = Me.txtPutSymbol.Text
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub


    ''' <summary>
    ''' Text that IsNumeric rejects, including an empty box, leaves the stored RollDays unchanged
    ''' and raises nothing. CInt rounds halves to even, so "2.5" stores 2 and "3.5" stores 4.
    ''' </summary>
    Private Sub txtRollDays_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtRollDays.TextChanged
        If IsNumeric(Me.txtRollDays.Text) Then
            moPutProtection.RollDays = CInt(Me.txtRollDays.Text)
            RaiseEvent UpdatePutProtectionSettings(moPutProtection)
        End If
    End Sub

    Private Sub txtMinimumIncreaseInExposure_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtMinimumIncreaseInExposure.TextChanged
        If IsNumeric(Me.txtMinimumIncreaseInExposure.Text) Then
            ' Converted with CDec while typing but with CSng in GetValues, so the final stored
            ' value passes through single precision.
            moPutProtection.MinIncreaseInExposure = CDec(Me.txtMinimumIncreaseInExposure.Text)
            RaiseEvent UpdatePutProtectionSettings(moPutProtection)
        End If
    End Sub


    Private Sub txtMinimumMovetoAdjust_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtMinimumMovetoAdjust.TextChanged
        If IsNumeric(Me.txtMinimumMovetoAdjust.Text) Then
            moPutProtection.MinimumMove = CDec(Me.txtMinimumMovetoAdjust.Text)
            RaiseEvent UpdatePutProtectionSettings(moPutProtection)
        End If
    End Sub

    Private Sub chkPutClosePositionsCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPutClosePositions.CheckedChanged
        moPutProtection.ClosePositionsWhenViolated = Me.chkPutClosePositions.Checked
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub

    Private Sub chkPutResumeTradingCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPutResumeTrading.CheckedChanged
        moPutProtection.ResumeTrading = Me.chkPutResumeTrading.Checked
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub

    Private Sub txtPutResumeLevel_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtPutResumeLevel.TextChanged
        If IsNumeric(Me.txtPutResumeLevel.Text) Then
            moPutProtection.ResumeTradingLevel = CDec(Me.txtPutResumeLevel.Text)
            RaiseEvent UpdatePutProtectionSettings(moPutProtection)
        End If
    End Sub

    ''' <summary>
    ''' Handles both radio buttons but always reads optProtectWholeAccount. A switch raises
    ''' CheckedChanged on each button, so this runs twice and raises the event twice; after the
    ''' second run the stored value matches optProtectWholeAccount.
    ''' </summary>
    Private Sub optProtectWholeAccount_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optProtectWholeAccount.CheckedChanged, optProtectCurrentExposure.CheckedChanged
        moPutProtection.ProtectWholeAccount = Me.optProtectWholeAccount.Checked
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub

    Private Sub chkRecalcLevelAlways_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkRecalcLevelAlways.CheckedChanged
        moPutProtection.RecalcLevelAlways = Me.chkRecalcLevelAlways.Checked
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub

    Private Sub chkOnlyAdjustWhenIncreasing_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkOnlyAdjustWhenIncreasing.CheckedChanged
        moPutProtection.OnlyAdjustWhenIncreasing = Me.chkOnlyAdjustWhenIncreasing.Checked
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub


    ''' <summary>
    ''' The three contract rows have identical handlers that differ only in the control suffix and
    ''' the OptionContracts index: suffix 1 maps to index 0, 2 to 1 and 3 to 2.
    ''' </summary>
    Private Sub chkOptionContract1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkOptionContract1.CheckedChanged
        moPutProtection.OptionContracts(0).Use = Me.chkOptionContract1.Checked
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub
    Private Sub chkOptionContract2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkOptionContract2.CheckedChanged
        moPutProtection.OptionContracts(1).Use = Me.chkOptionContract2.Checked
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub
    Private Sub chkOptionContract3_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkOptionContract3.CheckedChanged
        moPutProtection.OptionContracts(2).Use = Me.chkOptionContract3.Checked
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub


    ''' <summary>
    ''' Index 0 stores Action 1; any other index, including -1 when nothing is selected, stores -1.
    ''' </summary>
    Private Sub cmbAction1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAction1.SelectedIndexChanged
        moPutProtection.OptionContracts(0).Action = If(Me.cmbAction1.SelectedIndex = 0, 1, -1)
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub
    Private Sub cmbAction2_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAction2.SelectedIndexChanged
        moPutProtection.OptionContracts(1).Action = If(Me.cmbAction2.SelectedIndex = 0, 1, -1)
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub
    Private Sub cmbAction3_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAction3.SelectedIndexChanged
        moPutProtection.OptionContracts(2).Action = If(Me.cmbAction3.SelectedIndex = 0, 1, -1)
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub


    Private Sub cmbPutCall1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPutCall1.SelectedIndexChanged
        ' Index 0 means Call = True; any other index stores False.
        moPutProtection.OptionContracts(0).Call = (Me.cmbPutCall1.SelectedIndex = 0)
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub
    Private Sub cmbPutCall2_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPutCall2.SelectedIndexChanged
        moPutProtection.OptionContracts(1).Call = (Me.cmbPutCall2.SelectedIndex = 0)
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub
    Private Sub cmbPutCall3_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPutCall3.SelectedIndexChanged
        moPutProtection.OptionContracts(2).Call = (Me.cmbPutCall3.SelectedIndex = 0)
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub

    Private Sub numProtectionLevel1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numProtectionLevel1.ValueChanged
        ' Converts percent back to a fraction: a spinner value of 12.5 stores 0.125.
        moPutProtection.OptionContracts(0).ProtectionPerc = Me.numProtectionLevel1.Value / 100
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub
    Private Sub numProtectionLevel2_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numProtectionLevel2.ValueChanged
        moPutProtection.OptionContracts(1).ProtectionPerc = Me.numProtectionLevel2.Value / 100
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub
    Private Sub numProtectionLevel3_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numProtectionLevel3.ValueChanged
        moPutProtection.OptionContracts(2).ProtectionPerc = Me.numProtectionLevel3.Value / 100
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub


    Private Sub cmbAboveBellow1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAboveBellow1.SelectedIndexChanged
        ' Same sign mapping as Action: index 0 stores 1 and anything else stores -1.
        moPutProtection.OptionContracts(0).ProtectionAboveBellow = If(Me.cmbAboveBellow1.SelectedIndex = 0, 1, -1)
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub
    Private Sub cmbAboveBellow2_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAboveBellow2.SelectedIndexChanged
        moPutProtection.OptionContracts(1).ProtectionAboveBellow = If(Me.cmbAboveBellow2.SelectedIndex = 0, 1, -1)
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub
    Private Sub cmbAboveBellow3_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAboveBellow3.SelectedIndexChanged
        moPutProtection.OptionContracts(2).ProtectionAboveBellow = If(Me.cmbAboveBellow3.SelectedIndex = 0, 1, -1)
        RaiseEvent UpdatePutProtectionSettings(moPutProtection)
    End Sub

    ''' <summary>
    ''' Toggling the inverse option mirrors every row, because 1 - index swaps 0 and 1. Each combo's
    ''' own handler then rewrites the matching field: Action 1 on item 0 becomes item 1 and Action
    ''' -1.
    ''' </summary>
    Private Sub chkInverseSymbol_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkInverseSymbol.CheckedChanged
        ' Skipped during Initialize, so loading a stored InverseSymbol does not flip the combo
        ' rows, which Initialize sets after the checkbox.
        If mbSetFromCode = True Then Exit Sub

        Me.cmbAction1.SelectedIndex = 1 - Me.cmbAction1.SelectedIndex
        Me.cmbPutCall1.SelectedIndex = 1 - Me.cmbPutCall1.SelectedIndex
        Me.cmbAboveBellow1.SelectedIndex = 1 - Me.cmbAboveBellow1.SelectedIndex
        Me.cmbAction2.SelectedIndex = 1 - Me.cmbAction2.SelectedIndex
        Me.cmbPutCall2.SelectedIndex = 1 - Me.cmbPutCall2.SelectedIndex
        Me.cmbAboveBellow2.SelectedIndex = 1 - Me.cmbAboveBellow2.SelectedIndex
        Me.cmbAction3.SelectedIndex = 1 - Me.cmbAction3.SelectedIndex
        Me.cmbPutCall3.SelectedIndex = 1 - Me.cmbPutCall3.SelectedIndex
        Me.cmbAboveBellow3.SelectedIndex = 1 - Me.cmbAboveBellow3.SelectedIndex
    End Sub

    ''' <summary>
    ''' Rewrites every setting from the controls in one pass, including InverseSymbol and text
    ''' fields whose live handlers skipped non-numeric input, then assigns the held object to the
    ''' ByRef argument. CSng and CInt throw InvalidCastException on non-numeric text, so
    ''' ValidateInput must return True first.
    ''' </summary>
    Friend Sub GetValues(ByRef oPutProtection As CITSPutProtection)
        moPutProtection.Used = Me.chkApplyIndexPutProtection.Checked
        moPutProtection.ProtectWholeAccount = Me.optProtectWholeAccount.Checked
        moPutProtection.Symbol = Me.txtPutSymbol.Text.Trim
        moPutProtection.InverseSymbol = Me.chkInverseSymbol.Checked
        moPutProtection.MinimumMove = CSng(Me.txtMinimumMovetoAdjust.Text)
        moPutProtection.RecalcLevelAlways = Me.chkRecalcLevelAlways.Checked
        moPutProtection.MinIncreaseInExposure = CSng(Me.txtMinimumIncreaseInExposure.Text)
        moPutProtection.OnlyAdjustWhenIncreasing = Me.chkOnlyAdjustWhenIncreasing.Checked
        moPutProtection.OnlyAdjustWhenIncreasing = Me.chkOnlyAdjustWhenIncreasing.Checked
        moPutProtection.RollDays = CInt(Me.txtRollDays.Text)
        moPutProtection.ClosePositionsWhenViolated = Me.chkPutClosePositions.Checked
        moPutProtection.ResumeTrading = Me.chkPutResumeTrading.Checked
        moPutProtection.ResumeTradingLevel = CSng(Me.txtPutResumeLevel.Text)

        moPutProtection.OptionContracts(0).Use = Me.chkOptionContract1.Checked
        moPutProtection.OptionContracts(0).Action = If(Me.cmbAction1.SelectedIndex = 0, 1, -1)
        moPutProtection.OptionContracts(0).Call = (Me.cmbPutCall1.SelectedIndex = 0)
        moPutProtection.OptionContracts(0).ProtectionPerc = Me.numProtectionLevel1.Value / 100
        moPutProtection.OptionContracts(0).ProtectionAboveBellow = If(Me.cmbAboveBellow1.SelectedIndex = 0, 1, -1)

        moPutProtection.OptionContracts(1).Use = Me.chkOptionContract2.Checked
        moPutProtection.OptionContracts(1).Action = If(Me.cmbAction2.SelectedIndex = 0, 1, -1)
        moPutProtection.OptionContracts(1).Call = (Me.cmbPutCall2.SelectedIndex = 0)
        moPutProtection.OptionContracts(1).ProtectionPerc = Me.numProtectionLevel2.Value / 100
        moPutProtection.OptionContracts(1).ProtectionAboveBellow = If(Me.cmbAboveBellow2.SelectedIndex = 0, 1, -1)

        moPutProtection.OptionContracts(2).Use = Me.chkOptionContract3.Checked
        moPutProtection.OptionContracts(2).Action = If(Me.cmbAction3.SelectedIndex = 0, 1, -1)
        moPutProtection.OptionContracts(2).Call = (Me.cmbPutCall3.SelectedIndex = 0)
        moPutProtection.OptionContracts(2).ProtectionPerc = Me.numProtectionLevel3.Value / 100
        moPutProtection.OptionContracts(2).ProtectionAboveBellow = If(Me.cmbAboveBellow3.SelectedIndex = 0, 1, -1)

        ' The caller receives the object held in moPutProtection, not the variable it passed in.
        oPutProtection = moPutProtection
    End Sub

    ''' <summary>
    ''' Checks the fields in order and stops at the first failure, showing one localized message box
    ''' and returning False. The symbol must be non-blank after trimming, and each number must pass
    ''' IsNumeric and be at least zero, so 0 is accepted.
    ''' </summary>
    Public Function ValidateInput() As Boolean
        If Me.txtPutSymbol.Text.Trim.Length = 0 Then
            MsgBox(TL("You must enter a valid Symbol!"), MsgBoxStyle.Exclamation, "Put Protection")
            Return False
        End If
        If IsNumeric(Me.txtMinimumMovetoAdjust.Text) = False OrElse CSng(Me.txtMinimumMovetoAdjust.Text) < 0 Then
            MsgBox(TL("Minimum Move to Adjust must be a positive number!"), MsgBoxStyle.Exclamation, "Put Protection")
            Return False
        End If
        If IsNumeric(Me.txtMinimumIncreaseInExposure.Text) = False OrElse CSng(Me.txtMinimumIncreaseInExposure.Text) < 0 Then
            MsgBox(TL("Minimum Increase in Exposure must be a positive number!"), MsgBoxStyle.Exclamation, "Put Protection")
            Return False
        End If

        ' CInt rounds before the comparison, so "-0.4" becomes 0 and passes.
        If IsNumeric(Me.txtRollDays.Text) = False OrElse CInt(Me.txtRollDays.Text) < 0 Then
            MsgBox(TL("Roll Days must be a positive number!"), MsgBoxStyle.Exclamation, "Put Protection")
            Return False
        End If

        ' CSng is used here for a level stored as a decimal, so fractional text such as "2.5" is
        ' accepted.
        If IsNumeric(Me.txtPutResumeLevel.Text) = False OrElse CSng(Me.txtPutResumeLevel.Text) < 0 Then
            MsgBox(TL("Resume Level must be a positive number!"), MsgBoxStyle.Exclamation, "Put Protection")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Raised after each live edit, carrying the held settings object so subscribers read the
    ''' updated state from it. GetValues and ValidateInput never raise it.
    ''' </summary>
    Public Event UpdatePutProtectionSettings(ByVal oPutProtection As CITSPutProtection)



End Class
