' Provides a settings dialog for one CITSMethod, combining an embedded put-protection editor with
' tabs for hedging, automatic strategy selection and CMS trade options. Initialize must be called
' before showing: it gives the editor a field-by-field copy of the method's put-protection
' settings, removes tabs the user is not licensed for, and fills the remaining controls from the
' method. The mbInitializing flag stops change handlers from running UpdateUI while controls are
' being filled, and UpdateUI then runs once at the end. UpdateUI reads the stored summary report
' to show the recent score range and to size the score-cutoff spinner's step.
Imports CallaRo.modLocalize
Imports PelviLix


Public Class frmITSPutProtection
    Inherits CallaRo.frmBase


    Private moMethod As CITSMethod


    Private mbInitializing As Boolean

    ''' <summary>
    ''' Holds tab pages taken out of tabSettings during Initialize, so references to them remain
    ''' after removal.
    ''' </summary>
    Private moTabPages As New List(Of TabPage)

    Private Sub frmITSEditor_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' Position handling is skipped when goGlobals has not been created, since the saved
        ' positions are reached through it.
        If goGlobals Is Nothing Then Exit Sub
        ' The point (400, 200) and the current size are passed as the fallback when no stored
        ' position applies.
        goGlobals.goIni.RestoreFormPosition(Me, New Point(400, 200), Me.Size)

    End Sub

    Private Sub frmITSEditor_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Same guard as on load, so closing never touches the ini store when goGlobals is missing.
        If goGlobals Is Nothing Then Exit Sub
        goGlobals.goIni.SaveFormPosition(Me)

    End Sub

    ''' <summary>
    ''' The form closes only when the embedded put-protection control's ValidateInput returns True;
    ''' otherwise the click is ignored and the dialog stays open.
    ''' </summary>
    Private Sub cmdClose_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click


        'do not let the user continue if there is an input error condition
        If (Not ctlPutProtection1.ValidateInput) Then Exit Sub

        Me.Close()

    End Sub

    Private Sub chkUseAllPriorData_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkUseAllPriorData.CheckedChanged

        ' Using all prior data makes a bar count meaningless, so the bar-count box is usable only
        ' while this is unchecked.
        numAnalysisNumBars.Enabled = Not chkUseAllPriorData.Checked

    End Sub

    Private Sub chkAutoDetectTopCombinations_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAutoDetectTopCombinations.CheckedChanged

    End Sub

    Protected Overrides Sub TranslateForm()

        ' Button captions go through TL so they follow the current language.
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")

    End Sub

    Protected Overrides Sub InitializeNSComponents()

        ' The editor control is created with the field declaration, and here it is placed inside
        ' its host panel.
        ctlPutProtection1.Parent = pnlctlPutProtection

    End Sub

    Private WithEvents ctlPutProtection1 As New ctlPutProtection

    Public Sub Initialize(ByVal oMethod As CITSMethod)

        Dim oPutProtection, oPropertiesPutProtection As CITSPutProtection

        ' The method's own put-protection object is only read from here; the editor receives a
        ' separate new instance built from its values.
        oPropertiesPutProtection = oMethod.MethodPutProtection

        ' Raised before any control is set so the CheckedChanged and SelectedIndexChanged handlers
        ' below skip UpdateUI until filling is done.
        mbInitializing = True

        moMethod = oMethod
        oPutProtection = New CITSPutProtection

        oPutProtection.Used = oPropertiesPutProtection.Used
        oPutProtection.ProtectWholeAccount = oPropertiesPutProtection.ProtectWholeAccount
        oPutProtection.Symbol = oPropertiesPutProtection.Symbol
        oPutProtection.InverseSymbol = oPropertiesPutProtection.InverseSymbol
        oPutProtection.MinimumMove = oPropertiesPutProtection.MinimumMove
        oPutProtection.RecalcLevelAlways = oPropertiesPutProtection.RecalcLevelAlways
        oPutProtection.MinIncreaseInExposure = oPropertiesPutProtection.MinIncreaseInExposure
        oPutProtection.OnlyAdjustWhenIncreasing = oPropertiesPutProtection.OnlyAdjustWhenIncreasing
        oPutProtection.RollDays = oPropertiesPutProtection.RollDays
        oPutProtection.ClosePositionsWhenViolated = oPropertiesPutProtection.ClosePositionsWhenViolated
        oPutProtection.ResumeTrading = oPropertiesPutProtection.ResumeTrading
        oPutProtection.ResumeTradingLevel = oPropertiesPutProtection.ResumeTradingLevel
        oPutProtection.OptionContracts = oPropertiesPutProtection.OptionContracts

        ' The editor works on the fresh CITSPutProtection built above, not on
        ' oMethod.MethodPutProtection itself.
        ctlPutProtection1.Initialize(oPutProtection)

        ' The hedging tab stays only for users authorized as internal, or when a file named
        ' PutProtection.Enable exists in the application folder.
        If (goSecurity.AuthorizedDalrizaInternal = False AndAlso System.IO.File.Exists(AppPath() & "\PutProtection.Enable") = False) Then

            moTabPages.Add(tabSettings.TabPages.Item("tabPageHedging"))
            tabSettings.TabPages.RemoveByKey("tabPageHedging")

        End If

        ' Without ATM3 authorization the whole automatic-selection tab is removed and none of its
        ' controls are filled.
        If (goSecurity.AuthorizedATM3 = False) Then

            'ATM3 GUI is not available
            moTabPages.Add(tabSettings.TabPages.Item("tabATM3"))
            tabSettings.TabPages.RemoveByKey("tabATM3")

        Else
            cmbIncrementPeriod.Items.Add(New ListItem(CallaRo.enuPeriodicity.Weekly, "Weekly"))
            cmbIncrementPeriod.Items.Add(New ListItem(CallaRo.enuPeriodicity.Monthly, "Monthly"))
            cmbIncrementPeriod.Items.Add(New ListItem(CallaRo.enuPeriodicity.Quarterly, "Quarterly"))
            ' The display text is the enum's name with its first nine characters dropped.
            cmbIncrementPeriod.SelectedItem = New ListItem(oMethod.AutoAnalysisPeriod, oMethod.AutoAnalysisPeriod.ToString.Substring(9))
            numAnalysisNumBars.Value = oMethod.AutoAnalysisBars
            numTopCombinations.Value = oMethod.TopCombinationsMarketStateStrategy
            numTopCombinationsSymbolStrategy.Value = oMethod.TopCombinationsSymbolStrategy
            numTopCombinationsMSSS.Value = oMethod.TopCombinationsMarketStateStrategySymbol
            chkUseAllPriorData.Checked = oMethod.AutoAnalysisUseAllPriorData
            chkOnlyUseStrategyOncePerInterval.Checked = oMethod.AutoOnlyUseStrategyOnce
            chkAutoDetectTopCombinations.Checked = oMethod.AutoDetectTopCombinations
            optOptimizeMarketStateStrategy.Checked = oMethod.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategy
            optOptimizeSymbolStrategy.Checked = oMethod.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuSymbolStrategy
            optOptimizeMarketStateStrategySymbol.Checked = oMethod.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategySymbol
            optMarketStateStrategySymbolIntersection.Checked = oMethod.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuIntersectMarketStateStrategySymbol
            ' Same enabling rule as in optOptimizeFor_CheckedChanged, applied from the stored
            ' value because that handler does not run UpdateUI here.
            chkOnlyUseStrategyOncePerInterval.Enabled = oMethod.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategy OrElse oMethod.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategySymbol
            ' The auto-detect checkbox is shown only when ATM.ini has Automatic set true in its
            ' Test section; a missing entry counts as False.
            chkAutoDetectTopCombinations.Visible = CIni.LoadStringBooleanFromIni(AppPath() & "\ATM.ini", "Test", "Automatic", False)
            ' Index 0 stands for percent; every other stored option selects index 1.
            cmbTopOptionSymbolStrategy.SelectedIndex = If(oMethod.AutoTopOptionSymbolStrategy = CITSMethod.enuAutoTopOption.enuPercent, 0, 1)
            cmbTopOptionMarketStateStrategy.SelectedIndex = If(oMethod.AutoTopOptionMarketStateStrategy = CITSMethod.enuAutoTopOption.enuPercent, 0, 1)
            cmbTopOptionMSSS.SelectedIndex = If(oMethod.AutoTopOptionMarketStateStrategySymbol = CITSMethod.enuAutoTopOption.enuPercent, 0, 1)
            chkUseScoreCutoff.Checked = oMethod.AutoUseScoreCutoff
            numScoreCutoff.Value = oMethod.AutoScoreCutoff
            numMark2InternalFTBars.Value = oMethod.AutoMark2InternalFTBars
            ' Stored as fractions and shown as percentages, so a stored 0.25 appears as 25.
            numSmothMaxDD.Value = oMethod.AutoSmoothMaxDD * 100
            numSmothTargetCar.Value = oMethod.AutoSmoothTargetCAR * 100
            ' Cleared first so repeated calls do not add the seven fitness names twice.
            cmbATMFitness.Items.Clear()
            cmbATMFitness.Items.Add(CITSMethod.ScalarMethodName(CITSMethod.enuScalarMethod.enuECGainPercent))
            cmbATMFitness.Items.Add(CITSMethod.ScalarMethodName(CITSMethod.enuScalarMethod.enuHR))
            cmbATMFitness.Items.Add(CITSMethod.ScalarMethodName(CITSMethod.enuScalarMethod.enuOVConsistency))
            cmbATMFitness.Items.Add(CITSMethod.ScalarMethodName(CITSMethod.enuScalarMethod.enuOVStability))
            cmbATMFitness.Items.Add(CITSMethod.ScalarMethodName(CITSMethod.enuScalarMethod.enuHans))
            cmbATMFitness.Items.Add(CITSMethod.ScalarMethodName(CITSMethod.enuScalarMethod.enuMark1))
            cmbATMFitness.Items.Add(CITSMethod.ScalarMethodName(CITSMethod.enuScalarMethod.enuMark2))
            cmbATMFitness.SelectedItem = CITSMethod.ScalarMethodName(oMethod.ScalarMethod)
            chkAutoStrategySelection.Checked = oMethod.AutomaticATS
        End If

        chkDisplayHedgeLevel.Checked = oMethod.DisplayHedgeLevel
        ' Sequential and combined are matched explicitly; any other stored value selects the
        ' market-state option.
        If (oMethod.CMSTradesSelectionMethod = CITSMethod.enuCMSTradesSelection.enuSequential) Then
            optTradesSelectionSequential.Checked = True
        ElseIf (oMethod.CMSTradesSelectionMethod = CITSMethod.enuCMSTradesSelection.enuCombined) Then
            optTradesSelectionCombined.Checked = True
        Else
            optTradesSelectionMarketState.Checked = True
        End If
        chkBlendCMSAllocation.Checked = oMethod.BlendCMSAllocation
        numBlendCMSFactor.Value = oMethod.BlendCMSFactor
        chkAlwaysTradeCMS.Checked = oMethod.AlwaysTradeCMS
        chkScaleToFullAllocation.Checked = oMethod.ScaleTradeSizeToFullAllocation

        ' Cleared only after every control is set; UpdateUI then runs once with the final
        ' selections.
        mbInitializing = False

        UpdateUI()

    End Sub

    Private Sub optOptimizeFor_CheckedChanged(sender As Object, e As System.EventArgs) Handles optOptimizeSymbolStrategy.CheckedChanged, optMarketStateStrategySymbolIntersection.CheckedChanged, optOptimizeMarketStateStrategy.CheckedChanged, optOptimizeMarketStateStrategySymbol.CheckedChanged

        ' The once-per-interval option applies only to the two optimisation targets that include
        ' market state and strategy.
        chkOnlyUseStrategyOncePerInterval.Enabled = optOptimizeMarketStateStrategy.Checked OrElse optOptimizeMarketStateStrategySymbol.Checked

        If mbInitializing = False Then UpdateUI()

    End Sub


    Private Sub cmbATMFitness_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbATMFitness.SelectedIndexChanged

        If mbInitializing = False Then UpdateUI()

    End Sub

    ''' <summary>
    ''' Shows or hides the parameter panels for the chosen fitness method, then loads that method's
    ''' summary report to display the lowest and highest AvgScore and to set how finely the score
    ''' cutoff can be adjusted.
    ''' </summary>
    Private Sub UpdateUI()

        Dim MinOverallScore As Single
        Dim MaxOverallScore As Single
        Dim lScoreRange As Single
        Dim eScalarMethod As CITSMethod.enuScalarMethod

        'Security check
        If goSecurity.AuthorizedATM3 = False Then Exit Sub

        eScalarMethod = CITSMethod.ScalarMethodEnum(CType(cmbATMFitness.SelectedItem, String))
        ' Hans shows the smoothing panel and Mark2 shows its own panel; every other method hides
        ' both.
        If (eScalarMethod = CITSMethod.enuScalarMethod.enuHans) Then
            pnlSmoothParams.Visible = True
            pnlMark2Params.Visible = False
        ElseIf (eScalarMethod = CITSMethod.enuScalarMethod.enuMark2) Then
            pnlSmoothParams.Visible = False
            pnlMark2Params.Visible = True
        Else
            pnlSmoothParams.Visible = False
            pnlMark2Params.Visible = False
        End If

        ' Only market-state-strategy and market-state-strategy-symbol are passed as themselves;
        ' any other selection, including the intersection option, is passed as symbol-strategy.
        Using oData = CEquity.AutomaticATS_LoadSummaryReportData(moMethod.Name, eScalarMethod, If(optOptimizeMarketStateStrategy.Checked, CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategy, If(optOptimizeMarketStateStrategySymbol.Checked, CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategySymbol, CITSMethod.enuAutoOptimizeFor.enuSymbolStrategy)), Nothing)

            ' With no report data the label says so and the cutoff spinner keeps its previous step
            ' and precision.
            If (oData Is Nothing) OrElse (oData.Rows.Count = 0) Then

                lblRecentRange.Text = "Not Available"
                Exit Sub
            End If

            Using oView As New DataView(oData)
                ' Sorting ascending puts the lowest AvgScore in the first row and the highest in
                ' the last, so no scan of the rows is needed.
                oView.Sort = "[AvgScore] Asc"
                Using oDataT = oView.ToTable
                    MinOverallScore = CType(oDataT.Rows(0)("AvgScore"), Single)
                    MaxOverallScore = CType(oDataT.Rows(oDataT.Rows.Count - 1)("AvgScore"), Single)
                End Using
            End Using

        End Using

        ' The spread picks the step: a range of 0.4 gives two decimals and steps of 0.01, 50 gives
        ' steps of 1, and 5000 gives steps of 100.
        lScoreRange = MaxOverallScore - MinOverallScore
        If (lScoreRange <= 1) Then
            numScoreCutoff.DecimalPlaces = 2
            numScoreCutoff.Increment = 0.01D
        ElseIf (lScoreRange <= 10) Then
            numScoreCutoff.DecimalPlaces = 1
            numScoreCutoff.Increment = 0.1D
        ElseIf (lScoreRange <= 100) Then
            numScoreCutoff.DecimalPlaces = 1
            numScoreCutoff.Increment = 1
        ElseIf (lScoreRange <= 1000) Then
            numScoreCutoff.DecimalPlaces = 0
            numScoreCutoff.Increment = 10
        ElseIf (lScoreRange <= 10000) Then
            numScoreCutoff.DecimalPlaces = 0
            numScoreCutoff.Increment = 100
        Else
            numScoreCutoff.DecimalPlaces = 0
            numScoreCutoff.Increment = 1000
        End If

        ' Shows the range the step was chosen from, e.g. "12.5 to 87".
        lblRecentRange.Text = MinOverallScore.ToString & " to " & MaxOverallScore.ToString

    End Sub

End Class
