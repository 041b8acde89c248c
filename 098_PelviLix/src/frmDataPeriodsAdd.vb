' Dialog for choosing one chart period along with a bar count and a vote flag. The period can be
' time-based, tick, or derived from a base timeframe (range, volume, Renko, point and figure,
' price break, Heikin-Ashi). Callers run Initialize first with the existing periods, which fills
' the base-timeframe list and the unit combos and checks a default option. GetPeriod then shows
' the form modally and, on OK, writes the choice into the caller's CPeriod. Option handlers
' rebuild the base list and call UpdateUI to enable the matching inputs and preset the bar count,
' while the OK button runs ValidData and keeps the form open until the checked option's fields
' pass. The fields mbRT, mbStrategyWizard and maoPeriods carry the initialization settings into
' these handlers.
Imports CallaRo

<Microsoft.VisualBasic.ComClass("2C0D3ECC-DB43-4982-B8FB-8F3FB830F433", "7FD09620-798C-4641-BEDE-ECBDAF68255F", "490D7D47-876E-457C-8595-4717FAA50CF3")> _
Partial Public Class frmDataPeriodsAdd
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' True when tick-level inputs apply. InitializeEx and GetPeriod set it from the end-of-day
    ''' flag, and a real-time profile forces it True. The derived-type handlers only ever set it to
    ''' True. Its value decides whether a tick entry is offered in the base-timeframe combo.
    ''' </summary>
    Private mbRT As Boolean
    ''' <summary>
    ''' Set once by InitializeEx. When True, the vote box is hidden and the bar count stays at 5000,
    ''' because UpdateUI and the base-combo handler skip their presets in this mode.
    ''' </summary>
    Private mbStrategyWizard As Boolean
    ''' <summary>
    ''' Array reference kept from Initialize and reused every time a derived-type option changes, so
    ''' the base-timeframe combo can be rebuilt from it. It must be set before those handlers fire.
    ''' </summary>
    Private maoPeriods() As CPeriod

    ''' <summary>
    ''' Must run before GetPeriod. Each call adds items to the unit combos, so calling it once per
    ''' form instance keeps those lists free of duplicates.
    ''' </summary>
    Public Sub Initialize(ByVal bEODData As Boolean, ByVal bStrategyWizard As Boolean, ByRef aoAllPeriods() As CPeriod)
        InitializeEx(bEODData, bStrategyWizard, aoAllPeriods)
    End Sub

    Private Sub InitializeEx(ByVal bEODData As Boolean, ByVal bStrategyWizard As Boolean, ByRef aoAllPeriods() As CPeriod)
        ' End-of-day data means not real-time, but a real-time profile on the next line overrides
        ' this.
        mbRT = Not bEODData
        mbStrategyWizard = bStrategyWizard
        If goProfile IsNot Nothing AndAlso goProfile.ProfileMode = enuProfileMode.RealTime Then mbRT = True
        maoPeriods = aoAllPeriods
        ' The base combo is filled first, without a tick entry. If no period is both time-based
        ' and non-calculated, the combo stays empty and the range, Renko, volume, price break and
        ' point-and-figure options are disabled. This matters because their code reads
        ' BaseTimeframe, which needs a selected entry.
        InitializeBasePeriodCombo(aoAllPeriods, False)
        If cmbBasedOnTimeframe.Items.Count = 0 Then
            optRangeBar.Enabled = False
            optRenko.Enabled = False
            optVolumeBased.Enabled = False
            optPriceBreak.Enabled = False
            optPointAndFigure.Enabled = False
        End If

        ' Each initializer ends by selecting index 0, which is ATR (Avg Vol for volume). That
        ' raises the unit handler, which enables the matching ATR-period box.
        InitializeParamTypeCombo(cmbRenkoParamType)
        InitializeParamTypeCombo(cmbRangeParamType)
        InitializeParamTypeCombo(cmbPointAndFigureParamType)
        InitializeParamTypeVolumeCombo(cmbVolumeBasedParamType)
        ' The update-on choice is only shown for real-time data.
        lblUpdateOn.Visible = mbRT
        optUpdateOnTicks.Visible = mbRT
        optUpdateOnFullBars.Visible = mbRT
        ' Checking a default option raises its CheckedChanged handler. That handler runs UpdateUI,
        ' which enables the matching compression box and presets the bar count.
        If mbRT Then
            optMinute.Checked = True
        Else
            optDaily.Checked = True
        End If

        chkVote.Visible = Not mbStrategyWizard
        ' Wizard mode uses a fixed 5000. The integer becomes text by implicit conversion, and
        ' later presets leave it alone because they test mbStrategyWizard.
        If mbStrategyWizard Then txtNumBars.Text = 5000
        ' In OTXpress mode the bar count is hidden and minute and tick periods cannot be picked or
        ' edited.
        If goGlobals.OTXpress Then
            txtNumBars.Visible = False
            lblNumBars.Visible = False
            optMinute.Enabled = False
            lblMinutes.Enabled = False
            txtMinCompression.Enabled = False
            optTicks.Enabled = False
            lblNumTicks.Enabled = False
            txtNumTicks.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Shows the form modally and, on OK, fills oPeriod from the checked option and returns the bar
    ''' count and vote flag through the ByRef arguments. On any other dialog result it returns False
    ''' and leaves oPeriod, nNumBars and bVote untouched.
    ''' </summary>
    Public Function GetPeriod(ByVal oPeriod As CPeriod, ByVal bEODData As Boolean, ByRef nNumBars As Integer, ByRef bVote As Boolean) As Boolean
        Dim bRet As Boolean
        ' Real-time mode is recomputed because bEODData here may differ from the value given to
        ' Initialize. For end-of-day data the minute and tick inputs are hidden.
        mbRT = Not bEODData
        If goProfile IsNot Nothing AndAlso goProfile.ProfileMode = enuProfileMode.RealTime Then mbRT = True
        lblMinutes.Visible = mbRT
        optMinute.Visible = mbRT
        txtMinCompression.Visible = mbRT
        optTicks.Visible = mbRT
        txtNumTicks.Visible = mbRT
        lblNumTicks.Visible = mbRT
        ' Restores the saved position before showing, falling back to (100,100) at the current
        ' size. The position is saved again after the dialog closes, whichever way it closed.
        goGlobals.goIni.RestoreFormPosition(Me, New Point(100, 100), Me.Size)
        ' Only cmdOK sets OK, and only after ValidData passes, so the conversions below work on
        ' text that has already been checked.
        bRet = (ShowDialog() = DialogResult.OK)
        goGlobals.goIni.SaveFormPosition(Me)

        If Not bRet Then
            Return False
        Else

            ' Select Case True takes the first checked option. Time-based types pass the same
            ' periodicity and compression as both target and base: Daily with "3" gives
            ' DAILY,3,DAILY,3. Monthly always uses compression 1.
            Select Case True
                Case optDaily.Checked
                    oPeriod.Initialize(enuPeriodicity.DAILY, CShort(txtDayCompression.Text), enuPeriodicity.DAILY, CShort(txtDayCompression.Text))
                Case optWeekly.Checked
                    oPeriod.Initialize(enuPeriodicity.WEEKLY, CShort(txtWeekCompression.Text), enuPeriodicity.WEEKLY, CShort(txtWeekCompression.Text))
                Case optMonthly.Checked
                    oPeriod.Initialize(enuPeriodicity.MONTHLY, 1, enuPeriodicity.MONTHLY, 1)
                Case optMinute.Checked
                    oPeriod.Initialize(enuPeriodicity.MINUTELY, CShort(txtMinCompression.Text), enuPeriodicity.MINUTELY, CShort(txtMinCompression.Text))
                Case optPriceBreak.Checked
                    ' Price break and Heikin-Ashi take no size parameter. Their compression is
                    ' coded from the selected base timeframe's periodicity and compression, and
                    ' that timeframe is also passed as the base.
                    oPeriod.Initialize(enuPeriodicity.PRICEBREAK, CPeriod.CodeCompression(Me.BaseTimeframe.Periodicity, Me.BaseTimeframe.Compression), Me.BaseTimeframe.Periodicity, Me.BaseTimeframe.Compression)
                Case optHeikinAshi.Checked
                    oPeriod.Initialize(enuPeriodicity.HEIKINASHI, CPeriod.CodeCompression(Me.BaseTimeframe.Periodicity, Me.BaseTimeframe.Compression), Me.BaseTimeframe.Periodicity, Me.BaseTimeframe.Compression)
                Case optTicks.Checked
                    ' A tick period stores the tick count as its compression and uses a one-minute
                    ' base, the same pairing as the tick entry that InitializeBasePeriodCombo
                    ' adds.
                    oPeriod.Initialize(enuPeriodicity.TICK, CShort(txtNumTicks.Text), enuPeriodicity.MINUTELY, 1)
                Case optRangeBar.Checked
                    ' Derived types code their compression from the unit combo and the size text.
                    ' The fifth argument is the parameter string from GetParamTypeParameters,
                    ' which also carries the ATR period count and the update-on-ticks choice.
                    oPeriod.Initialize(enuPeriodicity.RANGEBAR, Me.CodeCompression(cmbRangeParamType, txtParamRange.Text), Me.BaseTimeframe.Periodicity, Me.BaseTimeframe.Compression, GetParamTypeParameters(txtParamRange, cmbRangeParamType, txtRangeATRPeriods, Nothing, optUpdateOnTicks))
                Case optVolumeBased.Checked
                    ' Passing True makes the Shares unit code as compression 1 instead of coding
                    ' the share count.
                    oPeriod.Initialize(enuPeriodicity.VOLUMEBASED, Me.CodeCompression(cmbVolumeBasedParamType, txtParamVolumeBased.Text, True), Me.BaseTimeframe.Periodicity, Me.BaseTimeframe.Compression, GetParamTypeParameters(txtParamVolumeBased, cmbVolumeBasedParamType, txtVolumeBasedPeriods, Nothing, optUpdateOnTicks))
                Case optRenko.Checked
                    oPeriod.Initialize(enuPeriodicity.RENKO, Me.CodeCompression(cmbRenkoParamType, txtParamRenko.Text), Me.BaseTimeframe.Periodicity, Me.BaseTimeframe.Compression, GetParamTypeParameters(txtParamRenko, cmbRenkoParamType, txtRenkoATRPeriods, Nothing, optUpdateOnTicks))
                Case optPointAndFigure.Checked
                    ' Point and figure is the only type that sends a fourth value, the reversal
                    ' box count.
                    oPeriod.Initialize(enuPeriodicity.POINTANDFIGURE, Me.CodeCompression(cmbPointAndFigureParamType, txtParamPointAndFigure.Text), Me.BaseTimeframe.Periodicity, Me.BaseTimeframe.Compression, GetParamTypeParameters(txtParamPointAndFigure, cmbPointAndFigureParamType, txtPointAndFigureATRPeriods, txtReversalBoxes, optUpdateOnTicks))
                Case Else
                    ' Reached only when no option is checked. ValidData rejects that case before
                    ' OK can be set.
                    Throw New ApplicationException("Timeframe not yet supported")
            End Select

            ' CInt rounds a fractional count, for example "250.6" becomes 251.
            nNumBars = CInt(txtNumBars.Text)
            bVote = chkVote.Checked
            Return True
        End If
    End Function

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' Leaves the form open when validation fails. The failing check has already shown its own
        ' message.
        If Not ValidData() Then Exit Sub

        ' GetPeriod tests this DialogResult value after ShowDialog returns.
        DialogResult = System.Windows.Forms.DialogResult.OK

        Hide()

    End Sub
    ''' <summary>
    ''' CheckedChanged also fires for the button being unchecked. Each option handler therefore
    ''' calls UpdateUI only for the newly checked one.
    ''' </summary>
    Private Sub optDaily_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDaily.CheckedChanged
        If optDaily.Checked Then UpdateUI(enuPeriodicity.DAILY)
    End Sub
    Private Sub optWeekly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optWeekly.CheckedChanged
        If optWeekly.Checked Then UpdateUI(enuPeriodicity.WEEKLY)
    End Sub
    Private Sub optMonthly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMonthly.CheckedChanged
        If optMonthly.Checked Then UpdateUI(enuPeriodicity.MONTHLY)
    End Sub

    Private Sub optMinute_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMinute.CheckedChanged
        If optMinute.Checked Then UpdateUI(enuPeriodicity.MINUTELY)
    End Sub

    Private Sub optPriceBreak_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPriceBreak.CheckedChanged
        ' Rebuilds the base combo without a tick entry, so price break can only be based on a
        ' non-tick period. This runs on both check and uncheck.
        Me.InitializeBasePeriodCombo(maoPeriods, False)
        If optPriceBreak.Checked Then UpdateUI(enuPeriodicity.PRICEBREAK)
    End Sub

    ''' <summary>
    ''' Handles changes to both range bar and point and figure. The profile test can only turn mbRT
    ''' on, and when mbRT is True the base combo gets a tick entry first. UpdateUI runs here only
    ''' when range bars are checked.
    ''' </summary>
    Private Sub optRangeBar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optRangeBar.CheckedChanged, optPointAndFigure.CheckedChanged
        If goProfile IsNot Nothing AndAlso goProfile.ProfileMode = enuProfileMode.RealTime Then mbRT = True
        InitializeBasePeriodCombo(maoPeriods, mbRT)
        If optRangeBar.Checked Then UpdateUI(enuPeriodicity.RANGEBAR)
    End Sub
    ''' <summary>
    ''' Same pattern for volume-based bars: a tick base is offered when mbRT is True.
    ''' </summary>
    Private Sub optVolumeBased_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optVolumeBased.CheckedChanged
        If goProfile IsNot Nothing AndAlso goProfile.ProfileMode = enuProfileMode.RealTime Then mbRT = True
        InitializeBasePeriodCombo(maoPeriods, mbRT)
        If optVolumeBased.Checked Then UpdateUI(enuPeriodicity.VOLUMEBASED)
    End Sub
    ''' <summary>
    ''' Same pattern for Renko: a tick base is offered when mbRT is True.
    ''' </summary>
    Private Sub optRenko_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optRenko.CheckedChanged
        If goProfile IsNot Nothing AndAlso goProfile.ProfileMode = enuProfileMode.RealTime Then mbRT = True
        InitializeBasePeriodCombo(maoPeriods, mbRT)
        If optRenko.Checked Then UpdateUI(enuPeriodicity.RENKO)
    End Sub
    Private Sub optHeikinAshi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optHeikinAshi.CheckedChanged
        ' Heikin-Ashi, like price break, is always offered only non-tick bases.
        InitializeBasePeriodCombo(maoPeriods, False)
        If optHeikinAshi.Checked Then UpdateUI(enuPeriodicity.HEIKINASHI)
    End Sub
    ''' <summary>
    ''' A point-and-figure change also reaches optRangeBar_CheckedChanged, so the base combo is
    ''' rebuilt there as well as here. UpdateUI for point and figure runs from this handler.
    ''' </summary>
    Private Sub optPointAndFigure_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPointAndFigure.CheckedChanged
        If goProfile IsNot Nothing AndAlso goProfile.ProfileMode = enuProfileMode.RealTime Then mbRT = True
        InitializeBasePeriodCombo(maoPeriods, mbRT)
        If optPointAndFigure.Checked Then UpdateUI(enuPeriodicity.POINTANDFIGURE)
    End Sub

    Private Sub optTicks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTicks.CheckedChanged
        If optTicks.Checked Then UpdateUI(enuPeriodicity.TICK)
    End Sub
    ''' <summary>
    ''' Runs whenever InitializeBasePeriodCombo or the user changes the selection. Outside wizard
    ''' mode the bar count resets to the new base's MinRecs. When the checked derived type uses the
    ''' Pts unit, its size is reset to a default that depends on whether the base is intraday.
    ''' </summary>
    Private Sub cmbBasedOnTimeframe_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBasedOnTimeframe.SelectedIndexChanged
        If Not mbStrategyWizard Then txtNumBars.Text = BaseTimeframe.MinRecs.ToString ' Gives a valid entry
        ' AndAlso ensures the unit combo's SelectedIndex is read only when that option is checked.
        ' TIIf receives the intraday test with 0.1 and 1 as the two choices.
        If optPointAndFigure.Checked AndAlso CInt(DirectCast(cmbPointAndFigureParamType.Items(cmbPointAndFigureParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.Pts Then
            txtParamPointAndFigure.Text = TIIf(CPeriod.IsIntradayPeriodicity(Me.BaseTimeframe.Periodicity), Format(0.1, ""), Format(1, ""))
        ElseIf optRangeBar.Checked AndAlso CInt(DirectCast(cmbRangeParamType.Items(cmbRangeParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.Pts Then
            txtParamRange.Text = TIIf(CPeriod.IsIntradayPeriodicity(Me.BaseTimeframe.Periodicity), Format(0.1, ""), Format(1, ""))
        ElseIf optRenko.Checked AndAlso CInt(DirectCast(cmbRenkoParamType.Items(cmbRenkoParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.Pts Then
            txtParamRenko.Text = TIIf(CPeriod.IsIntradayPeriodicity(Me.BaseTimeframe.Periodicity), Format(0.1, ""), Format(1, ""))
        ElseIf optVolumeBased.Checked AndAlso CInt(DirectCast(cmbVolumeBasedParamType.Items(cmbVolumeBasedParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.Pts Then
            ' For volume, TIIf is given 10000 and 1000000 shares as the intraday and non-intraday
            ' choices.
            txtParamVolumeBased.Text = TIIf(CPeriod.IsIntradayPeriodicity(Me.BaseTimeframe.Periodicity), Format(10000, ""), Format(1000000, ""))
        End If
    End Sub
    ''' <summary>
    ''' Choosing the ATR unit enables the period box and gives it txtDayCompression's back color.
    ''' Choosing Pts presets the size from the base timeframe and leaves the period box as it was.
    ''' Any other unit (Percent) disables the box and paints it with the form's color.
    ''' </summary>
    Private Sub cmbRenkoParamType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRenkoParamType.SelectedIndexChanged
        If CInt(DirectCast(cmbRenkoParamType.Items(cmbRenkoParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.ATR Then
            lblRenkoPeriods.Enabled = True
            txtRenkoATRPeriods.Enabled = True
            txtRenkoATRPeriods.BackColor = txtDayCompression.BackColor
        ElseIf CInt(DirectCast(cmbRenkoParamType.Items(cmbRenkoParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.Pts Then
            ' This branch reads BaseTimeframe, so it needs a selected base entry.
            txtParamRenko.Text = TIIf(CPeriod.IsIntradayPeriodicity(Me.BaseTimeframe.Periodicity), Format(0.1, ""), Format(1, ""))
        Else
            lblRenkoPeriods.Enabled = False
            txtRenkoATRPeriods.Enabled = False
            txtRenkoATRPeriods.BackColor = Me.BackColor
        End If
    End Sub
    ''' <summary>
    ''' Same three-way unit rule as Renko, applied to the point-and-figure inputs.
    ''' </summary>
    Private Sub cmbPointAndFigureParamType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPointAndFigureParamType.SelectedIndexChanged
        If CInt(DirectCast(cmbPointAndFigureParamType.Items(cmbPointAndFigureParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.ATR Then
            lblPointAndFigurePeriods.Enabled = True
            txtPointAndFigureATRPeriods.Enabled = True
            txtPointAndFigureATRPeriods.BackColor = txtDayCompression.BackColor
        ElseIf CInt(DirectCast(cmbPointAndFigureParamType.Items(cmbPointAndFigureParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.Pts Then
            txtParamPointAndFigure.Text = TIIf(CPeriod.IsIntradayPeriodicity(Me.BaseTimeframe.Periodicity), Format(0.1, ""), Format(1, ""))
        Else
            lblPointAndFigurePeriods.Enabled = False
            txtPointAndFigureATRPeriods.Enabled = False
            txtPointAndFigureATRPeriods.BackColor = Me.BackColor
        End If
    End Sub
    ''' <summary>
    ''' Same three-way unit rule, applied to the range-bar inputs.
    ''' </summary>
    Private Sub cmbRangeParamType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRangeParamType.SelectedIndexChanged

        If CInt(DirectCast(cmbRangeParamType.Items(cmbRangeParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.ATR Then
            lblRangePeriods.Enabled = True
            txtRangeATRPeriods.Enabled = True
            txtRangeATRPeriods.BackColor = txtDayCompression.BackColor
        ElseIf CInt(DirectCast(cmbRangeParamType.Items(cmbRangeParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.Pts Then
            txtParamRange.Text = TIIf(CPeriod.IsIntradayPeriodicity(Me.BaseTimeframe.Periodicity), Format(0.1, ""), Format(1, ""))
        Else
            lblRangePeriods.Enabled = False
            txtRangeATRPeriods.Enabled = False
            txtRangeATRPeriods.BackColor = Me.BackColor
        End If
    End Sub
    ''' <summary>
    ''' For volume, the ATR code is captioned Avg Vol and the Pts code is captioned Shares. Choosing
    ''' Shares presets 10000 for an intraday base and 1000000 otherwise.
    ''' </summary>
    Private Sub cmbVolumeBasedParamType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbVolumeBasedParamType.SelectedIndexChanged
        If CInt(DirectCast(cmbVolumeBasedParamType.Items(cmbVolumeBasedParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.ATR Then
            lblVolumeBasedPeriods.Enabled = True
            txtVolumeBasedPeriods.Enabled = True
            txtVolumeBasedPeriods.BackColor = txtDayCompression.BackColor
        ElseIf CInt(DirectCast(cmbVolumeBasedParamType.Items(cmbVolumeBasedParamType.SelectedIndex), ListItem).oData) = enuPriceUnit.Pts Then
            txtParamVolumeBased.Text = TIIf(CPeriod.IsIntradayPeriodicity(Me.BaseTimeframe.Periodicity), Format(10000, ""), Format(1000000, ""))
        Else
            lblVolumeBasedPeriods.Enabled = False
            txtVolumeBasedPeriods.Enabled = False
            txtVolumeBasedPeriods.BackColor = Me.BackColor
        End If
    End Sub
    ''' <summary>
    ''' Shared Leave handler for the four size boxes that cuts a numeric entry down to a multiple of
    ''' 0.1. Rounding the quotient to two decimals before Floor absorbs binary error: 0.3/0.1 is
    ''' 2.9999999999999996, which rounds to 3, so the result stays 0.3 instead of 0.2. A real excess
    ''' is dropped: 2.37 gives 23.7, floors to 23, and ends near 2.3. An entry of 0.05 becomes 0,
    ''' which ValidData then rejects.
    ''' </summary>
    Private Sub txtParamRange_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParamRange.Leave, txtParamVolumeBased.Leave, txtParamRenko.Leave, txtParamPointAndFigure.Leave
        If IsNumeric(CType(sender, TextBox).Text) Then
            Dim fValue As Double = CDbl(CType(sender, TextBox).Text)
            CType(sender, TextBox).Text = Format(Math.Floor(Math.Round(fValue / 0.1, 2)) * 0.1, "")
        End If
    End Sub
    ''' <summary>
    ''' Enables only the compression box matching the periodicity, relabels and presets the bar
    ''' count, and enables the base and update-on controls according to the periodicity.
    ''' </summary>
    Private Sub UpdateUI(ByVal nPeriodicity As enuPeriodicity)

        txtMinCompression.Enabled = (nPeriodicity = enuPeriodicity.MINUTELY)
        lblMinutes.Enabled = txtMinCompression.Enabled
        txtDayCompression.Enabled = (nPeriodicity = enuPeriodicity.DAILY)
        lblDays.Enabled = txtDayCompression.Enabled
        txtWeekCompression.Enabled = (nPeriodicity = enuPeriodicity.WEEKLY)
        lblWeeks.Enabled = txtWeekCompression.Enabled

        ' Only the minute box switches between white and the form color; the day and week boxes
        ' keep their colors.
        If nPeriodicity = enuPeriodicity.MINUTELY Then
            txtMinCompression.BackColor = Color.White
        Else
            txtMinCompression.BackColor = Me.BackColor
        End If

        lblNumBars.Enabled = True

        chkVote.Enabled = True

        ' For calculated periodicities the count is labelled a maximum rather than a number to
        ' load.
        If CPeriod.IsCalculated(nPeriodicity) Then
            lblNumBars.Text = CallaRo.modLocalize.TL("Maximum number of bars:")
        Else
            lblNumBars.Text = CallaRo.modLocalize.TL("Number of bars to load:")
        End If

        ' The fixed presets are skipped in wizard mode so the 5000 set by InitializeEx stays in
        ' place.
        If Not mbStrategyWizard Then
            Select Case nPeriodicity
                Case enuPeriodicity.DAILY
                    txtNumBars.Text = "250"
                Case enuPeriodicity.WEEKLY
                    txtNumBars.Text = "50"
                Case enuPeriodicity.MONTHLY
                    txtNumBars.Text = "15"
                Case enuPeriodicity.MINUTELY
                    txtNumBars.Text = "500"
                Case enuPeriodicity.RANGEBAR, enuPeriodicity.VOLUMEBASED, enuPeriodicity.RENKO, enuPeriodicity.PRICEBREAK, enuPeriodicity.POINTANDFIGURE, enuPeriodicity.KAGI, enuPeriodicity.HEIKINASHI
                    ' Derived types default to the base period's MinRecs, which reads
                    ' BaseTimeframe and so needs a selected base entry.
                    txtNumBars.Text = BaseTimeframe.MinRecs.ToString
                Case enuPeriodicity.TICK
                    txtNumBars.Text = "500"

            End Select
        End If
        ' The base combo is usable only for calculated periodicities. The update-on choice also
        ' excludes price break and Heikin-Ashi: Renko enables both controls, while price break
        ' enables only the base.
        lblBasedOn.Enabled = CPeriod.IsCalculated(nPeriodicity)
        cmbBasedOnTimeframe.Enabled = lblBasedOn.Enabled

        lblUpdateOn.Enabled = ((nPeriodicity <> enuPeriodicity.PRICEBREAK) AndAlso (nPeriodicity <> enuPeriodicity.HEIKINASHI) AndAlso lblBasedOn.Enabled)
        optUpdateOnTicks.Enabled = lblUpdateOn.Enabled
        optUpdateOnFullBars.Enabled = lblUpdateOn.Enabled
    End Sub

    ''' <summary>
    ''' Checks the checked option's inputs in a fixed order and stops at the first failure with a
    ''' message. It then builds a temporary CPeriod so the bar count can be checked against
    ''' CUtility.ValidateNumBars. Returns True only when every check for that option passes.
    ''' </summary>
    Private Function ValidData() As Boolean
        Dim oPeriod As New CPeriod
        Dim nNumBars As Integer
        Dim nMaxBars As Integer
        Dim nCompression As Short

        ' Requiring a checked option keeps GetPeriod out of its Case Else.
        If Not optMonthly.Checked AndAlso Not optWeekly.Checked AndAlso Not optDaily.Checked AndAlso Not optMinute.Checked AndAlso Not optTicks.Checked AndAlso Not optPriceBreak.Checked AndAlso Not optRangeBar.Checked AndAlso Not optRenko.Checked AndAlso Not optVolumeBased.Checked AndAlso Not optPointAndFigure.Checked AndAlso Not optHeikinAshi.Checked Then
            MsgBox(CallaRo.modLocalize.TL("Please select a type of period to add"), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
            Return False
        End If
        If optMinute.Checked Then
            If Not IsNumeric(txtMinCompression.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid compression. Please enter a numeric value for the compression.", txtMinCompression.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            ' IsNumeric accepts text such as "1.5", which CShort rounds to 2. A value beyond the
            ' Short range makes CShort throw an overflow exception before the range test runs.
            nCompression = CShort(txtMinCompression.Text)
            ' Minute, day and week compressions are accepted from 1 to 1000 inclusive.
            If nCompression < 1 Or nCompression > 1000 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid compression. Please enter a number between 1 and 999.", txtMinCompression.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
        ElseIf optDaily.Checked Then
            If Not IsNumeric(txtDayCompression.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid compression. Please enter a numeric value for the compression.", txtDayCompression.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            nCompression = CShort(txtDayCompression.Text)
            If nCompression < 1 Or nCompression > 1000 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid compression. Please enter a number between 1 and 100.", txtDayCompression.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
        ElseIf optWeekly.Checked Then
            If Not IsNumeric(txtWeekCompression.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid compression. Please enter a numeric value for the compression.", txtWeekCompression.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            nCompression = CShort(txtWeekCompression.Text)
            If nCompression < 1 Or nCompression > 1000 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid compression. Please enter a number between 1 and 10.", txtWeekCompression.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
        ElseIf optTicks.Checked Then
            If Not IsNumeric(txtNumTicks.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number of ticks. Please enter a numeric value for the number of ticks.", txtNumTicks.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            ' Tick counts must be above 0 and at most 10000. Fractional counts pass here and are
            ' later rounded by CShort in GetPeriod.
            If CSng(txtNumTicks.Text) > 10000 OrElse CSng(txtNumTicks.Text) <= 0 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number of ticks. Please enter a numeric value between 0 and 10000.", txtNumTicks.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
        ElseIf optVolumeBased.Checked Then
            If Not IsNumeric(txtParamVolumeBased.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number of shares. Please enter a numeric value for the number of shares.", txtParamVolumeBased.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            ' The volume size has only a lower bound, so any positive share count passes.
            If CSng(txtParamVolumeBased.Text) <= 0 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number of shares. Please enter a numeric value between 0 and 1000.", txtParamVolumeBased.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            If Not IsNumeric(txtVolumeBasedPeriods.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Volume Average periods. Please enter a numeric value.", txtVolumeBasedPeriods.Text, cmbVolumeBasedParamType.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            ' The period box must hold a value in (0, 1000] for every unit, because
            ' GetParamTypeParameters converts it in every case.
            If CSng(txtVolumeBasedPeriods.Text) > 1000 OrElse CSng(txtVolumeBasedPeriods.Text) <= 0 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Volume ATR periods. Please enter a positive number", txtVolumeBasedPeriods.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
        ElseIf optRenko.Checked Then
            If Not IsNumeric(txtParamRenko.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Renko %2. Please enter a numeric value.", txtParamRenko.Text, cmbRenkoParamType.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            ' Renko size must lie in (0, 1000]. The ATR period box is checked for every unit
            ' because GetParamTypeParameters always converts it.
            If CSng(txtParamRenko.Text) > 1000 OrElse CSng(txtParamRenko.Text) <= 0 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number of shares. Please enter a numeric value between 0 and 1000.", txtParamRenko.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            If Not IsNumeric(txtRenkoATRPeriods.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Renko ATR periods. Please enter a numeric value.", txtRenkoATRPeriods.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            If CSng(txtRenkoATRPeriods.Text) > 1000 OrElse CSng(txtRenkoATRPeriods.Text) <= 0 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Renko ATR periods. Please enter a positive number", txtRenkoATRPeriods.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
        ElseIf optPointAndFigure.Checked Then
            If Not IsNumeric(txtParamPointAndFigure.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Point & Figure %2. Please enter a numeric value.", txtParamPointAndFigure.Text, cmbPointAndFigureParamType.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            ' Point-and-figure size, ATR periods and reversal boxes must each lie in (0, 1000].
            ' The reversal count is the fourth value GetParamTypeParameters reads.
            If CSng(txtParamPointAndFigure.Text) > 1000 OrElse CSng(txtParamPointAndFigure.Text) <= 0 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Point & Figure. Please enter a numeric value between 0 and 1000.", txtParamPointAndFigure.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            If Not IsNumeric(txtPointAndFigureATRPeriods.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Point & Figure ATR periods. Please enter a numeric value.", txtPointAndFigureATRPeriods.Text, cmbPointAndFigureParamType.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            If CSng(txtPointAndFigureATRPeriods.Text) > 1000 OrElse CSng(txtPointAndFigureATRPeriods.Text) <= 0 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Point & Figure ATR periods. Please enter a positive number", txtPointAndFigureATRPeriods.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            If Not IsNumeric(txtReversalBoxes.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Point & Figure ATR reversal boxes. Please enter a numeric value.", txtReversalBoxes.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            If CSng(txtReversalBoxes.Text) > 1000 OrElse CSng(txtReversalBoxes.Text) <= 0 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Point & Figure ATR reversal boxes. Please enter a positive number", txtReversalBoxes.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
        ElseIf optRangeBar.Checked Then
            If Not IsNumeric(txtParamRange.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Range %2. Please enter a numeric value.", txtParamRange.Text, cmbRangeParamType.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            ' Range size and ATR periods must both lie in (0, 1000] whatever unit is selected.
            If CSng(txtParamRange.Text) > 1000 OrElse CSng(txtParamRange.Text) <= 0 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid range. Please enter a numeric value between 0 and 1000.", txtParamRange.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            If Not IsNumeric(txtRangeATRPeriods.Text) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Range ATR periods. Please enter a numeric value.", txtRangeATRPeriods.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
            If CSng(txtRangeATRPeriods.Text) > 1000 OrElse CSng(txtRangeATRPeriods.Text) <= 0 Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid number for Range ATR periods. Please enter a positive number", txtRangeATRPeriods.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
        End If

        ' A throwaway period used only for the bar-count check. Derived types take the base
        ' timeframe's periodicity and compression, so their bar limit follows the base: Renko on a
        ' MINUTELY 5 base is checked as MINUTELY 5.
        Select Case True
            Case optDaily.Checked
                oPeriod.Initialize(enuPeriodicity.DAILY, CShort(txtDayCompression.Text), enuPeriodicity.DAILY, CShort(txtDayCompression.Text))
            Case optWeekly.Checked
                oPeriod.Initialize(enuPeriodicity.WEEKLY, CShort(txtWeekCompression.Text), enuPeriodicity.WEEKLY, CShort(txtWeekCompression.Text))
            Case optMonthly.Checked
                oPeriod.Initialize(enuPeriodicity.MONTHLY, 1, enuPeriodicity.MONTHLY, 1)
            Case optMinute.Checked
                oPeriod.Initialize(enuPeriodicity.MINUTELY, CShort(txtMinCompression.Text), enuPeriodicity.MINUTELY, CShort(txtMinCompression.Text))
            Case optTicks.Checked
                ' Ticks are checked as TICK 1 for both target and base, whatever tick count was
                ' entered.
                oPeriod.Initialize(enuPeriodicity.TICK, 1, enuPeriodicity.TICK, 1)
            Case Else
                oPeriod.Initialize(Me.BaseTimeframe.Periodicity, Me.BaseTimeframe.Compression, Me.BaseTimeframe.Periodicity, Me.BaseTimeframe.Compression)
        End Select

        ' Check num bars
        If Not IsNumeric(txtNumBars.Text) Then
            MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid. Please enter a numeric value for the number of bars to load.", txtNumBars.Text), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
            Return False
        End If
        ' Only time-based periodicities go through ValidateNumBars, which also returns the allowed
        ' maximum in nMaxBars for the message. Other periodicities accept any numeric count.
        nNumBars = CInt(txtNumBars.Text)
        If CPeriod.IsTimeBased(oPeriod.Periodicity) Then
            If Not CUtility.ValidateNumBars(nNumBars, oPeriod.BasePeriodicity, oPeriod.BaseCompression, goGlobals.OT_Now, nMaxBars) Then
                MsgBox(CallaRo.modLocalize.TL("'%1' is not a valid value. Please enter a number between 1 and %2 for the number of bars to load.", txtNumBars.Text, Format(nMaxBars, "")), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Invalid data"))
                Return False
            End If
        End If

        Return True
    End Function

    Protected Overrides Sub TranslateForm()
        ' Sets captions through TL. UpdateUI later replaces lblNumBars text with its own wording
        ' once an option is checked.
        Text = CallaRo.modLocalize.TL("Add Periods")
        optMonthly.Text = CallaRo.modLocalize.TL("Monthly")
        optWeekly.Text = CallaRo.modLocalize.TL("Weekly")
        optDaily.Text = CallaRo.modLocalize.TL("Daily")
        optMinute.Text = CallaRo.modLocalize.TL("Minute")
        lblWeeks.Text = CallaRo.modLocalize.TL("Weeks")
        lblDays.Text = CallaRo.modLocalize.TL("Days")
        lblMinutes.Text = CallaRo.modLocalize.TL("Minutes")
        lblNumBars.Text = CallaRo.modLocalize.TL("Number of bars to load")
        chkVote.Text = CallaRo.modLocalize.TL("To be voted")
        cmdCancel.Text = CallaRo.modLocalize.TL("&Cancel")
        cmdOK.Text = CallaRo.modLocalize.TL("&OK")

    End Sub

    Private ReadOnly Property BaseTimeframe() As CPeriod
        Get
            ' Returns the CPeriod stored in the selected base entry. With SelectedIndex at -1 the
            ' Items lookup throws, so every caller needs a selection.
            Return CType(DirectCast(cmbBasedOnTimeframe.Items(cmbBasedOnTimeframe.SelectedIndex), ListItem).oData, CPeriod)
        End Get
    End Property
    Private Sub InitializeParamTypeCombo(ByVal oCombo As ComboBox)
        ' Item order makes index 0 ATR, which the initializer selects and the unit handlers treat
        ' as the ATR case.
        oCombo.Items.Add(New ListItem(enuPriceUnit.ATR, CallaRo.modLocalize.TL("ATR")))
        oCombo.Items.Add(New ListItem(enuPriceUnit.Perc, CallaRo.modLocalize.TL("Percent")))
        oCombo.Items.Add(New ListItem(enuPriceUnit.Pts, CallaRo.modLocalize.TL("Points")))

        oCombo.SelectedIndex = 0
    End Sub
    Private Sub InitializeParamTypeVolumeCombo(ByVal oCombo As ComboBox)
        ' Only two items, reusing the ATR and Pts codes for Avg Vol and Shares, so the unit
        ' handlers and CodeCompression see the same enum values as for the other types.
        oCombo.Items.Add(New ListItem(enuPriceUnit.ATR, CallaRo.modLocalize.TL("Avg Vol")))
        oCombo.Items.Add(New ListItem(enuPriceUnit.Pts, CallaRo.modLocalize.TL("Shares")))
        oCombo.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Builds the parameter string stored with a derived period: size, unit, ATR period count, one
    ''' optional extra value and the update-on-ticks flag. A Nothing extra box gives 0 and a Nothing
    ''' radio gives False. The radio parameter shares the form control's name and hides that control
    ''' inside this function.
    ''' </summary>
    Private Function GetParamTypeParameters(ByVal ctlValue As TextBox, ByVal ctlUnit As ComboBox, ByVal ctlPeriods As TextBox, ByVal ctlUserParam1 As TextBox, ByVal optUpdateOnTicks As RadioButton) As String
        Dim fUserParam1 As Single
        Dim bUpdateOnTicks As Boolean

        If ctlUserParam1 Is Nothing Then
            fUserParam1 = 0
        Else
            fUserParam1 = CSng(ctlUserParam1.Text)
        End If
        If optUpdateOnTicks Is Nothing Then
            bUpdateOnTicks = False
        Else
            bUpdateOnTicks = optUpdateOnTicks.Checked
        End If

        ' The period text goes through CSng, then CInt, which rounds halves to even: "12.5" gives
        ' 12, "13.5" gives 14.
        GetParamTypeParameters = CPeriod.BuildPeriodParamsString(CSng(ctlValue.Text), CType(CInt(DirectCast(ctlUnit.Items(ctlUnit.SelectedIndex), ListItem).oData), enuPriceUnit), CInt(CSng(ctlPeriods.Text)), fUserParam1, bUpdateOnTicks)

    End Function
    ''' <summary>
    ''' Turns a unit and a size into the Short compression through CPeriod.CodeCompression. Callers
    ''' pass text, which converts to Single implicitly.
    ''' </summary>
    Private Function CodeCompression(ByVal ctlUnit As ComboBox, ByVal fValue As Single, Optional ByVal bPointsAsOne As Boolean = False) As Short
        Dim eUnit As enuPriceUnit

        eUnit = CType(CInt(DirectCast(ctlUnit.Items(ctlUnit.SelectedIndex), ListItem).oData), enuPriceUnit)
        ' With bPointsAsOne set, the Pts unit yields 1 without coding the size; GetPeriod uses
        ' this for Shares.
        If bPointsAsOne AndAlso eUnit = enuPriceUnit.Pts Then
            Return 1
        Else
            Return CPeriod.CodeCompression(eUnit, fValue)
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the base list from scratch. An optional tick entry (TICK 1 on a one-minute base)
    ''' comes first, then each period that is time-based and not calculated.
    ''' </summary>
    Private Sub InitializeBasePeriodCombo(ByVal aoAllPeriods() As CPeriod, ByVal bIncludeTicks As Boolean)
        Dim sTmp As String
        Dim bFound As Boolean
        Dim nCnt As Integer
        Dim oPeriod As CPeriod

        cmbBasedOnTimeframe.Items.Clear()
        If bIncludeTicks Then
            oPeriod = New CPeriod(enuPeriodicity.TICK, 1, enuPeriodicity.MINUTELY, 1, String.Empty)
            cmbBasedOnTimeframe.Items.Add(New ListItem(oPeriod, CPeriod.GetDescription(oPeriod, CPeriod.enuCPeriodDescription.enuNiceCaseTL)))
        End If

        If aoAllPeriods IsNot Nothing Then
            For Each oPeriod In aoAllPeriods

                ' And evaluates both tests; a period becomes a base only when it is not calculated
                ' and is time-based.
                If Not CPeriod.IsCalculated(oPeriod.Periodicity) And CPeriod.IsTimeBased(oPeriod.Periodicity) Then
                    sTmp = CPeriod.GetDescription(oPeriod, CPeriod.enuCPeriodDescription.enuNiceCaseTL)
                    bFound = False
                    ' Duplicates are detected by description caption, so two periods described
                    ' alike appear only once, keeping the first.
                    For nCnt = 0 To cmbBasedOnTimeframe.Items.Count - 1
                        If CType(cmbBasedOnTimeframe.Items(nCnt), ListItem).sCaption = sTmp Then bFound = True
                    Next
                    If Not bFound Then cmbBasedOnTimeframe.Items.Add(New ListItem(oPeriod, sTmp))
                End If
            Next
        End If

        ' With ticks included, index 1 picks the first real period when one exists and leaves
        ' ticks as an alternative; otherwise the first item is chosen. Changing SelectedIndex
        ' raises cmbBasedOnTimeframe_SelectedIndexChanged, which resets the bar count and any
        ' points-unit sizes.
        If bIncludeTicks AndAlso cmbBasedOnTimeframe.Items.Count > 1 Then
            cmbBasedOnTimeframe.SelectedIndex = 1
        ElseIf cmbBasedOnTimeframe.Items.Count > 0 Then
            cmbBasedOnTimeframe.SelectedIndex = 0
        End If

    End Sub
    ''' <summary>
    ''' Scans the base combo for an entry with the given periodicity. A compression of 0 or less
    ''' matches any compression: (MINUTELY, 0) finds any minute entry, while (MINUTELY, 5) finds
    ''' only a 5-minute one.
    ''' </summary>
    Private Function BasePeriodExists(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
        Dim nCount As Integer
        Dim oPeriod As CPeriod

        For nCount = 0 To cmbBasedOnTimeframe.Items.Count - 1
            oPeriod = CType(DirectCast(cmbBasedOnTimeframe.Items(nCount), ListItem).oData, CPeriod)
            If (oPeriod.Periodicity = nPeriodicity) AndAlso (nCompression <= 0 OrElse oPeriod.Compression = nCompression) Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
