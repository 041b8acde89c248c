' Presents option-search settings for editing in one of two modes, chosen by Initialize: Option
' Finder mode when the project name is empty, and strategy mode otherwise. The calls must run in
' order. Initialize sets the mode, SetValues fills the controls and keeps a clone as the baseline,
' the form is shown modally, and after OK the caller reads the values back with GetValues. Save,
' Enter and each formula-builder button run validation first. Any target formula that differs from
' the baseline is saved as a script and compiled through CIDE, and every numeric filter box must
' either parse or be blank. A blank filter box stands for the type's MaxValue or MinValue
' sentinel, and the Filter helpers convert between the two in both directions.
Imports System.Windows.Forms
Imports CallaRo
Imports CALMEVIA
Imports Editor

''' <summary>
''' Modal settings form. DialogResult becomes OK only after ValidateInput passes; the Cancel button
''' sets Cancel.
''' </summary>
Friend Class frmOptionFinderSettings
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' True when Initialize got an empty project name. It selects the tab-based panel switching,
    ''' the option-curve frame and the fixed OptionTargets script list in place of the project's.
    ''' </summary>
    Private mbOptionFinder As Boolean
    ''' <summary>
    ''' Project name from Initialize. In strategy mode it is the list under which target formula
    ''' scripts are saved and compiled.
    ''' </summary>
    Private msProject As String
    ''' <summary>
    ''' When this is set in strategy mode, ValidateTargetFormula saves and compiles nothing, so
    ''' every target formula passes.
    ''' </summary>
    Private mbStrategyEdit As Boolean

    ''' <summary>
    ''' Clone of the settings given to SetValues. ValidateInput compares each formula box against it
    ''' so that only edited formulas are recompiled. It is Nothing until SetValues runs.
    ''' </summary>
    Private moSettingsCopy As CallaRo.IOptionFinderSettings


    ''' <summary>
    ''' Closes with OK only when every check passes. On failure the form stays open and shows the
    ''' first error found, passed through TL.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Dim sError As String = ""

        ' Validate input...
        If ValidateInput(sError) Then
            ' Save Changes...
            DialogResult = DialogResult.OK
            Me.Close()
        Else
            'Show error...
            MsgBox(TL(sError), MsgBoxStyle.Information, TL("Option Finder Settings Validation"))
        End If
    End Sub

    ''' <summary>
    ''' Sets Cancel and closes without touching the controls or any settings object. The caller
    ''' decides from DialogResult whether to call GetValues.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shared handler for the fifteen formula buttons. The button's name, without its three-letter
    ''' prefix, picks the matching text box and caption. The formula editor then opens on that box's
    ''' text, and the edited formula is written back only if it compiles.
    ''' </summary>
    Private Sub cmdFormulaBuilder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
                     cmdRangeTime1.Click, _
                     cmdRangeTime2.Click, _
                     cmdRangePrice1.Click, _
                     cmdRangePrice2.Click, _
                     cmdRangeLoss1.Click, _
                     cmdRangeLoss2.Click, _
                     cmdPointTime.Click, _
                     cmdPointPrice.Click, _
                     cmdPointLoss.Click, _
                     cmdDblPrice1.Click, _
                     cmdDblPrice2.Click, _
                     cmdDblPrice3.Click, _
                     cmdDblPrice4.Click, _
                     cmdDblTime1.Click, _
                     cmdDblTime2.Click

        ' A fresh editor instance is created on each click and disposed at the end of the handler.
        Dim frmVBA As New CALMEVIA.frmFormulaBuilder
        Dim sName As String
        Dim sButtonDescription As String
        Dim txtBox As TextBox = Nothing
        Dim sError As String = ""

        ' Name and AccessibleDescription come from whichever button raised Click. Every Case below
        ' replaces the description with a fixed caption.
        sName = DirectCast(sender, Control).Name
        sButtonDescription = DirectCast(sender, Control).AccessibleDescription

        ' Substring(3) strips the prefix, so "cmdDblPrice3" becomes "DblPrice3". Each button
        ' listed in Handles has a Case here. A newly added button needs its own Case, or txtBox is
        ' still Nothing when its Text is read below.
        Select Case sName.Substring(3)
            Case "PointPrice"
                txtBox = txtPointPrice
                sButtonDescription = "Point Target Price"
            Case "PointTime"
                txtBox = txtPointTime
                sButtonDescription = "Point Target Time"
            Case "PointLoss"
                txtBox = txtPointLoss
                sButtonDescription = "Point Target Loss"
            Case "RangePrice1"
                txtBox = txtRangePrice1
                sButtonDescription = "Range Target Price 1"
            Case "RangeTime1"
                txtBox = txtRangeTime1
                sButtonDescription = "Range Target Time 1"
            Case "RangePrice2"
                txtBox = txtRangePrice2
                sButtonDescription = "Range Target Price 2"
            Case "RangeTime2"
                txtBox = txtRangeTime2
                sButtonDescription = "Range Target Time 2"
            Case "RangeLoss1"
                txtBox = txtRangeLoss1
                sButtonDescription = "Range Target Loss 1"
            Case "RangeLoss2"
                txtBox = txtRangeLoss2
                sButtonDescription = "Range Target Loss 2"
            Case "DblPrice1"
                txtBox = txtDblPrice1
                sButtonDescription = "Double Range Target Price 1"
            Case "DblTime1"
                txtBox = txtDblTime1
                sButtonDescription = "Double Range Target Time 1"
            Case "DblPrice2"
                txtBox = txtDblPrice2
                sButtonDescription = "Double Range Target Price 2"
            Case "DblTime2"
                txtBox = txtDblTime2
                sButtonDescription = "Double Range Target Time 2"
            Case "DblPrice3"
                txtBox = txtDblPrice3
                sButtonDescription = "Double Range Target Price 3"
            Case "DblPrice4"
                txtBox = txtDblPrice4
                sButtonDescription = "Double Range Target Price 4"
        End Select

        ' The editor is set up for option-finder formulas, with the library-save, symbol and
        ' timeframe controls hidden. It starts from the text already in the box.
        frmVBA.Initialize(TL(sButtonDescription), Editor.Enums.UserType.OptionFinderFormula)
        frmVBA.ShowSaveToLibraryButton = False
        frmVBA.ShowSymbolButton = False
        frmVBA.ShowTimeframes = False
        frmVBA.FormulaText = txtBox.Text

        ' The formula is checked only when the editor returns OK. Replace maps the suffix to the
        ' script names used in ValidateInput: "DblTime2" becomes "DoubleRangeTime2", and
        ' "PointLoss" passes through unchanged. Time formulas are compiled here even when they are
        ' plain numbers, unlike in ValidateInput.
        If frmVBA.ShowDialog() = DialogResult.OK Then
            If ValidateTargetFormula(sName.Substring(3).Replace("Dbl", "DoubleRange"), sButtonDescription, frmVBA.FormulaText, sError) Then
                ' On failure the box keeps its previous text, so a formula that does not compile
                ' never reaches the form.
                txtBox.Text = frmVBA.FormulaText
            Else
                'Show error...
                MsgBox(TL(sError), MsgBoxStyle.Information, TL("Option Finder Settings Validation"))
            End If
        End If

        frmVBA.Dispose()
    End Sub

    ''' <summary>
    ''' When the form's KeyDown sees Enter, it takes the same validate-then-close path as the Save
    ''' button.
    ''' </summary>
    Private Sub frmOptionFinderSettings_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Dim sError As String = ""

        If e.KeyCode = Keys.Enter Then

            If ValidateInput(sError) Then
                ' Save Changes...
                DialogResult = DialogResult.OK
                Me.Close()
            Else
                'Show error...
                MsgBox(TL(sError), MsgBoxStyle.Information, TL("Option Finder Settings Validation"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for the target-type radio buttons and the tab control. In Option Finder mode
    ''' the tab index chooses the visible panel (0 Point, 1 Range, 2 Double Range). In strategy mode
    ''' the checked radio button chooses it. With optExpiration checked in strategy mode, all three
    ''' panels are hidden, because none of the three conditions holds.
    ''' </summary>
    Private Sub optPoint_CheckedChanged(sender As Object, e As EventArgs) Handles _
        optPoint.CheckedChanged, _
        optRange.CheckedChanged, _
        optDoubleRange.CheckedChanged, _
        optExpiration.CheckedChanged, _
        tabTargetType.SelectedIndexChanged

        pnlPoint.Visible = IIf(mbOptionFinder, tabTargetType.SelectedIndex = 0, optPoint.Checked)
        pnlRange.Visible = IIf(mbOptionFinder, tabTargetType.SelectedIndex = 1, optRange.Checked)
        pnlDoubleRange.Visible = IIf(mbOptionFinder, tabTargetType.SelectedIndex = 2, optDoubleRange.Checked)
    End Sub

    ''' <summary>
    ''' Overrides frmBase.TranslateForm. It passes the caption, both button texts and their tooltips
    ''' through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Text = CallaRo.modLocalize.TL("Option Search Settings")
        cmdCancel.Text = TL("&Cancel")
        cmdSave.Text = TL("&Save")
        ttMain.SetToolTip(cmdCancel, TL("Cancel the changes made to Option Finder Settings."))
        ttMain.SetToolTip(cmdSave, TL("Save changes made to Option Finder Settings."))
    End Sub

    ''' <summary>
    ''' Must run before SetValues and before the form is shown. It fixes the mode that SetValues,
    ''' GetValues, the panel switching and ValidateTargetFormula all read.
    ''' </summary>
    Friend Sub Initialize(ByVal sProject As String, ByVal bStrategyEdit As Boolean)
        '---Called before modal display, sets form to correct mode---
        mbOptionFinder = sProject.Length = 0
        msProject = sProject
        mbStrategyEdit = bStrategyEdit

        ' The option-curve frame appears only in Option Finder mode. The target-type radio panel
        ' and the apply-filters box appear only in strategy mode.
        fraOptionCurves.Visible = mbOptionFinder
        pnlTargetType.Visible = Not mbOptionFinder
        chkApplyFilters.Visible = Not mbOptionFinder

        If mbOptionFinder = False Then
            ' In the strategy Edit, we want to show the target location closer to the strategies target settings grid.
            ' resize the strategy targets...
            pnlTargetType.Left = tabTargetType.Left
            ' The three target panels are stacked at the hidden tab's top and at a fixed left of
            ' 150. Whichever panel the radio buttons make visible therefore occupies the same
            ' spot.
            pnlPoint.Top = tabTargetType.Top
            pnlRange.Top = tabTargetType.Top
            pnlDoubleRange.Top = tabTargetType.Top
            pnlPoint.Left = 150
            pnlRange.Left = 150
            pnlDoubleRange.Left = 150
            ' The search-method frame is hidden too, yet GetValues still writes RunAllPlans from
            ' those radio buttons, keeping whatever SetValues loaded.
            tabTargetType.Visible = False
            fraSearchMethod.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Loads a settings object into the controls and keeps a clone as the change-detection
    ''' baseline. The passed object itself is not stored; GetValues writes to whatever object the
    ''' caller later supplies.
    ''' </summary>
    Friend Sub SetValues(ByVal oSettings As CallaRo.IOptionFinderSettings)
        ' Baseline for ValidateInput, which compiles a target formula only when its box text
        ' differs from this copy.
        moSettingsCopy = oSettings.Clone

        If mbOptionFinder = False Then
            ' Show the Target Type and AutoSearch options if we are in the strategy Edit...
            Select Case oSettings.TargetType
                Case Is = CallaRo.IOptionFinderSettings.enuOptionTargetType.PointPrice
                    optPoint.Checked = True
                Case Is = CallaRo.IOptionFinderSettings.enuOptionTargetType.Range
                    optRange.Checked = True
                Case Is = CallaRo.IOptionFinderSettings.enuOptionTargetType.DoubleRange
                    optDoubleRange.Checked = True
                Case Is = CallaRo.IOptionFinderSettings.enuOptionTargetType.Expiration
                    optExpiration.Checked = True
            End Select
        End If

        ' Target formulas are copied as plain text with no conversion.
        txtPointPrice.Text = oSettings.PointPrice
        txtPointTime.Text = oSettings.PointTime
        txtPointLoss.Text = oSettings.PointLoss
        txtRangePrice1.Text = oSettings.RangePrice1
        txtRangeTime1.Text = oSettings.RangeTime1
        txtRangePrice2.Text = oSettings.RangePrice2
        txtRangeTime2.Text = oSettings.RangeTime2
        txtRangeLoss1.Text = oSettings.RangeLoss1
        txtRangeLoss2.Text = oSettings.RangeLoss2
        txtDblPrice1.Text = oSettings.DoubleRangePrice1
        txtDblTime1.Text = oSettings.DoubleRangeTime1
        txtDblPrice2.Text = oSettings.DoubleRangePrice2
        txtDblTime2.Text = oSettings.DoubleRangeTime2
        txtDblPrice3.Text = oSettings.DoubleRangePrice3
        txtDblPrice4.Text = oSettings.DoubleRangePrice4
        ' Numeric filters go through FilterSingleString or FilterDoubleString. An unset maximum
        ' stored as MaxValue, or an unset minimum stored as MinValue, therefore shows as a blank
        ' box.
        txtBASpreadMax.Text = FilterSingleString(oSettings.BidAskSpreadMax, True)
        txtBASpreadMin.Text = FilterSingleString(oSettings.BidAskSpreadMin, False)
        txtBASpreadPercentMax.Text = FilterSingleString(oSettings.BidAskSpreadPercentMax, True)
        txtBASpreadPercentMin.Text = FilterSingleString(oSettings.BidAskSpreadPercentMin, False)
        txtIVMax.Text = FilterSingleString(oSettings.IVMax, True)
        txtIVMin.Text = FilterSingleString(oSettings.IVMin, False)
        txtGainUnitMax.Text = FilterSingleString(oSettings.GainUnitMax, True)
        txtGainUnitMin.Text = FilterSingleString(oSettings.GainUnitMin, False)
        txtGainTotalValueMax.Text = FilterSingleString(oSettings.GainTotalValueMax, True)
        txtGainTotalValueMin.Text = FilterSingleString(oSettings.GainTotalValueMin, False)
        txtMarginMax.Text = FilterDoubleString(oSettings.MarginMax, True)
        txtMarginMin.Text = FilterDoubleString(oSettings.MarginMin, False)
        txtPriceMax.Text = FilterSingleString(oSettings.PriceMax, True)
        txtPriceMin.Text = FilterSingleString(oSettings.PriceMin, False)
        txtVolumeMax.Text = FilterSingleString(oSettings.VolumeMax, True)
        txtVolumeMin.Text = FilterSingleString(oSettings.VolumeMin, False)
        chkApplyFilters.Checked = oSettings.ApplyFilters
        ' Each radio pair is set from a single Boolean and its negation, so exactly one button of
        ' the pair ends up checked.
        optSearchAll.Checked = oSettings.RunAllPlans
        optSearchAuto.Checked = Not oSettings.RunAllPlans
        optRiskFixedLoss.Checked = oSettings.RiskFixedLoss
        optRiskPosition.Checked = Not oSettings.RiskFixedLoss
        ' Shown with plain ToString and no sentinel handling, unlike the filter boxes above.
        txtMaxPriceAtExpiration.Text = oSettings.MaxPriceAtExpiration.ToString
        chkCurveLabelsPercent.Checked = oSettings.CurveLabelsPercent
        chkCurveLabelsPoints.Checked = oSettings.CurveLabelsPoints
        chkCurveLabelsTotalGain.Checked = oSettings.CurveLabelsTotalGain
        ' Only Left, Center and Right select a button. Any other value leaves the justify buttons
        ' as they were.
        Select Case oSettings.OptionLabelJustify
            Case Is = CallaRo.IOptionFinderSettings.enuOptionLabelJustify.Left
                optJustifyLeft.Checked = True
            Case Is = CallaRo.IOptionFinderSettings.enuOptionLabelJustify.Center
                optJustifyCenter.Checked = True
            Case Is = CallaRo.IOptionFinderSettings.enuOptionLabelJustify.Right
                optJustifyRight.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' Writes the controls back into oSettings. ValidateInput should have passed first, because the
    ''' CSng and CDbl conversions here and in FilterSingle and FilterDouble throw on text they
    ''' cannot convert.
    ''' </summary>
    Friend Sub GetValues(ByVal oSettings As CallaRo.IOptionFinderSettings)
        ' Formula text is trimmed here, but ValidateInput compares the untrimmed text with the
        ' baseline. A change in surrounding spaces alone therefore still triggers a compile.
        oSettings.PointPrice = txtPointPrice.Text.Trim
        oSettings.PointTime = txtPointTime.Text.Trim
        oSettings.PointLoss = txtPointLoss.Text.Trim
        oSettings.RangePrice1 = txtRangePrice1.Text.Trim
        oSettings.RangePrice2 = txtRangePrice2.Text.Trim
        oSettings.RangeTime1 = txtRangeTime1.Text.Trim
        oSettings.RangeTime2 = txtRangeTime2.Text.Trim
        oSettings.RangeLoss1 = txtRangeLoss1.Text.Trim
        oSettings.RangeLoss2 = txtRangeLoss2.Text.Trim
        oSettings.DoubleRangePrice1 = txtDblPrice1.Text.Trim
        oSettings.DoubleRangePrice2 = txtDblPrice2.Text.Trim
        oSettings.DoubleRangePrice3 = txtDblPrice3.Text.Trim
        oSettings.DoubleRangePrice4 = txtDblPrice4.Text.Trim
        oSettings.DoubleRangeTime1 = txtDblTime1.Text.Trim
        oSettings.DoubleRangeTime2 = txtDblTime2.Text.Trim
        ' Blank boxes become sentinels. For example, an empty txtIVMax gives Single.MaxValue and
        ' an empty txtIVMin gives Single.MinValue, and the next SetValues turns both back into
        ' blanks.
        oSettings.BidAskSpreadMax = FilterSingle(txtBASpreadMax.Text, True)
        oSettings.BidAskSpreadMin = FilterSingle(txtBASpreadMin.Text, False)
        oSettings.BidAskSpreadPercentMax = FilterSingle(txtBASpreadPercentMax.Text, True)
        oSettings.BidAskSpreadPercentMin = FilterSingle(txtBASpreadPercentMin.Text, False)
        oSettings.IVMax = FilterSingle(txtIVMax.Text, True)
        oSettings.IVMin = FilterSingle(txtIVMin.Text, False)
        oSettings.GainUnitMax = FilterSingle(txtGainUnitMax.Text, True)
        oSettings.GainUnitMin = FilterSingle(txtGainUnitMin.Text, False)
        oSettings.GainTotalValueMax = FilterSingle(txtGainTotalValueMax.Text, True)
        oSettings.GainTotalValueMin = FilterSingle(txtGainTotalValueMin.Text, False)
        oSettings.MarginMax = FilterDouble(txtMarginMax.Text, True)
        oSettings.MarginMin = FilterDouble(txtMarginMin.Text, False)
        oSettings.PriceMax = FilterSingle(txtPriceMax.Text, True)
        oSettings.PriceMin = FilterSingle(txtPriceMin.Text, False)
        oSettings.VolumeMax = FilterSingle(txtVolumeMax.Text, True)
        oSettings.VolumeMin = FilterSingle(txtVolumeMin.Text, False)
        oSettings.RiskFixedLoss = optRiskFixedLoss.Checked
        ' A blank box leaves the existing MaxPriceAtExpiration untouched instead of storing a
        ' sentinel.
        If txtMaxPriceAtExpiration.Text.Length > 0 Then oSettings.MaxPriceAtExpiration = CSng(txtMaxPriceAtExpiration.Text)
        oSettings.RunAllPlans = optSearchAll.Checked
        oSettings.CurveLabelsPercent = chkCurveLabelsPercent.Checked
        oSettings.CurveLabelsPoints = chkCurveLabelsPoints.Checked
        oSettings.CurveLabelsTotalGain = chkCurveLabelsTotalGain.Checked

        ' Select Case True takes the first Case whose radio button is checked. If none is checked,
        ' OptionLabelJustify keeps its prior value.
        Select Case True
            Case Is = optJustifyLeft.Checked
                oSettings.OptionLabelJustify = IOptionFinderSettings.enuOptionLabelJustify.Left
            Case Is = optJustifyCenter.Checked
                oSettings.OptionLabelJustify = IOptionFinderSettings.enuOptionLabelJustify.Center
            Case Is = optJustifyRight.Checked
                oSettings.OptionLabelJustify = IOptionFinderSettings.enuOptionLabelJustify.Right
        End Select

        ' TargetType and ApplyFilters are written only in strategy mode, matching SetValues, which
        ' loads TargetType only in that mode. In Option Finder mode the object keeps its values
        ' for both.
        If mbOptionFinder = False Then
            Select Case True
                Case Is = optPoint.Checked
                    oSettings.TargetType = IOptionFinderSettings.enuOptionTargetType.PointPrice
                Case Is = optRange.Checked
                    oSettings.TargetType = IOptionFinderSettings.enuOptionTargetType.Range
                Case Is = optDoubleRange.Checked
                    oSettings.TargetType = IOptionFinderSettings.enuOptionTargetType.DoubleRange
                Case Is = optExpiration.Checked
                    oSettings.TargetType = IOptionFinderSettings.enuOptionTargetType.Expiration
            End Select

            oSettings.ApplyFilters = chkApplyFilters.Checked
        End If
    End Sub

    ''' <summary>
    ''' Turns a stored Double into box text, giving a blank for the sentinel of the requested side.
    ''' Only that side's sentinel is blanked: FilterDoubleString(Double.MinValue, True) returns the
    ''' number's text.
    ''' </summary>
    Private Function FilterDoubleString(dValue As Double, ByVal bMax As Boolean) As String
        If bMax AndAlso dValue.CompareTo(Double.MaxValue) = 0 Then
            Return ""
        ElseIf bMax = False AndAlso dValue.CompareTo(Double.MinValue) = 0 Then
            Return ""
        End If

        Return dValue.ToString
    End Function

    ''' <summary>
    ''' Single version of FilterDoubleString under the same rule.
    ''' FilterSingleString(Single.MaxValue, True) gives "", while
    ''' FilterSingleString(Single.MaxValue, False) gives the number's text.
    ''' </summary>
    Private Function FilterSingleString(fValue As Single, ByVal bMax As Boolean) As String
        If bMax AndAlso fValue.CompareTo(Single.MaxValue) = 0 Then
            Return ""
        ElseIf bMax = False AndAlso fValue.CompareTo(Single.MinValue) = 0 Then
            Return ""
        End If

        Return fValue.ToString
    End Function

    ''' <summary>
    ''' Inverse of FilterDoubleString. Non-empty text is converted with CDbl; blank text becomes
    ''' Double.MaxValue for a maximum or Double.MinValue for a minimum.
    ''' </summary>
    Private Function FilterDouble(sString As String, ByVal bMax As Boolean) As Double
        If sString Is Nothing OrElse sString.Length > 0 Then
            Return CDbl(sString)
        ElseIf bMax Then
            Return Double.MaxValue
        End If
        Return Double.MinValue
    End Function

    ''' <summary>
    ''' Inverse of FilterSingleString. For example, "" with bMax True gives Single.MaxValue, "" with
    ''' bMax False gives Single.MinValue, and "1.5" gives 1.5 on either side.
    ''' </summary>
    Private Function FilterSingle(sString As String, ByVal bMax As Boolean) As Single
        If sString Is Nothing OrElse sString.Length > 0 Then
            Return CSng(sString)
        ElseIf bMax Then
            Return Single.MaxValue
        End If
        Return Single.MinValue
    End Function

    ''' <summary>
    ''' Checks every editable field and stops at the first problem, leaving its message in sError
    ''' for the caller to show. Target formulas are checked first, in the order below, and then the
    ''' numeric filters, which must be blank or parse.
    ''' </summary>
    Private Function ValidateInput(ByRef sError As String) As Boolean
        ' A formula equal to the SetValues baseline counts as already valid and is not compiled.
        ' moSettingsCopy must therefore be set, so SetValues has to run before any validation.
        If moSettingsCopy.PointPrice.CompareTo(txtPointPrice.Text) <> 0 Then
            If ValidateTargetFormula("PointPrice", "Point Target Price", txtPointPrice.Text, sError) = False Then
                Return False
            End If
        End If

        If moSettingsCopy.PointTime.CompareTo(txtPointTime.Text) <> 0 Then
            ' Number - Allow static time to be entered.
            '   User can then right-click on the Point Time field and send the target to dynamic. 
            If IsNumeric(txtPointTime.Text) = False Then
                If ValidateTargetFormula("PointTime", "Point Target Time", txtPointTime.Text, sError) = False Then
                    Return False
                End If
            End If
        End If

        If moSettingsCopy.PointLoss.CompareTo(txtPointLoss.Text) <> 0 Then
            If ValidateTargetFormula("PointLoss", "Point Target Loss", txtPointLoss.Text, sError) = False Then
                Return False
            End If
        End If

        If moSettingsCopy.RangePrice1.CompareTo(txtRangePrice1.Text) <> 0 Then
            If ValidateTargetFormula("RangePrice1", "Range Target Price 1", txtRangePrice1.Text, sError) = False Then
                Return False
            End If
        End If

        If moSettingsCopy.RangePrice2.CompareTo(txtRangePrice2.Text) <> 0 Then
            If ValidateTargetFormula("RangePrice2", "Range Target Price 2", txtRangePrice2.Text, sError) = False Then
                Return False
            End If
        End If

        If moSettingsCopy.RangeTime1.CompareTo(txtRangeTime1.Text) <> 0 Then
            ' Number - Allow static time to be entered.
            '   User can then right-click on the Point Time field and send the target to dynamic. 
            If IsNumeric(txtRangeTime1.Text) = False Then
                If ValidateTargetFormula("RangeTime1", "Range Target Time 1", txtRangeTime1.Text, sError) = False Then
                    Return False
                End If
            End If
        End If

        If moSettingsCopy.RangeTime2.CompareTo(txtRangeTime2.Text) <> 0 Then
            ' Number - Allow static time to be entered.
            '   User can then right-click on the Point Time field and send the target to dynamic. 
            If IsNumeric(txtRangeTime2.Text) = False Then
                If ValidateTargetFormula("RangeTime2", "Range Target Time 2", txtRangeTime2.Text, sError) = False Then
                    Return False
                End If
            End If
        End If

        If moSettingsCopy.RangeLoss1.CompareTo(txtRangeLoss1.Text) <> 0 Then
            If ValidateTargetFormula("RangeLoss1", "Range Target Loss 1", txtRangeLoss1.Text, sError) = False Then
                Return False
            End If
        End If

        If moSettingsCopy.RangeLoss2.CompareTo(txtRangeLoss2.Text) <> 0 Then
            If ValidateTargetFormula("RangeLoss2", "Range Target Loss 2", txtRangeLoss2.Text, sError) = False Then
                Return False
            End If
        End If

        If moSettingsCopy.DoubleRangePrice1.CompareTo(txtDblPrice1.Text) <> 0 Then
            If ValidateTargetFormula("DoubleRangePrice1", "Double Range Target Price 1", txtDblPrice1.Text, sError) = False Then
                Return False
            End If
        End If

        If moSettingsCopy.DoubleRangePrice2.CompareTo(txtDblPrice2.Text) <> 0 Then
            If ValidateTargetFormula("DoubleRangePrice2", "Double Range Target Price 2", txtDblPrice2.Text, sError) = False Then
                Return False
            End If
        End If

        If moSettingsCopy.DoubleRangePrice3.CompareTo(txtDblPrice3.Text) <> 0 Then
            If ValidateTargetFormula("DoubleRangePrice3", "Double Target Price 3", txtDblPrice3.Text, sError) = False Then
                Return False
            End If
        End If

        If moSettingsCopy.DoubleRangePrice4.CompareTo(txtDblPrice4.Text) <> 0 Then
            If ValidateTargetFormula("DoubleRangePrice4", "Double Range Target Price 4", txtDblPrice4.Text, sError) = False Then
                Return False
            End If
        End If

        If moSettingsCopy.DoubleRangeTime1.CompareTo(txtDblTime1.Text) <> 0 Then
            ' Number - Allow static time to be entered.
            '   User can then right-click on the Point Time field and send the target to dynamic. 
            If IsNumeric(txtDblTime1.Text) = False Then
                If ValidateTargetFormula("DoubleRangeTime1", "Double Range Target Time 1", txtDblTime1.Text, sError) = False Then
                    Return False
                End If
            End If
        End If

        If moSettingsCopy.DoubleRangeTime2.CompareTo(txtDblTime2.Text) <> 0 Then
            ' Number - Allow static time to be entered.
            '   User can then right-click on the Point Time field and send the target to dynamic. 
            If IsNumeric(txtDblTime2.Text) = False Then
                If ValidateTargetFormula("DoubleRangeTime2", "Double Range Target Time 2", txtDblTime2.Text, sError) = False Then
                    Return False
                End If
            End If
        End If


        ' These variables only receive TryParse output. The parsed values are discarded, because
        ' GetValues converts the text again.
        Dim nValue As Integer
        Dim dValue As Double
        Dim fValue As Single

        ' Blank filter boxes are allowed and are later stored as sentinels. Non-blank text must
        ' parse as Single, so "0.25" passes and "abc" fails.
        If txtBASpreadMax.Text.Length > 0 Then
            If Single.TryParse(txtBASpreadMax.Text, fValue) = False Then
                sError = TL("The Bid\Ask Spread Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If

        End If

        If txtBASpreadPercentMin.Text.Length > 0 Then
            If Single.TryParse(txtBASpreadPercentMin.Text, fValue) = False Then
                sError = TL("The Bid\Ask Spread Percent Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtBASpreadPercentMax.Text.Length > 0 Then
            If Single.TryParse(txtBASpreadPercentMax.Text, fValue) = False Then
                sError = TL("The Bid\Ask Spread Percent Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If


        If txtBASpreadMin.Text.Length > 0 Then
            If Single.TryParse(txtBASpreadMin.Text, fValue) = False Then
                sError = TL("The Bid\Ask Spread Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtIVMax.Text.Length > 0 Then
            If Single.TryParse(txtIVMax.Text, fValue) = False Then
                sError = TL("The Implied Volitility Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtIVMin.Text.Length > 0 Then
            If Single.TryParse(txtIVMin.Text, fValue) = False Then
                sError = TL("The Implied Volitility Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtGainUnitMax.Text.Length > 0 Then
            If Single.TryParse(txtGainUnitMax.Text, fValue) = False Then
                sError = TL("The Gain Unit Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtGainUnitMin.Text.Length > 0 Then
            If Single.TryParse(txtGainUnitMin.Text, fValue) = False Then
                sError = TL("The Gain Unit Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtGainTotalValueMax.Text.Length > 0 Then
            If Single.TryParse(txtGainTotalValueMax.Text, fValue) = False Then
                sError = TL("The Gain\Total Value Maximum is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtGainTotalValueMin.Text.Length > 0 Then
            If Single.TryParse(txtGainTotalValueMin.Text, fValue) = False Then
                sError = TL("The Gain\Total Value Minimum is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        ' Margin is checked as a Double, matching the Double used for it by FilterDouble in
        ' GetValues.
        If txtMarginMax.Text.Length > 0 Then
            If Double.TryParse(txtMarginMax.Text, dValue) = False Then
                sError = TL("The Margin Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtMarginMin.Text.Length > 0 Then
            If Double.TryParse(txtMarginMin.Text, dValue) = False Then
                sError = TL("The Margin Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtPriceMax.Text.Length > 0 Then
            If Single.TryParse(txtPriceMax.Text, fValue) = False Then
                sError = TL("The Price Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtPriceMin.Text.Length > 0 Then
            If Single.TryParse(txtPriceMin.Text, fValue) = False Then
                sError = TL("The Price Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtVolumeMax.Text.Length > 0 Then
            ' Volume must parse as an Integer even though GetValues stores it through
            ' FilterSingle, so "100.5" is rejected here.
            If Integer.TryParse(txtVolumeMax.Text, nValue) = False Then
                sError = TL("The Volume Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtVolumeMin.Text.Length > 0 Then
            If Integer.TryParse(txtVolumeMin.Text, nValue) = False Then
                sError = TL("The Volume Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        If txtMaxPriceAtExpiration.Text.Length > 0 Then
            ' Doesn't need to minimum as we use a MinBPS of 2.  
            If Single.TryParse(txtMaxPriceAtExpiration.Text, fValue) = False Then
                sError = TL("The Maximum Price at Expiration is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        ' Reached only when every field passed, and sError is then left as the caller passed it.
        Return True
    End Function

    ''' <summary>
    ''' Checks one target formula by compiling it as a script. sVBAName names the script and
    ''' sFullName appears in the error message. The formula becomes the body "Return " &amp;
    ''' sFormula, so "Close * 2" is saved as "Return Close * 2". Any earlier script with the same
    ''' name is deleted first, so the compile sees only the new text.
    ''' </summary>
    Private Function ValidateTargetFormula(ByVal sVBAName As String, sFullName As String, sFormula As String, ByRef sError As String) As Boolean
        Dim sListName As String = "OptionTargets"
        Dim sFileName As String
        Dim sFailedFiles As String = Nothing

        ' Option Finder mode saves into the fixed OptionTargets list as an option-target script
        ' and compiles the OptionFinder project.
        If mbOptionFinder Then
            CIDE.DeleteScript(sVBAName, enumVBAScriptType.enuOptionTarget, sListName)
            sFileName = CIDE.SaveScript(enumVBAScriptType.enuOptionTarget, sListName, sVBAName, "Return " & sFormula, True)
            CIDE.GetInstance.Compile(enuVBACompileProject.OptionFinder, sListName, False, False, False, False, Date.MinValue, sFailedFiles)
        Else
            ' Strategy mode uses the project name as the list and saves the formula as a
            ' buy-to-close target script.
            sListName = msProject
            ' With mbStrategyEdit set, nothing is saved or compiled. sFailedFiles then stays
            ' Nothing and the method returns True.
            If mbStrategyEdit Then
            Else
                CIDE.DeleteScript(sVBAName, enumVBAScriptType.BuyToCloseTargetFormula, sListName)
                sFileName = CIDE.SaveScript(enumVBAScriptType.BuyToCloseTargetFormula, sListName, sVBAName, "Return " & sFormula, True)
                CIDE.GetInstance.Compile(enuVBACompileProject.enuCompileOptionTargets, sListName, False, False, False, False, Date.MinValue, sFailedFiles)
            End If
        End If

        ' Compile errors...?
        If sFailedFiles Is Nothing = False AndAlso sFailedFiles.Trim.Length > 0 Then
            ' Failing scripts are deleted from the list and script type chosen by the same mode
            ' test used when saving. Their messages become one string, which is passed to TL with
            ' a line break on each side, together with a template holding %1.
            Dim oBadScripts() As CIDE.VBAErrorMsg
            oBadScripts = CIDE.GetFailedFileVBAErrorMsg(sFailedFiles)

            If mbOptionFinder Then
                CALMEVIA.CIDE.DeleteFailedScripts(oBadScripts, enumVBAScriptType.enuOptionTarget, sListName)
            Else
                CALMEVIA.CIDE.DeleteFailedScripts(oBadScripts, enumVBAScriptType.BuyToCloseTargetFormula, sListName)
            End If
            Dim sErrorString As String = CALMEVIA.CIDE.ConvertErrorMsgIntoString(oBadScripts, False, True, "Option Finder Targets")
            sError = TL("The " & sFullName & " has compiling errors: %1", vbCrLf & sErrorString & vbCrLf)
            Return False
        Else
            ' No failed files means the formula compiled, and the saved script stays in its list.
            Return True
        End If
    End Function
End Class
