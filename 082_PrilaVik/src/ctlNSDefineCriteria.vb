' Lets the user define one screening criterion and writes each edit back to the selected rule. The
' criterion is either a numeric range on a fundamental field or a technical formula.
' LoadCriteriaRule pushes a rule into the field combo box, the range text boxes, the radio
' buttons, the range finder slider and the formula label. User edits in any of those go through
' their handlers into UpdateCriteriaRule, which asks goSymbolListManager for a replacement rule
' and raises CriteriaRuleUpdated with it. Because the text boxes and slider mirror each other,
' four shared Boolean flags stop a programmatic change in one control from echoing back through
' the others, or from saving a half-loaded rule. Initialize must run first, so that the field
' list, slider and radio handlers exist before a rule is loaded.
Imports PrilaVik.frmRuleBuilder
Imports NSEditor
Imports PelviLix
Imports NSEditor.Editor

Public Class ctlNSDefineCriteria

    ' Constants
    Const MAX_VALUETEXTLENGTH = 24

    ' Local Variables
    Private matFields As New Collections.SortedList(150)
    ''' <summary>
    ''' Rule currently shown. UpdateCriteriaRule replaces it with whatever rule the manager returns,
    ''' so callers should re-read it after an edit rather than hold the old reference.
    ''' </summary>
    Private moSelectedCriteriaRule As CCriteriaRule

    Private masFundamentalFields As ArrayList
    ''' <summary>
    ''' When False, the two TextChanged handlers ignore changes, so code can rewrite the boxes
    ''' without triggering a slider move or a rule update.
    ''' </summary>
    Private mbAllowTextChangeEvent As Boolean
    ''' <summary>
    ''' When True, the slider's value-changed handlers leave the text boxes alone. It is set while
    ''' the slider is positioned from rule values or radio changes.
    ''' </summary>
    Private mbSuspendRangeChangeEvent As Boolean
    ''' <summary>
    ''' True only for the duration of LoadCriteriaRule. It blocks UpdateCriteriaRule and the radio
    ''' handler, so displaying a rule never writes it back.
    ''' </summary>
    Private mbLoadingCriteriaRule As Boolean
    ''' <summary>
    ''' When True, a combo selection change still refreshes the slider, but it does not commit a
    ''' rule update.
    ''' </summary>
    Private mbSuspendFieldChangeEvent As Boolean
    Private madecDataPoints(100) As Decimal
    Private WithEvents mfrmTechFormulaEditor As frmTechFormulaEditor

    ' Events
    Public Event CriteriaRuleUpdated(ByVal oCriteriaRule As CCriteriaRule)
    Public Event CriteriaRuleAdded(ByVal oCriteriaRule As CCriteriaRule)

    ' Properties
    Private ReadOnly Property FundamentalFieldShortNames(index As Integer) As String
        Get
            ' Uses the position in the sorted matFields list, not the combo's item list. An index
            ' past the end yields an empty abbreviation instead of throwing.
            If index < matFields.Count Then
                Return (CType(matFields.GetByIndex(index), TypeOmniField)).sAbbreviation
            Else
                Return ("")
            End If
        End Get
    End Property
    Private ReadOnly Property FundamentalFieldDisplayNames(index As Integer) As String
        Get
            If index < matFields.Count Then
                Return (CType(matFields.GetByIndex(index), TypeOmniField)).sName
            Else
                Return ""
            End If
        End Get
    End Property
    Public Property SelectedCriteriaRule() As CCriteriaRule
        Get
            Return moSelectedCriteriaRule
        End Get
        Set(ByVal Value As CCriteriaRule)
            moSelectedCriteriaRule = Value
        End Set
    End Property

    ' Public Methods
    Public Sub Initialize()

        ' populate the ComboBoxes
        Call LoadFundamentalFields()
        ' Rebuilds the combo box whenever the scan's field set changes, keeping matFields and the
        ' list in step for later selections.
        AddHandler goFundamentalScans.FundamentalFieldsChanged, AddressOf LoadFundamentalFields

        ' initialize the range finder
        Call ctlRangeFinderTool.Initialize()

        ' Add the event handlers
        Call AddRangeTypeEventHandlers()
        Call AddCriteriaTypeEventHandlers()

    End Sub
    Public Sub Reset()
        lblTechnicalFormula.Text = ""
        txtFundamentalFormula.Text = ""

        optRangeBoth.Checked = True
        grpRange.BringToFront()
        ' Selecting the first field here must not be treated as a user edit, or it would overwrite
        ' the current rule with an empty range. The index-0 assignment assumes at least one field
        ' has been loaded.
        mbSuspendFieldChangeEvent = True
        cboFundamentalFields.SelectedIndex = 0
        mbSuspendFieldChangeEvent = False
        ctlRangeFinderTool.ResetDefaultValues()
    End Sub

    Public Sub LoadCriteriaRule(ByVal oCriteriaRule As CCriteriaRule)

        ' Set before anything else, so no handler fired by the control changes below can call
        ' UpdateCriteriaRule while the rule is only partly displayed.
        mbLoadingCriteriaRule = True
        SelectedCriteriaRule = oCriteriaRule

        ' A Nothing rule clears the selection but leaves every control showing whatever it showed
        ' before.
        If SelectedCriteriaRule Is Nothing Then
            mbLoadingCriteriaRule = False
            Return
        End If

        With SelectedCriteriaRule
            Call ctlRangeFinderTool.SuspendLayout()
            mbSuspendRangeChangeEvent = True
            ' Slider and text echoes are both muted for the whole load. The values are written
            ' explicitly below, so neither control needs to react to the other.
            mbAllowTextChangeEvent = False

            Select Case moSelectedCriteriaRule.CriteriaRuleType
                Case enuCriteriaRuleType.enuFundamentalFormula
                    txtFundamentalFormula.Text = .RuleText
                    lblTechnicalFormula.Text = ""

                Case enuCriteriaRuleType.enuTechnicalFormula
                    grpTechnicalFormula.BringToFront()
                    lblTechnicalFormula.Text = .RuleText

                ' For range rules, the panel is only switched if the rule's field abbreviation is
                ' still in the loaded field list. Otherwise the controls keep their previous field
                ' and values, and only the formula label is cleared.
                Case enuCriteriaRuleType.enuFundamentalRangeBoth
                    If SelectCorrectField(.FieldShortName) Then
                        grpRange.BringToFront()
                        optRangeBoth.Checked = True
                        txtUpperValue.Enabled = True
                        txtLowerValue.Enabled = True
                        txtUpperValue.Text = String.Format("{0:n}", .UpperValue)
                        txtLowerValue.Text = String.Format("{0:n}", .LowerValue)
                        Call ctlRangeFinderTool.SetPositionsFromValues(.LowerValue, .UpperValue, True)
                        ctlRangeFinderTool.RangeType = enuRangeType.enuBothUpperandLower
                    End If
                    lblTechnicalFormula.Text = ""

                Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                    If SelectCorrectField(.FieldShortName) Then
                        grpRange.BringToFront()
                        optRangeUpper.Checked = True
                        txtLowerValue.Enabled = False
                        txtUpperValue.Enabled = True
                        txtUpperValue.Text = String.Format("{0:n}", .UpperValue)
                        ' The upper-only case anchors the lower handle at the slider's own
                        ' minimum, so the visible range runs from the bottom of the data to the
                        ' rule's upper bound.
                        Call ctlRangeFinderTool.SetPositionsFromValues(ctlRangeFinderTool.MinValue, .UpperValue, False)
                        ctlRangeFinderTool.RangeType = enuRangeType.enuUpperRangeOnly
                    End If
                    lblTechnicalFormula.Text = ""

                Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                    If SelectCorrectField(.FieldShortName) Then
                        grpRange.BringToFront()
                        optRangeLower.Checked = True
                        txtUpperValue.Enabled = False
                        txtLowerValue.Enabled = True
                        txtLowerValue.Text = String.Format("{0:n}", .LowerValue)
                        ' The lower-only case mirrors this, pinning the upper handle at the
                        ' slider's maximum.
                        Call ctlRangeFinderTool.SetPositionsFromValues(.LowerValue, ctlRangeFinderTool.MaxValue, True)
                        ctlRangeFinderTool.RangeType = enuRangeType.enuLowerRangeOnly
                    End If
                    lblTechnicalFormula.Text = ""

                Case enuCriteriaRuleType.enuBlank
                    ' A blank rule has no type yet. CriteriaRuleTypeTemp records what kind it will
                    ' become, and UpdateCriteriaRule later promotes it, so a pending technical
                    ' rule gets an empty formula panel while any other pending type gets the
                    ' default range view.
                    If moSelectedCriteriaRule.CriteriaRuleTypeTemp = enuCriteriaRuleType.enuTechnicalFormula Then
                        lblTechnicalFormula.Text = ""
                        grpTechnicalFormula.BringToFront()
                    Else
                        Reset()
                    End If

            End Select

            mbAllowTextChangeEvent = True
            mbSuspendRangeChangeEvent = False
            Call ctlRangeFinderTool.ResumeLayout()
        End With

        mbLoadingCriteriaRule = False

    End Sub

    Public Sub LoadFundamentalFields()
        Dim oOmniField As TypeOmniField
        Dim oValidFields() As TypeOmniField
        Dim sScale As String
        Dim nMultiplier As Integer
        Dim nPrecision As Integer

        ' The list is only rebuilt when the scan reports at least one field. With zero fields, the
        ' previous combo contents and matFields stay as they were.
        If (goFundamentalScans.GetFields(oValidFields) > 0) Then

            matFields.Clear()

            cboFundamentalFields.Items.Clear()

            For Each oOmniField In oValidFields
                ' Only numeric fields can drive a range, and PREVCLOSE is excluded, compared
                ' without regard to case.
                If oOmniField.IsNumeric AndAlso (String.Compare(oOmniField.sName, "PREVCLOSE", True) <> 0) Then
                    'Do not show master sector numbers
                    If (oOmniField.sName.Length < 8) OrElse (String.Compare(oOmniField.sName.Substring(0, 8), "MGSECTOR", True) <> 0) Then
                        'Fundamental Range Finder & ranking field selection
                        sScale = GetScale(nMultiplier, nPrecision, oOmniField.decMin, oOmniField.decMax)

                        ' The display text and the sorted key share the same name-plus-scale
                        ' string. For example, a field whose decMax is 2,000,000 is listed as its
                        ' name followed by " (millions)". SortedList.Add throws if two fields
                        ' produce the same key.
                        cboFundamentalFields.Items.Add(oOmniField.sName & sScale)

                        matFields.Add(oOmniField.sName & sScale, oOmniField)
                    End If
                End If
            Next

            ' Set the first item in list
            mbSuspendFieldChangeEvent = True
            ' Selecting index 0 still runs FundamentalFieldChanged, which loads that field's data
            ' points into the slider. The suppress flag only keeps that selection from being saved
            ' into the current rule.
            cboFundamentalFields.SelectedIndex = 0
            mbSuspendFieldChangeEvent = False

        End If

    End Sub
    'Function to get the scale for defined field for the selected index, set the multiplier and precision and label the currency in millions
    Private Function GetScale(ByRef nMultiplier As Integer, ByRef nPrecision As Integer, decMinValue As Decimal, decMaxValue As Decimal) As String
        Dim decTemp As Decimal
        Dim sTemp As String

        'defaulting everything to 3 decimal places
        nPrecision = 3
        ' The multiplier and precision go back through the ByRef arguments, and the returned
        ' string is the label suffix. Only decMax selects the case. For example, a max of
        ' 2,500,000 gives multiplier 1,000,000 and " (millions)", while a max of 500 gives
        ' multiplier 1 and an empty suffix.
        nMultiplier = 1
        decTemp = decMaxValue
        Select Case True
            Case decTemp > 1000000
                nMultiplier = 1000000
                If decMinValue < 1000000 Then
                    nPrecision = 3
                End If

                sTemp = " (millions)"

            Case decTemp < 1000
                ' ALL DEFAULT TO THREE DECIMALS
                nPrecision = 3
                sTemp = ""

            Case decTemp < 5
                nPrecision = 4
                sTemp = ""
            Case Else
                If decMaxValue > 1000000 Then
                    sTemp = ""
                Else
                    sTemp = ""
                End If
        End Select
        Return sTemp
    End Function
    Private Function SelectCorrectField(ByVal sField As String) As Boolean
        Dim nIndex As Integer
        Dim bFoundIt As Boolean

        bFoundIt = False
        nIndex = 0

        ' The loop does not stop at the first hit, so if several fields share the abbreviation,
        ' the last one wins. The index found in matFields is applied directly as the combo's
        ' selected index, under the suppress flag so no rule update is committed.
        While nIndex <= matFields.Count - 1
            If CType(matFields.GetByIndex(nIndex), TypeOmniField).sAbbreviation = sField Then
                mbSuspendFieldChangeEvent = True
                cboFundamentalFields.SelectedIndex = nIndex
                mbSuspendFieldChangeEvent = False
                bFoundIt = True
            End If
            nIndex += 1
        End While

        Return bFoundIt

    End Function
    ''' <summary>
    ''' Debounces typing. It returns once the box text, upper-cased, has stayed the same for 50
    ''' consecutive 20 ms polls (about one second), or as soon as the box is empty. Each change
    ''' restarts the count.
    ''' </summary>
    Private Sub WaitForStringToStopChanging(ByRef sSearchString As String, ByVal txtTargetTextBox As TextBox)

        ' System does not actually wait because of thread
        ' freeze, it will just have to slow down this
        ' interface so we can look for more characters

        Dim nCount As Integer

        While nCount < 50

            ' Allow the user to add more characters
            System.Threading.Thread.Sleep(20)

            ' DoEvents lets further keystrokes reach the text box while this loop runs. Their
            ' TextChanged events re-enter the handlers, which ignore them because the calling
            ' handler has already cleared mbAllowTextChangeEvent.
            Application.DoEvents()

            If sSearchString <> txtTargetTextBox.Text.ToUpper Then
                ' The string has changed
                sSearchString = txtTargetTextBox.Text.ToUpper
                nCount = 0
            Else
                nCount += 1
            End If

            If sSearchString.Length = 0 Then
                Exit While
            End If
        End While

    End Sub

    Private Sub AddRangeTypeEventHandlers()
        ' All three radio buttons share one handler, which receives both the unchecked and the
        ' newly checked button on every switch.
        AddHandler optRangeBoth.CheckedChanged, AddressOf RangeTypeChanged
        AddHandler optRangeUpper.CheckedChanged, AddressOf RangeTypeChanged
        AddHandler optRangeLower.CheckedChanged, AddressOf RangeTypeChanged
    End Sub

    Private Sub AddCriteriaTypeEventHandlers()
    End Sub

    <CLSCompliant(False)>
    Public Sub InitializeEditorControl(ByRef txtIDEControl As Editor.TextEditorControl, ByVal ctlParentControl As Windows.Forms.Control)


        With txtIDEControl
            ' The editor is placed 10 pixels from the parent's left and 20 from its top, and sized
            ' 20 narrower and 40 shorter than the parent. The four-way anchor keeps those margins
            ' as the parent resizes.
            .Anchor = AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
            .IsIconBarVisible = True
            .Location = New Point(10, 20)
            .ShowVRuler = True
            .Size = New Size(ctlParentControl.Width - 20, ctlParentControl.Height - 40)
            .TabStop = False
            .TextEditorProperties.VerticalRulerRow = 599
            .ShowHRuler = False
            .ShowVRuler = True
            .Intellisense()
            .ShowLineNumbers = False
            .AutoScrollMargin = New Size(0, 0)
            ' The auto-scroll margin is cleared, then set to half the editor's width and height.
            .SetAutoScrollMargin(.Width / 2, .Height / 2)
        End With


    End Sub

    Public Sub OnEditTechFormula()
        ' Stores and restores the editor window's position and size, so the dialog reopens where
        ' the user last left it after an OK.
        Dim oRestoreFormPosition As New CIni

        ' The editor form is created once and reused on later calls. Its WithEvents binding lets
        ' ApplyTechnicalRuleChange receive changes it sends while it is open.
        If mfrmTechFormulaEditor Is Nothing Then
            mfrmTechFormulaEditor = New frmTechFormulaEditor
        End If
        With mfrmTechFormulaEditor

            .FormulaText = lblTechnicalFormula.Text

            Call oRestoreFormPosition.RestoreFormPosition(mfrmTechFormulaEditor, .DesktopLocation, .Size)

            ' Cancelling leaves both the label and the saved window position unchanged. Only OK
            ' copies the formula back and commits it through UpdateCriteriaRule.
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                lblTechnicalFormula.Text = .FormulaText
                Call oRestoreFormPosition.SaveFormPosition(mfrmTechFormulaEditor)
                Call UpdateCriteriaRule()
            End If
        End With

    End Sub
    'ADDED FOR EXPANDED EDITOR CONTROL
    Private Sub ApplyTechnicalRuleChange(sNewRuleText As String) Handles mfrmTechFormulaEditor.ApplyTechnicalRuleChange
        ' The editor can push text at any time through its event. Without a selected rule there is
        ' nothing to update, so the label is not touched either.
        If SelectedCriteriaRule Is Nothing Then Return
        Me.lblTechnicalFormula.Text = sNewRuleText
        Call UpdateCriteriaRule()
    End Sub


    ' Private Methods
    ''' <summary>
    ''' Update the Criteria rule based on radio buttons etc.
    ''' </summary>
    ''' <remarks>Since this is an update rather than a create, there will be no undo history.
    ''' </remarks>
    Private Sub UpdateCriteriaRule()
        Dim oNewCriteriaRule As CCriteriaRule = Nothing

        ' Does nothing during a load or when no rule is selected. This is what lets
        ' LoadCriteriaRule set controls freely.
        If Not mbLoadingCriteriaRule AndAlso moSelectedCriteriaRule IsNot Nothing Then
            Try

                Cursor.Current = Cursors.WaitCursor

                ' if it is the first time we watch to set rule type
                If moSelectedCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuBlank Then
                    ' A blank rule takes on its pending type the first time it is edited, so the
                    ' Select below treats it as a range or technical rule from then on.
                    moSelectedCriteriaRule.CriteriaRuleType = moSelectedCriteriaRule.CriteriaRuleTypeTemp
                End If

                With moSelectedCriteriaRule
                    Select Case moSelectedCriteriaRule.CriteriaRuleType
                        ' The stored type only decides that this is a range rule. The checked
                        ' radio button decides which kind of range is sent, so switching radios
                        ' changes the rule's type.
                        Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly, _
                         enuCriteriaRuleType.enuFundamentalRangeLowerOnly, _
                         enuCriteriaRuleType.enuFundamentalRangeBoth

                            ' get the different range boundaries
                            Dim enuRangeType As enuCriteriaRuleType
                            Dim decMax As Decimal
                            Dim decMin As Decimal

                            Select Case True

                                ' A box that does not parse as a number contributes 0. One-sided
                                ' ranges always send 0 for the unused bound. For example, with
                                ' Upper checked and "1,250.00" typed, the rule becomes UpperOnly
                                ' with min 0 and max 1250.
                                Case optRangeBoth.Checked
                                    enuRangeType = enuCriteriaRuleType.enuFundamentalRangeBoth
                                    If IsNumeric(txtUpperValue.Text) Then
                                        decMax = CType(txtUpperValue.Text, Decimal)
                                    Else
                                        decMax = 0
                                    End If
                                    If IsNumeric(txtLowerValue.Text) Then
                                        decMin = CType(txtLowerValue.Text, Decimal)
                                    Else
                                        decMin = 0
                                    End If

                                Case optRangeUpper.Checked
                                    enuRangeType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                                    If IsNumeric(txtUpperValue.Text) Then
                                        decMax = CType(txtUpperValue.Text, Decimal)
                                    Else
                                        decMax = 0
                                    End If
                                    decMin = 0

                                Case optRangeLower.Checked
                                    enuRangeType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                                    If IsNumeric(txtLowerValue.Text) Then
                                        decMin = CType(txtLowerValue.Text, Decimal)
                                    Else
                                        decMin = 0
                                    End If
                                    decMax = 0
                            End Select
                            ' The field sent is the one at the combo's selected index, read back
                            ' through the sorted field list.
                            oNewCriteriaRule = goSymbolListManager.UpdateRule_Range(SelectedCriteriaRule, enuRangeType, Me.FundamentalFieldShortNames(cboFundamentalFields.SelectedIndex), Me.FundamentalFieldDisplayNames(cboFundamentalFields.SelectedIndex), decMin, decMax)

                        Case enuCriteriaRuleType.enuTechnicalFormula
                            oNewCriteriaRule = goSymbolListManager.UpdateRule_Text(SelectedCriteriaRule, enuCriteriaRuleType.enuTechnicalFormula, lblTechnicalFormula.Text)

                    End Select
                    ' Rule types not matched above, such as a fundamental formula, leave
                    ' oNewCriteriaRule as Nothing. Then the selection is kept and no event is
                    ' raised.
                    If Not oNewCriteriaRule Is Nothing Then
                        SelectedCriteriaRule = oNewCriteriaRule
                        RaiseEvent CriteriaRuleUpdated(oNewCriteriaRule)
                    End If
                End With
            Finally
                ' The cursor is restored even if the manager call throws.
                Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub

    ' Control Event Handlers
    Private Sub cboAppendField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboAppendField.SelectedIndexChanged
    End Sub

    Private Sub RangeTypeChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Skips the unchecked button's call and skips changes made by LoadCriteriaRule, which sets
        ' the slider itself.
        If CType(sender, RadioButton).Checked = True AndAlso Not mbLoadingCriteriaRule Then
            ' The function will be called when a radio button is Unchecked and checked
            ' We are only interested in reacting to the one that is checked.

            mbSuspendRangeChangeEvent = True
            mbAllowTextChangeEvent = False

            With ctlRangeFinderTool
                If optRangeBoth.Checked Then

                    ctlRangeFinderTool.RangeType = enuRangeType.enuBothUpperandLower

                    ' A blank or non-numeric box is filled with the slider's extreme before
                    ' conversion, so Convert.ToDecimal below always receives a number.
                    If Not IsNumeric(txtLowerValue.Text) Then
                        txtLowerValue.Text = String.Format("{0:n}", .MinValue)
                    End If

                    If Not IsNumeric(txtUpperValue.Text) Then
                        txtUpperValue.Text = String.Format("{0:n}", .MaxValue)
                    End If

                    txtLowerValue.Enabled = True
                    txtUpperValue.Enabled = True

                    .SetPositionsFromValues(Convert.ToDecimal(txtLowerValue.Text), _
                                           Convert.ToDecimal(txtUpperValue.Text), _
                                           True)
                End If

                If optRangeUpper.Checked Then
                    ctlRangeFinderTool.RangeType = enuRangeType.enuUpperRangeOnly

                    If Not IsNumeric(txtUpperValue.Text) Then
                        txtUpperValue.Text = String.Format("{0:n}", .MaxValue)
                    End If

                    txtLowerValue.Enabled = False
                    txtUpperValue.Enabled = True

                    .SetPositionsFromValues(.MinValue, _
                                            Convert.ToDecimal(txtUpperValue.Text), _
                                            False)

                End If

                If optRangeLower.Checked Then
                    ctlRangeFinderTool.RangeType = enuRangeType.enuLowerRangeOnly

                    If Not IsNumeric(txtLowerValue.Text) Then
                        txtLowerValue.Text = String.Format("{0:n}", .MinValue)
                    End If

                    txtLowerValue.Enabled = True
                    txtUpperValue.Enabled = False

                    .SetPositionsFromValues(Convert.ToDecimal(txtLowerValue.Text), _
                                            .MaxValue, _
                                            True)
                End If

            End With

            mbAllowTextChangeEvent = True
            mbSuspendRangeChangeEvent = False

            ' Flags are restored before the update, so the rule is committed once with the new
            ' range kind and the current box values.
            ctlRangeFinderTool.Refresh()
            Me.Refresh()
            Call UpdateCriteriaRule()

        End If

    End Sub

    Private Sub txtUpperValue_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtUpperValue.TextChanged

        ' The flag is cleared for the whole handler. Keystrokes arriving during the debounce, and
        ' any write-back of the box text, are then ignored rather than handled again.
        If mbAllowTextChangeEvent Then
            mbAllowTextChangeEvent = False

            ' Because Text is passed to a ByRef parameter, VB writes the final upper-cased string
            ' back into the box on return. That write raises TextChanged again while the flag is
            ' off.
            Call WaitForStringToStopChanging(txtUpperValue.Text, txtUpperValue)
            Dim decNewValue As Decimal

            ' Partial entries such as "-" or an empty box leave the slider and the rule unchanged.
            If txtUpperValue.Text.Length > 0 AndAlso IsNumeric(txtUpperValue.Text) Then

                decNewValue = CType(txtUpperValue.Text, Decimal)
                ctlRangeFinderTool.ValueUpperSlider = decNewValue
                Call UpdateCriteriaRule()

            End If
            mbAllowTextChangeEvent = True

        End If

    End Sub

    Private Sub txtLowerValue_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtLowerValue.TextChanged

        If mbAllowTextChangeEvent Then
            mbAllowTextChangeEvent = False

            ' Same debounce and write-back as the upper box.
            Call WaitForStringToStopChanging(txtLowerValue.Text, txtLowerValue)

            If txtLowerValue.Text.Length > 0 AndAlso IsNumeric(txtLowerValue.Text) Then
                ctlRangeFinderTool.ValueLowerSlider = CType(txtLowerValue.Text, Decimal)
                Call UpdateCriteriaRule()
            End If

            mbAllowTextChangeEvent = True
        End If

    End Sub

    Private Sub ctlRangeFinderTool_LowerValueChanged(ByVal sender As System.Object, _
                                                        ByVal decNewValue As Decimal) Handles ctlRangeFinderTool.LowerValueChanged
        ' Ignored while loading or during a radio change, where the code sets the boxes itself.
        If Not mbSuspendRangeChangeEvent Then

            mbAllowTextChangeEvent = False

            ' In upper-only mode the lower box is disabled, so it is blanked instead of showing
            ' the handle value.
            If ctlRangeFinderTool.RangeType = enuRangeType.enuUpperRangeOnly Then
                txtLowerValue.Text = ""
            Else
                ' The decimal count follows the slider's precision. For example, precision 3 and
                ' 1234.5 give "1,234.500" under a culture that uses comma grouping.
                txtLowerValue.Text = String.Format("{0:n" & ctlRangeFinderTool.Precision.ToString & "}", decNewValue)
            End If

            mbAllowTextChangeEvent = True
        End If

    End Sub

    Private Sub ctlRangeFinderTool_UpperValueChanged(ByVal sender As System.Object, ByVal decNewValue As Decimal) Handles ctlRangeFinderTool.UpperValueChanged
        If Not mbSuspendRangeChangeEvent Then

            mbAllowTextChangeEvent = False

            ' In lower-only mode the disabled upper box is blanked.
            If ctlRangeFinderTool.RangeType = enuRangeType.enuLowerRangeOnly Then
                txtUpperValue.Text = ""
            Else
                txtUpperValue.Text = String.Format("{0:n" & ctlRangeFinderTool.Precision.ToString & "}", decNewValue)
            End If

            mbAllowTextChangeEvent = True
        End If

    End Sub
    ''' <summary>
    ''' The slider signals a finished range change separately from the per-handle value events, and
    ''' only this one commits the rule.
    ''' </summary>
    Private Sub ctlRangeFinderTool_RangeUpdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlRangeFinderTool.RangeUpdated
        Call UpdateCriteriaRule()
    End Sub
    Private Sub FundamentalFieldChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFundamentalFields.SelectedIndexChanged
        Dim oOmniField As TypeOmniField
        Dim nMultiplier As Integer
        Dim nPrecision As Integer

        ' A selected index of -1, as when the list is emptied, is ignored before matFields is
        ' indexed.
        If cboFundamentalFields.SelectedIndex < 0 Then Return
        oOmniField = CType(matFields.GetByIndex(cboFundamentalFields.SelectedIndex), TypeOmniField)


        ' Populate the minimum and maximum
        If oOmniField.sName.Length > 0 Then

            ' The returned label is discarded. Only the multiplier and precision are passed on to
            ' the slider before its data points are loaded.
            GetScale(nMultiplier, nPrecision, oOmniField.decMin, oOmniField.decMax)
            ctlRangeFinderTool.Multiplier = nMultiplier
            ctlRangeFinderTool.Precision = nPrecision

            ctlRangeFinderTool.SetDataPoints(oOmniField.adPointValues)

            ' Both branches write the same text. The first mutes the text handlers around the
            ' writes and then restores the flag, while the second runs when the caller already has
            ' them muted.
            If mbAllowTextChangeEvent Then
                mbAllowTextChangeEvent = False

                txtUpperValue.Text = String.Format("{0:n}", ctlRangeFinderTool.ValueUpperSlider)
                txtLowerValue.Text = String.Format("{0:n}", ctlRangeFinderTool.ValueLowerSlider)

                mbAllowTextChangeEvent = True
            Else
                txtUpperValue.Text = String.Format("{0:n}", ctlRangeFinderTool.ValueUpperSlider)
                txtLowerValue.Text = String.Format("{0:n}", ctlRangeFinderTool.ValueLowerSlider)

            End If
        End If

        ' The slider and boxes are always refreshed for the new field, but the rule is only
        ' committed for a user-made selection.
        If Not mbSuspendFieldChangeEvent AndAlso Not mbLoadingCriteriaRule Then
            Call UpdateCriteriaRule()
        End If
    End Sub

    Private Sub txtLowerValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtLowerValue.KeyPress

        ' Allow only numbers, their sign, and commas
        If (Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "," AndAlso e.KeyChar <> "." AndAlso e.KeyChar <> "-" AndAlso Not Char.IsControl(e.KeyChar)) OrElse (txtLowerValue.Text.Length >= MAX_VALUETEXTLENGTH AndAlso Not Char.IsControl(e.KeyChar)) Then
            Beep()
            e.Handled = True
        End If

    End Sub

    Private Sub txtUpperValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtUpperValue.KeyPress

        ' Allow only numbers, their sign, and commas
        If (Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "," AndAlso e.KeyChar <> "." AndAlso e.KeyChar <> "-" AndAlso Not Char.IsControl(e.KeyChar)) OrElse (txtUpperValue.Text.Length >= MAX_VALUETEXTLENGTH AndAlso Not Char.IsControl(e.KeyChar)) Then
            Beep()
            e.Handled = True
        End If

    End Sub

End Class
