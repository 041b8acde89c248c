' Trains and displays a genetic-algorithm rule search over stored data samples, separately for
' long and short signals. Run is the entry point: it shows the GA's settings and sorts the genes
' by side. For each dynamic step and each side it loads samples through GetDataSet, rescales them,
' creates the result tables on a fresh run and hands over to RunGA. RunGA repeats evolve, evaluate
' and save until a stop flag is set or the iteration budget runs out, and redraws the chart
' through PlotCurve. The Stop and Reset buttons and the Closing handler share state with the
' running loop through mbStop and mbQuit, which RunGA checks after each goProcess.DoEvents call.
' ShowResults is a separate path that only displays stored statistics without training.
Option Explicit On
Imports CallaRo.modMain
Imports CallaRo.modFileDirUtils
Imports CallaRo.modLocalize
Imports CallaRo.modOTError
Imports PelviLix
Imports PelviLix.modFuncs
Imports PelviLix.modDBUtils
Imports PelviLix.modFileUtils
Imports PelviLix.modMath
Imports PelviLix.modStringUtils
Imports PelviLix.modAITypes
Imports PelviLix.modMiningUtils
Imports PelviLix.modUIUtils
Imports System.Data.OleDb

Public Class frmGARun

    ''' <summary>
    ''' Chart of rules found and average fitness per iteration. It is built in code rather than by
    ''' the designer.
    ''' </summary>
    Private ctlCurvePlot1 As PelviLix.ctlCurvePlot
    ''' <summary>
    ''' Set by Reset, by closing the form during a run, or by answering Yes to the dynamic stop
    ''' prompt. When it is set, Run leaves the dynamic loop, and RunGA deletes the grid, rules, info
    ''' and stats tables once its loop ends.
    ''' </summary>
    Private mbQuit As Boolean
    ''' <summary>
    ''' Ends RunGA's iteration loop at its next check. It is also tested before the short phase
    ''' starts.
    ''' </summary>
    Private mbStop As Boolean
    ''' <summary>
    ''' Last long iteration number. PlotCurve uses it as the length of the long series when it draws
    ''' during the short phase.
    ''' </summary>
    Private mnLongIterations As Integer
    ''' <summary>
    ''' Long-side history indexed by iteration number. It is loaded from stored info on resume or in
    ''' ShowResults, grown by RunGA during the long phase, and read by PlotCurve so the short-phase
    ''' chart still shows the long curves.
    ''' </summary>
    Private mafAvgFittestLong() As Single
    Private mafMaxFitnessLong() As Single
    ''' <summary>
    ''' Assigned in Run. WithEvents routes its UpdateStatus event into the status bar.
    ''' </summary>
    Private WithEvents moGA As CGeneticAlgorithm

''' <summary>
''' Rules found per long iteration, kept alongside the two long fitness arrays above.
''' </summary>
Private manNumRulesLong() As Integer

	''' <summary>
	''' The plot control is created ahead of InitializeComponent. InitializeNSComponents later sizes
	''' it from the lblctlCurvePlot1 label.
	''' </summary>
	Public Sub New(ByRef oGeneticAlg As CGeneticAlgorithm)
		MyBase.New()

		ctlCurvePlot1 = New PelviLix.ctlCurvePlot

		'This call is required by the Windows Form Designer.
		InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        SetIcon()
	End Sub

#Region "Form Subroutines"
    ''' <summary>
    ''' Sizes the code-built chart from the designer label that marks its place.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        ctlCurvePlot1.SetControlSize(lblctlCurvePlot1)
    End Sub
    ''' <summary>
    ''' Sets localized captions through TL for these controls only. Every other control keeps its
    ''' designer text.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraGenRules.Text = TL("Generate Rules for")
        optLongs.Text = TL("Long")
        optShorts.Text = TL("Short")
        optBoth.Text = TL("Both")
        fraConstraints.Text = TL("Minimum Requirements")
        chkProfit.Text = TL("Profit per Trade")
        chkHitRate.Text = TL("Hit Rate")
        chkAPR.Text = TL("APR")
        chkHits.Text = TL("Hits")
        fraDataPeriod.Text = TL("Data Collection Period")
        optBackTest.Text = TL("Use backtest period")
        lblBarsPriorTo.Text = TL("bars prior to")
        fraGASettings.Text = TL("Genetic Algorithm Settings")
        chkAutomatic.Text = TL("Automatic")
        lblNumRules.Text = TL("Number of Rules:")
        lblPopSize.Text = TL("Population Size:")
        fraConvergence.Text = TL("Convergence Settings")
        lblStop.Text = TL("Stop")
        chkDontCare.Text = TL("Allow Don't Care Genes")
        lblDuscretization.Text = TL("Discretization intervals:")
        lblMutation.Text = TL("Mutation Rate:")
        optManual.Text = TL("Manually")
        optMaxIter.Text = TL("After")
        lblIter.Text = TL("iterations")
        lblReinitialize.Text = TL("Reinitialize population every")
        lblIterations2.Text = TL("iterations")
        cmdStopGA.Text = TL("Stop")
        cmdReset.Text = TL("Reset")
    End Sub

    ''' <summary>
    ''' The guard avoids indexing a status bar that has no panels.
    ''' </summary>
    Private Sub moGA_UpdateStatus(ByVal sStatus As String) Handles moGA.UpdateStatus
        If sbMainStatus.Panels.Count = 0 Then Exit Sub
        sbMainStatus.Panels(0).Text = sStatus
    End Sub

    ''' <summary>
    ''' Confirms with the user first. On Yes it sets both flags, so RunGA ends its loop and then
    ''' deletes the run's tables, and Run skips any remaining dynamic steps. Unlike Stop, it does
    ''' not cancel goProcess.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Dim sMsg As String
        Dim nResponse As MsgBoxResult
        sMsg = TL("Do you want to stop training and discard the current rules?")
        nResponse = MsgBox(sMsg, MsgBoxStyle.YesNo, TL("Reset"))
        If nResponse = MsgBoxResult.Yes Then
            sbMainStatus.Panels(0).Text = TL("Wait please...")
            sbMainStatus.Panels(1).Text = TL("")
            mbQuit = True
            mbStop = True
        End If
    End Sub

    ''' <summary>
    ''' Sets mbStop and marks goProcess as cancelled. The cancellation keeps Run from starting the
    ''' short phase and makes a later call to Run return at once. The long results already saved are
    ''' kept, because mbQuit stays False.
    ''' </summary>
    Private Sub cmdStopGA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStopGA.Click
        sbMainStatus.Panels(0).Text = TL("Wait please...")
        sbMainStatus.Panels(1).Text = TL("")
        mbStop = True
        goProcess.ProcessIsCanceled = True
    End Sub

    ''' <summary>
    ''' Each constraint check box enables its text box. Clearing the box disables it and writes "0"
    ''' into it, so the value read later is zero rather than a stale number.
    ''' </summary>
    Private Sub chkProfit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkProfit.CheckedChanged
        If chkProfit.Checked Then
            txtProfit.Enabled = True
        Else
            txtProfit.Enabled = False
            txtProfit.Text = "0"
        End If
    End Sub

    Private Sub chkAPR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAPR.CheckedChanged
        If chkAPR.Checked Then
            txtAPR.Enabled = True
        Else
            txtAPR.Enabled = False
            txtAPR.Text = "0"
        End If
    End Sub

    Private Sub chkRewardRisk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRewardRisk.CheckedChanged
        If chkRewardRisk.Checked Then
            txtRewardRisk.Enabled = True
        Else
            txtRewardRisk.Enabled = False
            txtRewardRisk.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' Hits resets to "1" instead of "0" when it is disabled.
    ''' </summary>
    Private Sub chkHits_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHits.CheckedChanged
        If chkHits.Checked Then
            txtHits.Enabled = True
        Else
            txtHits.Enabled = False
            txtHits.Text = "1"
        End If
    End Sub

    Private Sub cchkUniqueness_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUniqueness.CheckedChanged
        If chkUniqueness.Checked Then
            txtUniqueness.Enabled = True
        Else
            txtUniqueness.Enabled = False
            txtUniqueness.Text = "0"
        End If
    End Sub

    Private Sub chkMinEC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMinEC.CheckedChanged
        If chkMinEC.Checked Then
            txtMinEC.Enabled = True
        Else
            txtMinEC.Enabled = False
            txtMinEC.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' The hit-rate check box controls two boxes: the hit rate itself and txtMinProfit. Both reset
    ''' to "0" when it is cleared.
    ''' </summary>
    Private Sub chkHitRate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHitRate.CheckedChanged
        If chkHitRate.Checked Then
            txtHitRate.Enabled = True
            txtMinProfit.Enabled = True
        Else
            txtHitRate.Enabled = False
            txtMinProfit.Enabled = False
            txtHitRate.Text = "0"
            txtMinProfit.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' Every settings frame is hidden, so during a run the form shows only progress, the chart and
    ''' the Stop and Reset buttons.
    ''' </summary>
    Private Sub frmGARun_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        fraGenRules.Visible = False
        fraConstraints.Visible = False
        fraTrain.Visible = False
        fraDataPeriod.Visible = False
        fraGASettings.Visible = False
        fraConvergence.Visible = False
    End Sub

    ''' <summary>
    ''' Closing while a run is active (neither flag set) warns the user and sets both flags. The
    ''' loop then ends at its next check, and RunGA deletes the run's tables because mbQuit is set.
    ''' Run sets mbQuit before its own Close call, so a normal finish closes without this message.
    ''' </summary>
    Private Sub frmGARun_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim Msg As String
        Msg = TL("This run is being be aborted!")
        If Not (mbQuit) And Not (mbStop) Then
            MsgBox(Msg, MsgBoxStyle.OkOnly, TL("Reset"))
            sbMainStatus.Panels(0).Text = TL("Wait please...")
            sbMainStatus.Panels(1).Text = TL("")
            mbQuit = True
            mbStop = True
        End If
    End Sub
#End Region

#Region "Genetic Algorithm Subroutines"

    ''' <summary>
    ''' Copies the GA's stored settings into the controls, one way only. Nothing here writes back to
    ''' moGA.
    ''' </summary>
    Private Sub DisplaySettings()
        txtIterations.Text = TL(moGA.Iterations)
        txtReinitialize.Text = TL(moGA.Reinitialize)
        chkAutomatic.Checked = moGA.Automatic
        chkDontCare.Checked = moGA.DontCare
        chkCombineHits.Checked = moGA.CombineHits
        txtConsecutiveBars.Text = TL(moGA.ConsecutiveBars)
        optCombineBars.Checked = Not (moGA.CombineUpToExit)
        optCombineUpToExit.Checked = moGA.CombineUpToExit
        chkFrequencyDomain.Checked = moGA.FrequencyDomain
        ' Each check box is set before its text box. Setting Checked fires the handler, which may
        ' write "0", and the GA's value written afterwards replaces it.
        chkProfit.Checked = moGA.ConstraintMinProfitEnabled
        txtProfit.Text = TL(moGA.ConstraintMinProfit)
        chkAPR.Checked = moGA.ConstraintMinAPREnabled
        txtAPR.Text = TL(moGA.ConstraintMinAPR)
        txtRewardRisk.Text = TL(moGA.ConstraintMinRewardRisk)
        chkHits.Checked = moGA.ConstraintMinHitsEnabled
        txtHits.Text = TL(moGA.ConstraintMinHits)
        txtMaxHits.Text = TL(moGA.ConstraintMaxHits)
        chkUniqueness.Checked = moGA.ConstraintMinUniquenessEnabled
        txtUniqueness.Text = TL(moGA.ConstraintMinUniqueness)
        chkHitRate.Checked = moGA.ConstraintMinHitRateEnabled
        txtHitRate.Text = TL(moGA.ConstraintMinHitRate)
        chkMinEC.Checked = moGA.ConstraintMinECEnabled
        txtMinEC.Text = moGA.ConstraintMinEC
        txtMinProfit.Text = TL(moGA.ConstraintMinHRProfit)
        txtNumRules.Text = TL(moGA.NoOfRules)
        txtMinGenes.Text = TL(moGA.ConstraintMinNumActiveGenes)
        txtMaxGenes.Text = TL(moGA.ConstraintMaxNumActiveGenes)
        chkMaxGenes.Checked = moGA.ConstraintMaxGenesEnabled
        txtDiscretization.Text = TL(moGA.Discretization)
        txtPopSize.Text = TL(moGA.PopulationSize)
        txtMutation.Text = TL(moGA.MutationRate)
        ' The three Long/Short/Both buttons come from one RunFor value, so at most one of them is
        ' checked.
        optBoth.Checked = moGA.RunFor = CGeneticAlgorithm.enuRunFor.enuBoth
        optLongs.Checked = moGA.RunFor = CGeneticAlgorithm.enuRunFor.enuLongs
        optShorts.Checked = moGA.RunFor = CGeneticAlgorithm.enuRunFor.enuShorts
        optStatic.Checked = Not moGA.Dynamic
        optDynamic.Checked = moGA.Dynamic
        ' SelectedIndex picks an item by position, so the list must already hold the step names.
        ' Run adds six names before calling this method.
        lstDynamicStep.SelectedIndex = moGA.DynamicStep
        optBackTest.Checked = Not moGA.DataPeriod
        optCustomDate.Checked = moGA.DataPeriod
        txtBarsPriorTo.Text = TL(moGA.BarsPriorTo)
        txtLastDate.Text = TL(moGA.LastDate)
        optManual.Checked = moGA.Manual
        optMaxIter.Checked = Not moGA.Manual
    End Sub

    ''' <summary>
    ''' Display-only path. It shows stored settings and the saved long and short statistics for one
    ''' end date, then hides Stop and Reset because nothing is training.
    ''' </summary>
    Private Sub ShowResults(ByVal oGeneticAlg As CGeneticAlgorithm, ByVal dEndDate As DateTime)
        Dim nLongIterations As Integer
        Dim nShortIterations As Integer

        Dim afAvgFittestShort() As Single = Nothing
        Dim afMaxFitnessShort() As Single = Nothing
        Dim anNumRulesShort() As Integer = Nothing
        Dim afNumRulesLong() As Single = Nothing
        Dim afNumRulesShort() As Single = Nothing
        Dim sTitle As String

        Show()
        Text = TL("Run Genetic Algorithm")
        If oGeneticAlg.Dynamic Then
            Text = TL(Text & " - End Date: " & dEndDate)
        End If

        DisplaySettings()
        cmdStopGA.Visible = False
        cmdReset.Visible = False

        'Get the stats
        oGeneticAlg.GetNoOfIterations(True, dEndDate, nLongIterations)
        ' Statistics are fetched only when more than one iteration is stored. ReDim(n) gives
        ' indices 0 to n, so there is one slot per iteration number.
        If nLongIterations > 1 Then
            ReDim mafAvgFittestLong(nLongIterations)
            ReDim mafMaxFitnessLong(nLongIterations)
            ReDim manNumRulesLong(nLongIterations)
            oGeneticAlg.GetInfo(True, dEndDate, mafAvgFittestLong, mafMaxFitnessLong, manNumRulesLong)
            ' The integer rule counts are copied into Single arrays. Array.CopyTo accepts this
            ' widening conversion, and the chart is given Single series.
            ReDim afNumRulesLong(manNumRulesLong.Length - 1)
            manNumRulesLong.CopyTo(afNumRulesLong, 0)
        End If

        oGeneticAlg.GetNoOfIterations(False, dEndDate, nShortIterations)
        If nShortIterations > 1 Then
            ReDim afAvgFittestShort(nShortIterations)
            ReDim afMaxFitnessShort(nShortIterations)
            ReDim anNumRulesShort(nShortIterations)
            oGeneticAlg.GetInfo(False, dEndDate, afAvgFittestShort, afMaxFitnessShort, anNumRulesShort)
            ReDim afNumRulesShort(anNumRulesShort.Length - 1)
            anNumRulesShort.CopyTo(afNumRulesShort, 0)
        End If


        ' The chart title names the fitness measure. An unlisted type shows "?".
        Select Case oGeneticAlg.FitnessType
            Case CGeneticAlgorithm.enuFitnessType.enuProfit : sTitle = TL("Profit per Trade")
            Case CGeneticAlgorithm.enuFitnessType.enuAPR : sTitle = TL("APR")
            Case CGeneticAlgorithm.enuFitnessType.enuHitRate : sTitle = TL("Hit Rate")
            Case CGeneticAlgorithm.enuFitnessType.enuSignalToNoise : sTitle = TL("Signal To Noise Ratio")
            Case CGeneticAlgorithm.enuFitnessType.enuExcursion : sTitle = TL("Profit vs. Excursion")
            Case CGeneticAlgorithm.enuFitnessType.enuWildersRisk : sTitle = TL("Signal vs. Wilders Risk")
            Case CGeneticAlgorithm.enuFitnessType.enuOmniLanguageFormula : sTitle = TL("OmniLanguage Formula")
            Case CGeneticAlgorithm.enuFitnessType.enuEquityCurve : sTitle = TL("Equity Curve")
            Case Else : sTitle = "?"
        End Select
        ' Long and short series are drawn together. A side whose arrays were not filled is passed
        ' as Nothing.
        ctlCurvePlot1.Initialize(sTitle, TL("Rules Found"), TL("Iterations"), 0, False, nLongIterations, Nothing, afNumRulesLong, mafAvgFittestLong, nShortIterations, afNumRulesShort, afAvgFittestShort, False)
    End Sub

    ''' <summary>
    ''' Trains the GA for one strategy. For each dynamic step (or once when not dynamic), it runs
    ''' the long side and then the short side. Each side loads its samples, rescales them, creates
    ''' the tables on a fresh run and calls RunGA. bResume continues from stored iterations. A
    ''' positive nMaxTotalIterations ends the whole method once a side's stored iteration count
    ''' reaches it. The form closes itself at the end.
    ''' </summary>
    Public Sub Run(ByVal oGeneticAlg As CGeneticAlgorithm, ByVal atGA() As CDynamicGA, ByVal colGenes As Collection, _
                   ByVal bResume As Boolean, ByVal nMaxTotalIterations As Integer, ByVal sStrategyName As String)
        Dim nNumDataSamples As Integer
        Dim anLookup(,) As List(Of Integer) = Nothing
        Dim afNE() As Single = Nothing
        Dim afProfit() As Single = Nothing
        Dim afAPR() As Single = Nothing
        Dim anBarsInTrade() As Integer = Nothing
        Dim afExcursion() As Single = Nothing
        Dim afSNR() As Single = Nothing
        Dim afWildersRisk() As Single = Nothing
        Dim afVBATarget() As Single = Nothing
        Dim adStartDate() As Date = Nothing
        Dim adEndDate() As Date = Nothing
        Dim asSymbols() As String = Nothing
        Dim anRecord() As Integer = Nothing
        Dim afData()() As Single = Nothing
        Dim nLongIterations As Integer
        Dim nTotalNumInputs As Integer
        Dim nSignalLongInputs As Integer
        Dim nSignalShortInputs As Integer
        Dim i As Integer
        Dim nDynamic As Integer
        Dim nNumDynamicSteps As Integer
        Dim dStartDataDateBT As System.DateTime
        Dim dEndDateBT As System.DateTime
        Dim nLastIteration As Integer
        Dim nTotalIterations As Integer
        Dim abRequiredLong() As Boolean
        Dim abRequiredShort() As Boolean
        Dim anFrequencyDomainLong() As Integer
        Dim anFrequencyDomainShort() As Integer
        Dim anFDStartLong(), anFDStartShort() As Integer
        Dim nFD As Integer
        Dim bLastDynamicGA As Boolean
        Dim aoInputs() As TypeInput
        Dim anSignalTypes() As enuAISignalType
        Dim abRequiredGenes() As Boolean
        Dim anFrequencyDomains() As Integer
        Dim bHasSymbols As Boolean
        Dim bHasFilters As Boolean
        Dim nIteration As Integer
        Dim nTotalNumUnFilteredSamples As Integer

        ' A process that was already cancelled, for example by Stop, makes Run return before any
        ' setup.
        If goProcess.ProcessIsCanceled Then
            Exit Sub
        End If

        ' The process queue stays paused for the whole run. The Finally block resumes it on every
        ' exit, including the early Exit Sub returns and exceptions.
        goProcess.PauseQueue(True)
        Text = "Run Genetic Algorithm: " & sStrategyName
        Try
            ' The step names must exist before DisplaySettings sets SelectedIndex. Their order
            ' matches the index that moGA.DynamicStep supplies.
            lstDynamicStep.Items.Clear()
            lstDynamicStep.Items.Add(TL("Daily"))
            lstDynamicStep.Items.Add(TL("Weekly"))
            lstDynamicStep.Items.Add(TL("Monthly"))
            lstDynamicStep.Items.Add(TL("Quarterly"))
            lstDynamicStep.Items.Add(TL("Biyearly"))
            lstDynamicStep.Items.Add(TL("Yearly"))
            ' The WithEvents field is hooked up here, so UpdateStatus events reach this form from
            ' now on.
            moGA = oGeneticAlg
            Call moGA.LoadInternalSettings()
            Call DisplaySettings()

            'Get the stats
            oGeneticAlg.GetNoOfIterations(True, dEndDateBT, nLongIterations)
            If bResume Then
                If nLongIterations > 1 Then
                    ReDim mafAvgFittestLong(nLongIterations)
                    ReDim mafMaxFitnessLong(nLongIterations)
                    ReDim manNumRulesLong(nLongIterations)
                    oGeneticAlg.GetInfo(True, dEndDateBT, mafAvgFittestLong, mafMaxFitnessLong, manNumRulesLong)
                End If
            End If

            ' nLastIteration is a progress marker. The Catch block logs it, so an exception can be
            ' placed between these numbered points.
            nLastIteration = 1

            ' Settings frames are locked while training, so displayed values cannot change under
            ' the running GA.
            fraGenRules.Enabled = False
            fraConstraints.Enabled = False
            fraDataPeriod.Enabled = False
            fraGASettings.Enabled = False
            fraConvergence.Enabled = False
            fraTrain.Enabled = False
            cmdStopGA.Visible = True
            cmdReset.Visible = True
            cmdStopGA.Enabled = True
            cmdReset.Enabled = True
            lblTuneAPR.Text = ""
            lblTuneEC.Text = ""
            lblTuneHits.Text = ""
            lblTuneHR.Text = ""
            lblTunePPT.Text = ""
            lblTuneUniqueness.Text = ""

            Refresh()

            ' Index 0 is left empty so the array matches the Collection's 1-based numbering.
            ReDim aoInputs(colGenes.Count)
            For i = 1 To colGenes.Count
                aoInputs(i) = colGenes.Item(i)
            Next i
            anSignalTypes = GetSignalTypes(colGenes)
            abRequiredGenes = GetRequiredGenes(colGenes)
            anFrequencyDomains = GetFrequencyDomains(colGenes)
            bHasSymbols = HasSymbolInput(colGenes)
            bHasFilters = HasFilterInput(colGenes)

            nLastIteration = 2

            ' A gene of type eLongShort counts for both sides. For example, types [eLongShort,
            ' eLong, eShort] give 2 long inputs and 2 short inputs.
            For nIteration = 1 To moGA.Genes
                Select Case anSignalTypes(nIteration)
                    Case enuAISignalType.eLongShort
                        nSignalLongInputs = nSignalLongInputs + 1
                        nSignalShortInputs = nSignalShortInputs + 1
                    Case enuAISignalType.eLong
                        nSignalLongInputs = nSignalLongInputs + 1
                    Case enuAISignalType.eShort
                        nSignalShortInputs = nSignalShortInputs + 1
                End Select
            Next nIteration

            ' In dynamic mode each atGA entry is one training window. Otherwise a single pass runs
            ' with no date window.
            If moGA.Dynamic Then
                nNumDynamicSteps = atGA.Length
            Else
                nNumDynamicSteps = 1
            End If
            ' DateTime.MinValue equals the default Date. GetDataSet then sees its end date as
            ' Nothing and leaves out the date clause, so a non-dynamic pass loads every filtered
            ' sample.
            dStartDataDateBT = DateTime.MinValue
            dEndDateBT = DateTime.MinValue

            For nDynamic = 0 To nNumDynamicSteps - 1
                ' Tells RunGA whether this is the final dynamic window. RunGA passes it on to
                ' SaveInfo.
                bLastDynamicGA = (nDynamic = nNumDynamicSteps - 1)
                If moGA.Dynamic Then
                    dStartDataDateBT = atGA(nDynamic).StartDataCollection
                    dEndDateBT = atGA(nDynamic).EndDataCollection
                    Text = TL("Run Genetic Algorithm - End Date: " & dEndDateBT.Date)
                End If

                ' On resume, nTotalNumInputs receives the number of long iterations already stored
                ' for this end date. That number becomes RunGA's starting iteration. Exit Sub here
                ' still runs the Finally block, but it skips closing the form.
                If bResume Then
                    Call moGA.GetNoOfIterations(True, dEndDateBT, nTotalNumInputs)
                    If nMaxTotalIterations > 0 AndAlso nTotalNumInputs >= nMaxTotalIterations Then
                        Exit Sub
                    End If
                Else
                    nTotalNumInputs = 0
                End If

                nLastIteration = 3

                ' Longs run only if some gene serves longs and the GA is not set to shorts only.
                ' In dynamic mode with locked trained periods, a window that already has stored
                ' iterations is skipped.
                If nSignalLongInputs > 0 AndAlso moGA.RunFor <> CGeneticAlgorithm.enuRunFor.enuShorts AndAlso Not (moGA.Dynamic AndAlso moGA.DynamicLockTrainedPeriods AndAlso nTotalNumInputs > 0) Then
                    ReDim abRequiredLong(nSignalLongInputs - 1)
                    ReDim anFrequencyDomainLong(nSignalLongInputs - 1)
                    ReDim anFDStartLong(0)
                    i = 0
                    nFD = 0
                    ' Builds the compacted long-side arrays and the start of each run of equal
                    ' frequency domains. The starts hold the original 1-based gene numbers, not
                    ' compacted indices. For example, all-long genes with domains [3,3,5,5,5] give
                    ' anFDStartLong = [1,3].
                    For nIteration = 1 To moGA.Genes
                        If anSignalTypes(nIteration) <> enuAISignalType.eShort Then
                            abRequiredLong(i) = abRequiredGenes(nIteration)
                            anFrequencyDomainLong(i) = anFrequencyDomains(nIteration)
                            If i = 0 OrElse anFrequencyDomainLong(i) <> anFrequencyDomainLong(i - 1) Then
                                nFD = nFD + 1
                                ReDim Preserve anFDStartLong(nFD - 1)
                                anFDStartLong(nFD - 1) = nIteration
                            End If
                            i = i + 1
                        End If
                    Next nIteration

                    txtNoGenes.Text = CStr(nSignalLongInputs)
                    ' When resuming past the configured budget, the target moves to the next
                    ' multiple of Iterations. For example, Iterations 100 and 250 stored give 300,
                    ' so 50 more iterations run. Manual mode keeps the plain value.
                    nTotalIterations = moGA.Iterations
                    If bResume AndAlso Not moGA.Manual Then
                        If nTotalNumInputs >= nTotalIterations Then
                            nTotalIterations = (nTotalNumInputs \ moGA.Iterations + 1) * moGA.Iterations
                        End If
                    End If
                    ' Manual mode always trains. Otherwise training runs only while the stored
                    ' count is below the target.
                    If moGA.Manual OrElse nTotalNumInputs < nTotalIterations Then
                        sbMainStatus.Panels(0).Text = TL("Loading Long Data Samples.")
                        ' Fills every sample array ByRef for the long side and returns the
                        ' filtered sample count. nTotalNumUnFilteredSamples receives the table's
                        ' total row count, which picks the message below when the count is zero.
                        nNumDataSamples = GetDataSet(anSignalTypes, afData, afProfit, afAPR, anBarsInTrade, _
                                                     afSNR, afExcursion, afWildersRisk, afVBATarget, adStartDate, adEndDate, _
                                                     anRecord, asSymbols, nSignalLongInputs, True, dStartDataDateBT, dEndDateBT, nTotalNumUnFilteredSamples)

                        sbMainStatus.Panels(0).Text = TL("Rescaling and Discretizing Long Data Samples.")
                        nLastIteration = 4

                        If nNumDataSamples > 0 Then
                            ReDim afNE(nNumDataSamples - 1)
                            ' Without a dynamic window, the date range becomes the earliest and
                            ' latest sample Date. These values stay in dStartDataDateBT and
                            ' dEndDateBT, so the short-side load that follows filters by this
                            ' range.
                            If Not moGA.Dynamic Then
                                dStartDataDateBT = Enumerable.Min(adStartDate)
                                dEndDateBT = Enumerable.Max(adStartDate)
                            End If
                            ' The rescale fills anLookup. If it returns False, this side skips
                            ' training, although the sample arrays are still released below.
                            If moGA.RescaleDataSet(nSignalLongInputs, nNumDataSamples, bHasSymbols, bHasFilters, afData, True, anLookup) Then
                                nLastIteration = 5
                                sbMainStatus.Panels(0).Text = TL("Running Genetic Algorithm for Longs.")
                                moGA.SaveGrid(nSignalLongInputs, True, dEndDateBT, False)

                                'Create the information table for this run
                                If Not bResume Then
                                    If nDynamic = 0 Then
                                        moGA.CreateInfoTable(True)
                                        moGA.CreateRulesTable(True, nSignalLongInputs, True)
                                        If moGA.Dynamic Then
                                            moGA.CreateStatsTable(True)
                                            moGA.CreateDisabledGenesTable(True)
                                        End If
                                    End If
                                End If
                                ' nTotalNumInputs becomes RunGA's starting iteration: 0 on a fresh
                                ' run, or the stored count on resume.
                                RunGA(dStartDataDateBT, dEndDateBT, afData, anLookup, afProfit, afAPR, anBarsInTrade, _
                                    afSNR, afExcursion, afWildersRisk, afVBATarget, _
                                    adStartDate, adEndDate, anRecord, asSymbols, nTotalNumUnFilteredSamples, True, nSignalLongInputs, bResume, bLastDynamicGA, _
                                    abRequiredLong, anFrequencyDomainLong, anFDStartLong, nTotalNumInputs, colGenes)

                                ' In dynamic mode a Stop ends only this window's training. The
                                ' user chooses whether to quit the remaining windows.
                                If moGA.Dynamic AndAlso mbStop Then
                                    If MsgBox(TL("Do you want to stop training all increments of this Dynamic GA?"), MsgBoxStyle.YesNo, TL("Stop")) = MsgBoxResult.Yes Then
                                        mbQuit = True
                                    End If
                                End If

                                ' mbStop is cleared so the next side or window can train. Report
                                ' statistics are saved only for dynamic runs or for more than 220
                                ' genes.
                                If Not mbQuit Then
                                    mbStop = False
                                    If moGA.Dynamic OrElse colGenes.Count > 220 Then
                                        sbMainStatus.Panels(0).Text = TL("Calculating Report Statistics for Longs.")
                                        moGA.SaveStats(aoInputs, True, dEndDateBT, True)
                                    End If
                                End If
                            End If
                        Else
                            ' A zero total row count means the table is empty. Otherwise the
                            ' filters removed every row.
                            If nTotalNumUnFilteredSamples = 0 Then
                                MsgBox("There are no data samples !", MsgBoxStyle.Exclamation, "No Data Samples")
                            Else
                                MsgBox("None of the samples pass the data filters!", MsgBoxStyle.Exclamation, "No Data Samples")
                            End If
                        End If

                        ' Releases the large arrays before the short side loads its own data.
                        afData = Nothing
                        afProfit = Nothing
                        afAPR = Nothing
                        anBarsInTrade = Nothing
                        afSNR = Nothing
                        afExcursion = Nothing
                        afWildersRisk = Nothing
                        afVBATarget = Nothing
                        adStartDate = Nothing
                        asSymbols = Nothing
                        anRecord = Nothing
                        nLastIteration = 6
                    End If
                End If

                ' Same resume lookup as for longs, but it reads the stored short iterations.
                If bResume Then
                    Call moGA.GetNoOfIterations(False, dEndDateBT, nTotalNumInputs)
                    If nMaxTotalIterations > 0 AndAlso nTotalNumInputs >= nMaxTotalIterations Then
                        Exit Sub
                    End If
                Else
                    nTotalNumInputs = 0
                End If


                ' Shorts also require that the process is not cancelled and that mbStop is clear.
                ' A Stop during the long phase therefore skips the short phase.
                If Not goProcess.ProcessIsCanceled AndAlso nSignalShortInputs > 0 AndAlso moGA.RunFor <> CGeneticAlgorithm.enuRunFor.enuLongs AndAlso Not mbStop AndAlso Not (moGA.Dynamic AndAlso moGA.DynamicLockTrainedPeriods AndAlso nTotalNumInputs > 0) Then
                    ReDim abRequiredShort(nSignalShortInputs - 1)
                    ReDim anFrequencyDomainShort(nSignalShortInputs - 1)
                    ReDim anFDStartShort(0)
                    i = 0
                    nFD = 0
                    For nIteration = 1 To moGA.Genes
                        If anSignalTypes(nIteration) <> enuAISignalType.eLong Then
                            abRequiredShort(i) = abRequiredGenes(nIteration)
                            anFrequencyDomainShort(i) = anFrequencyDomains(nIteration)
                            If i = 0 OrElse anFrequencyDomainShort(i) <> anFrequencyDomainShort(i - 1) Then
                                nFD = nFD + 1
                                ReDim Preserve anFDStartShort(nFD - 1)
                                anFDStartShort(nFD - 1) = nIteration
                            End If
                            i = i + 1
                        End If
                    Next nIteration

                    txtNoGenes.Text = CStr(nSignalShortInputs)
                    nTotalIterations = moGA.Iterations
                    ' Unlike the long side, the target is not extended in dynamic mode.
                    If bResume AndAlso Not moGA.Dynamic AndAlso Not moGA.Manual Then
                        If nTotalNumInputs >= nTotalIterations Then
                            nTotalIterations = (nTotalNumInputs \ moGA.Iterations + 1) * moGA.Iterations
                        End If
                    End If
                    If moGA.Manual OrElse nTotalNumInputs < nTotalIterations Then

                        sbMainStatus.Panels(0).Text = TL("Loading Short Data Samples.")
                        nNumDataSamples = GetDataSet(anSignalTypes, afData, afProfit, afAPR, anBarsInTrade, _
                                                     afSNR, afExcursion, afWildersRisk, afVBATarget, adStartDate, adEndDate, _
                                                     anRecord, asSymbols, nSignalShortInputs, False, dStartDataDateBT, dEndDateBT, nTotalNumUnFilteredSamples)
                        nLastIteration = 7

                        sbMainStatus.Panels(0).Text = TL("Rescaling and Discretizing Short Data Samples.")
                        If nNumDataSamples > 0 Then
                            ReDim afNE(nNumDataSamples - 1)
                            If Not moGA.Dynamic Then
                                dStartDataDateBT = Enumerable.Min(adStartDate)
                                dEndDateBT = Enumerable.Max(adStartDate)
                            End If
                            If moGA.RescaleDataSet(nSignalShortInputs, nNumDataSamples, bHasSymbols, bHasFilters, afData, False, anLookup) Then
                                nLastIteration = 8
                                sbMainStatus.Panels(0).Text = TL("Running Genetic Algorithm for Shorts.")
                                moGA.SaveGrid(nSignalShortInputs, False, dEndDateBT, False)

                                If Not bResume Then
                                    If nDynamic = 0 Then
                                        moGA.CreateInfoTable(False)
                                        moGA.CreateRulesTable(False, nSignalShortInputs, True)
                                        If moGA.Dynamic Then
                                            moGA.CreateStatsTable(False)
                                            moGA.CreateDisabledGenesTable(False)
                                        End If
                                    End If
                                    nTotalNumInputs = 0
                                End If
                                Call RunGA(dStartDataDateBT, dEndDateBT, afData, anLookup, afProfit, afAPR, anBarsInTrade, _
                                        afSNR, afExcursion, afWildersRisk, afVBATarget, _
                                        adStartDate, adEndDate, anRecord, asSymbols, nTotalNumUnFilteredSamples, False, nSignalShortInputs, bResume, bLastDynamicGA, _
                                        abRequiredShort, anFrequencyDomainShort, anFDStartShort, nTotalNumInputs, colGenes)
                                nLastIteration = 9
                                If moGA.Dynamic AndAlso mbStop Then
                                    If MsgBox(TL("Do you want to stop training all increments of this Dynamic GA?"), MsgBoxStyle.YesNo, TL("Stop")) = MsgBoxResult.Yes Then
                                        mbQuit = True
                                    End If
                                End If
                                ' Report statistics for shorts follow the same rule as for longs,
                                ' and they are skipped after a quit.
                                If (moGA.Dynamic OrElse colGenes.Count > 220) AndAlso Not mbQuit Then
                                    sbMainStatus.Panels(0).Text = TL("Calculating Report Statistics for Shorts.")
                                    moGA.SaveStats(aoInputs, False, dEndDateBT, True)
                                End If
                            End If
                        Else
                            If nTotalNumUnFilteredSamples = 0 Then
                                MsgBox("There are no data samples !", MsgBoxStyle.Exclamation, "No Data Samples")
                            Else
                                MsgBox("None of the samples pass the data filters!", MsgBoxStyle.Exclamation, "No Data Samples")
                            End If
                        End If

                        afData = Nothing
                        afProfit = Nothing
                        afAPR = Nothing
                        anBarsInTrade = Nothing
                        afSNR = Nothing
                        afExcursion = Nothing
                        afWildersRisk = Nothing
                        afVBATarget = Nothing
                        adStartDate = Nothing
                        adEndDate = Nothing
                        asSymbols = Nothing
                        anRecord = Nothing
                    End If
                End If


                ' A quit stops every remaining dynamic window.
                If mbQuit Then
                    Exit For
                End If
            Next nDynamic

            nLastIteration = 10

            ' Lets pending UI events finish before teardown. Setting mbQuit before Close stops the
            ' Closing handler from showing its abort message.
            goProcess.DoEvents(True)

            sbMainStatus.Dispose()

            mbQuit = True
            Close()
            nLastIteration = 11

        Catch ex As Exception
            ' Logs the progress marker and whether moGA was ever assigned, then rethrows the
            ' original exception.
            Call CallaRo.modOTError.Log("frmGARun.Run Label: {0}; {1}", nLastIteration, moGA Is Nothing)
            Throw
        Finally
            goProcess.PauseQueue(False)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the samples for one side from the GA's Access database into parallel arrays, and
    ''' returns the number of rows that pass the side's filter and date window. Gene columns are
    ''' stored 220 per table. Genes 1 to 220 come from the _Data table and higher genes from the
    ''' _Data2, _Data3 tables and so on. Only genes whose signal type serves this side are kept,
    ''' compacted in order into afData.
    ''' </summary>
    Private Function GetDataSet(ByVal anSigTypes() As enuAISignalType, ByRef afData()() As Single, _
                         ByRef afProfit() As Single, ByRef afAPR() As Single, ByRef anBarsInTrade() As Integer, _
                         ByRef afSNR() As Single, ByRef afExcursion() As Single, ByRef afWildersRisk() As Single, ByRef afVBATarget() As Single, _
                         ByRef adDates() As Date, ByRef adTargetDates() As Date, ByRef anRecord() As Integer, ByRef asSymbols() As String, _
                         ByVal nNumGenes As Integer, ByVal bLong As Boolean, ByVal dStartDate As Date, ByVal dEndDate As Date, _
                         ByRef nNumUnfilteredSamples As Integer) As Integer
        Dim oDB As PelviLix.CADOConnection
        Dim sSQL As String
        Dim sSQLData As String
        Dim sDatasetName As String = moGA.Name & "_Data"
        Dim sDatasetName2 As String
        Dim nDBNumDataSamples As Integer
        Dim nCount As Integer
        Dim i As Integer
        Dim nStartIx As Integer

        ' For a long side with an end date set, this gives "WHERE ([SignalType] = 0 OR
        ' [SignalType] = 1) AND FilterLong = True AND DATE >= #start# AND TargetDateLong < #end#
        ' ". A default (MinValue) end date drops the date part.
        Dim sWhere As String = "WHERE ([SignalType] = 0 OR [SignalType] = " & (If(bLong, 1, 2)) & ") AND Filter" & If(bLong, "Long", "Short") & " = True " & If(dEndDate <> Nothing, "AND DATE >= #" & DateFormatToUS(dStartDate) & "# AND TargetDate" & If(bLong, "Long", "Short") & " < #" & DateFormatToUS(dEndDate) & "# ", "")
        Dim i2 As Integer

        ' Opens the GA's database file at moGA.Path through the Jet OLE DB provider, with
        ' share-deny-none access.
        Dim sPath As String = "Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & moGA.Path
        oDB = New PelviLix.CADOConnection(sPath)

        Try
            oDB.Open()

            ' Counts the filtered rows to size the arrays. The unfiltered total lets the caller
            ' tell an empty table from one where every row fails the filters.
            sSQL = "SELECT Count(*) FROM [" & moGA.Name & "_Data] " & sWhere
            nDBNumDataSamples = CInt(oDB.ExecuteScalar(sSQL))

            sSQL = "SELECT Count(*) FROM [" & moGA.Name & "_Data] "
            nNumUnfilteredSamples = CInt(oDB.ExecuteScalar(sSQL))

            If nDBNumDataSamples > 0 Then
                ' Jagged array laid out gene first: afData(gene)(sample).
                ReDim afData(nNumGenes - 1)
                For nGene As Integer = 0 To nNumGenes - 1
                    ReDim afData(nGene)(nDBNumDataSamples - 1)
                Next nGene

                ReDim afProfit(nDBNumDataSamples - 1)
                ReDim afAPR(nDBNumDataSamples - 1)
                ReDim anBarsInTrade(nDBNumDataSamples - 1)
                ReDim afSNR(nDBNumDataSamples - 1)
                ReDim afExcursion(nDBNumDataSamples - 1)
                ReDim afWildersRisk(nDBNumDataSamples - 1)
                ReDim afVBATarget(nDBNumDataSamples - 1)
                ReDim adDates(nDBNumDataSamples - 1)
                ReDim adTargetDates(nDBNumDataSamples - 1)
                ReDim asSymbols(nDBNumDataSamples - 1)
                ReDim anRecord(nDBNumDataSamples - 1)

                ' Ordering by Rec gives every gene table the same row order, so sample index
                ' nCount refers to the same record in each table.
                sSQLData = "SELECT * FROM [" & moGA.Name & "_Data] " & sWhere & " ORDER By [Rec] ASC"
                Using oRS As OleDbDataReader = oDB.GetDataReader(sSQLData)
                    Do While oRS.Read()
                        ' Every target column is read from the long or short variant that matches
                        ' bLong.
                        afProfit(nCount) = CSng(oRS(If(bLong, "ProfitLong", "ProfitShort")))
                        afAPR(nCount) = CSng(oRS(If(bLong, "APRLong", "APRShort")))
                        anBarsInTrade(nCount) = CInt(oRS(If(bLong, "BarsInTradeLong", "BarsInTradeShort")))
                        afSNR(nCount) = CSng(oRS(If(bLong, "SNRLong", "SNRShort")))
                        afExcursion(nCount) = CSng(oRS(If(bLong, "ExcursionLong", "ExcursionShort")))
                        afWildersRisk(nCount) = CSng(oRS(If(bLong, "WildersRiskLong", "WildersRiskShort")))
                        afVBATarget(nCount) = CSng(oRS(If(bLong, "VBATargetLong", "VBATargetShort")))
                        adDates(nCount) = CDate(oRS("Date"))
                        adTargetDates(nCount) = CDate(oRS(If(bLong, "TargetDateLong", "targetDateShort")))
                        asSymbols(nCount) = CStr(oRS("Symbol"))
                        anRecord(nCount) = CInt(oRS("Rec"))

                        i = 0
                        ' Only genes 1 to 220 are read here, because the first table holds at most
                        ' 220 gene columns.
                        For nIx = 1 To Math.Min(moGA.Genes, 220)
                            If anSigTypes(nIx) = enuAISignalType.eLongShort Or anSigTypes(nIx) = If(bLong, enuAISignalType.eLong, enuAISignalType.eShort) Then
                                afData(i)(nCount) = CSng(oRS("Gene" & nIx))
                                i = i + 1
                            End If
                        Next

                        ' Status text updates every 250 rows to keep UI work low.
                        If nCount Mod 250 = 0 Then
                            sbMainStatus.Panels(0).Text = TL("Loading " & If(bLong, "Long", "Short") & " Data Samples (%1%).", Format(nCount / nDBNumDataSamples * 100, "#.0"))
                        End If
                        nCount = nCount + 1
                    Loop
                    sbMainStatus.Panels(0).Text = TL("Loading " & If(bLong, "Long", "Short") & " Data Samples (%1%).", Format(100, "#.0"))
                End Using
                ' i now holds how many genes the first table contributed, so the next table writes
                ' its genes after them.
                nStartIx = i
                i2 = 2
                ' Walks _Data2, _Data3 and so on until one is missing. Each table adds the next
                ' block of 220 genes.
                Do While oDB.TableExists(moGA.Name & "_Data" & i2.ToString)
                    sDatasetName2 = moGA.Name & "_Data" & i2.ToString
                    ' The extra table is joined to the main one on Rec and filtered by the same
                    ' WHERE clause, so it returns the same rows in the same order as the first
                    ' pass.
                    sSQLData = "SELECT [" & sDatasetName2 & "].*" & " FROM [" & sDatasetName2 & "] INNER JOIN [" & sDatasetName & "] ON [" & sDatasetName & "].Rec=[" & sDatasetName2 & "].Rec " & sWhere & " ORDER By [" & sDatasetName2 & "].[Rec] ASC"
                    Using oRS As OleDbDataReader = oDB.GetDataReader(sSQLData)
                        nCount = 0
                        Do While oRS.Read()
                            i = nStartIx
                            ' Table number i2 holds genes 220*(i2-1)+1 to 220*i2. For example,
                            ' with 500 genes, _Data3 covers genes 441 to 500.
                            For nIx = (220 * (i2 - 1) + 1) To Math.Min(moGA.Genes, i2 * 220)
                                If anSigTypes(nIx) = enuAISignalType.eLongShort Or anSigTypes(nIx) = If(bLong, enuAISignalType.eLong, enuAISignalType.eShort) Then
                                    afData(i)(nCount) = CSng(oRS("Gene" & nIx))
                                    i = i + 1
                                End If
                            Next

                            If nCount Mod 250 = 0 Then
                                sbMainStatus.Panels(0).Text = TL("Loading " & If(bLong, "Long", "Short") & " Data Samples " & i2 & " (%1%).", Format(nCount / nDBNumDataSamples * 100, "#.0"))
                            End If
                            nCount = nCount + 1
                        Loop
                        sbMainStatus.Panels(0).Text = TL("Loading " & If(bLong, "Long", "Short") & " Data Samples " & i2 & " (%1%).", Format(100, "#.0"))
                    End Using
                    nStartIx = i
                    i2 = i2 + 1
                Loop
                oDB.Close()
            End If

            GetDataSet = nDBNumDataSamples
        Finally
            ' Disposal runs even if a query throws.
            If oDB IsNot Nothing Then
                DirectCast(oDB, IDisposable).Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs the GA iteration loop for one side and one window. It builds the training data set and
    ''' any validation sets, prepares the population (loading stored rules on resume or surviving
    ''' rules in dynamic mode), then repeats tune, evolve, find hits, score, select, save and plot.
    ''' The loop ends on mbStop, or in non-manual mode once the iteration target is reached. A quit
    ''' deletes the run's tables afterwards.
    ''' </summary>
    Private Sub RunGA(ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef afDataSet()() As Single, ByVal anLookup(,) As System.Collections.Generic.List(Of Integer), _
                      ByVal afProfit() As Single, ByVal afAPR() As Single, ByVal anBarsInTrade() As Integer, _
                      ByVal afSNR() As Single, ByVal afExcursion() As Single, ByVal afWildersRisk() As Single, ByVal afVBATarget() As Single, ByVal adDates() As Date, _
                      ByVal adTargetDates() As Date, ByVal anRecord() As Integer, ByVal asSymbols() As String, ByVal nNumUnfilteredSamples As Integer, ByVal bLong As Boolean, ByVal nGenes As Integer, ByVal bResume As Boolean, ByVal bLastDynamicGA As Boolean, ByVal abRequired() As Boolean, _
                      ByVal anFrequencyDomain() As Integer, ByVal anFDStart() As Integer, ByVal nStartIteration As Integer, ByVal colGenes As Collection)
        Dim asDataSampleHitsBacktest As SortedList(Of String, CChromosome) = New SortedList(Of String, CChromosome)
        Dim oDataSet As CGADataSet
        Dim oValidationDataSet As CGADataSet
        Dim aoDataSets() As CGADataSet
        Dim sPriorProperty As SortedList(Of String, String) = New SortedList(Of String, String)
        Dim anHits() As List(Of Integer)
        Dim nIx As Integer
        Dim nDataSet As Integer
        Dim nIteration As Integer = 0
        Dim afAvgFitness() As Single = Nothing
        Dim afMaxFitness() As Single = Nothing
        Dim anNumRules() As Integer = Nothing
        Dim fCutOff As Single
        Dim nTotalIterations As Integer
        Dim dStartNow As DateTime
        Dim dNow As Date = DateAndTime.Now
        Dim dLastNow As Date = DateAndTime.Now
        Dim anNumDomainGenes() As Integer
        Dim nLastReinitIteration As Integer
        Dim nLastTotalNumRules As Integer
        Dim nDataSampCount As Integer
        Dim nTotalNumNoDNNSignalSamples As Integer
        Dim oSW_ResizeArrays As New Stopwatch
        Dim oSW_Evolve As New Stopwatch
        Dim oSW_FindHits As New Stopwatch
        Dim oSW_CalculateFitness As New Stopwatch
        Dim oSW_OrderByFitness As New Stopwatch
        Dim oSW_SelectNewGoodRules As New Stopwatch
        Dim oSW_CalculateAverageFitness As New Stopwatch
        Dim oSW_SaveNewRules As New Stopwatch
        Dim oSW_SaveInfo As New Stopwatch
        Dim oSW_Miscellaneous As New Stopwatch
        Dim oSW_DoReinject As New Stopwatch

        ' The larger of the discretization level and the GA's symbol and group counts. It is
        ' passed to each validation data set.
        nDataSampCount = Math.Max(moGA.Discretization, Math.Max(moGA.NumSymbols(), moGA.NumGroups()))
        oDataSet = New CGADataSet(anLookup, afDataSet, anRecord, asSymbols, adDates, adTargetDates, anBarsInTrade, afProfit, afAPR, _
                                  afSNR, afExcursion, afWildersRisk, afVBATarget, nNumUnfilteredSamples)
        ' With validation off, the training set also serves as the validation set, and it is the
        ' only entry in aoDataSets.
        oValidationDataSet = oDataSet
        ReDim aoDataSets(0)
        aoDataSets(0) = oDataSet
        ' Validation builds one validation set (index 0) plus mnNumValidationDataSets further sets
        ' (indices 1 to N), each derived from the full data set.
        If moGA.mbTraining_EnableValidation Then
            oValidationDataSet = New CGADataSet(moGA.mnDataSetValidationMethod, 0, moGA.mnNumValidationDataSets + 1, _
                                                moGA.mnValidationTrainingNumBars, moGA.mnValidateNumBars, oDataSet, nDataSampCount, nGenes)
            ReDim aoDataSets(moGA.mnNumValidationDataSets - 1)
            For nDataSet = 0 To moGA.mnNumValidationDataSets - 1
                aoDataSets(nDataSet) = New CGADataSet(moGA.mnDataSetValidationMethod, nDataSet + 1, moGA.mnNumValidationDataSets + 1, _
                                                 moGA.mnValidationTrainingNumBars, moGA.mnValidateNumBars, oDataSet, nDataSampCount, nGenes)
            Next
        End If

        ' Hit limits given as a percentage become absolute counts of the loaded samples. For
        ' example, 2000 samples at 0.05 give a minimum of 100 hits.
        If moGA.mbConstraintMinHitsAsPercentage Then
            moGA.ConstraintMinHits = CInt(oDataSet.mnNumSamplesAll * moGA.mfConstraintMinHitsPercentage)
            Me.txtHits.Text = moGA.ConstraintMinHits.ToString
        End If
        If moGA.mbConstraintMaxHitsAsPercentage Then
            moGA.ConstraintMaxHits = CInt(oDataSet.mnNumSamplesAll * moGA.mfConstraintMaxHitsPercentage)
            Me.txtMaxHits.Text = moGA.ConstraintMaxHits.ToString
        End If

        ' The flags are cleared here, so a Stop pressed before this point is ignored.
        mbQuit = False
        mbStop = False

        ' Counts how many genes share each gene's frequency domain. For example, domains [1,1,2]
        ' give [2,2,1], and the flag becomes True because some domain has more than one gene.
        ReDim anNumDomainGenes(nGenes - 1)
        Dim bAllFreqOnlyOneGeneTemp As Boolean
        For nGene = 0 To nGenes - 1
            For nGene2 = 0 To nGenes - 1
                If anFrequencyDomain(nGene2) = anFrequencyDomain(nGene) Then
                    anNumDomainGenes(nGene) += 1
                End If
            Next
            If anNumDomainGenes(nGene) > 1 Then
                bAllFreqOnlyOneGeneTemp = True
            End If
        Next

        ' On resume, stored rules that are marked as modified are checked again against the
        ' constraints before training continues.
        If bResume AndAlso moGA.ModifiedRulesExist(bLong) Then
            moGA.RecheckConstraints(bLong, dStartDate, dEndDate, oValidationDataSet, nGenes, colGenes)
        End If
        moGA.LoadTunedConstraints(bResume AndAlso moGA.AutomaticConstraintTuning)
        moGA.InitializePreTraining(nGenes)
        moGA.InitializePopulation(True, nGenes, bLong, abRequired, anFrequencyDomain, anNumDomainGenes, bAllFreqOnlyOneGeneTemp)

        'Intially calculate variables
        If bResume Then
            sbMainStatus.Panels(0).Text = TL("Loading existing " & If(bLong, "Long", "Short") & " Rules.")
            If nStartIteration > 0 Or moGA.AutoInputs Then
                ReDim afAvgFitness(nStartIteration)
                ReDim afMaxFitness(nStartIteration)
                ReDim anNumRules(nStartIteration)
                moGA.GetInfo(bLong, dEndDate, afAvgFitness, afMaxFitness, anNumRules)
                If anNumRules(nStartIteration) > 0 Or moGA.AutoInputs Then
                    moGA.LoadGoodRules(bLong, dEndDate, nGenes)
                End If
                nLastReinitIteration = nStartIteration
            End If
        ElseIf moGA.Dynamic Then
            sbMainStatus.Panels(0).Text = TL("Finding Surviving " & If(bLong, "Long", "Short") & " Rules.")
            moGA.FindSurvivingRules(bLong, oValidationDataSet, abRequired, nGenes, dStartDate, dEndDate, colGenes)
        End If

        nIteration = nStartIteration
        nTotalIterations = moGA.Iterations

        ' Same extension as in Run. Resuming at or past the target moves it to the next multiple
        ' of Iterations.
        If bResume AndAlso Not moGA.Dynamic AndAlso Not moGA.Manual AndAlso Not nStartIteration < nTotalIterations Then
            nTotalIterations = (nStartIteration \ moGA.Iterations + 1) * moGA.Iterations
        End If

        ' Draws the loaded history before the first new iteration.
        PlotCurve(bLong, nIteration, anNumRules, afAvgFitness, afMaxFitness)

        ' Rule count before training. nLastTotalNumRules is refreshed at each reinitialization.
        nTotalNumNoDNNSignalSamples = moGA.NumRulesFound
        nLastTotalNumRules = nTotalNumNoDNNSignalSamples
        dStartNow = DateAndTime.Now

        ' Shows the current constraint values next to the population averages. Labels for disabled
        ' constraints are hidden.
        Do
            lblTuneConstraintAPR.Text = Format(moGA.ConstraintMinAPR, "0.00")
            lblTuneConstraintEC.Text = Format(moGA.ConstraintMinEC, "0.00")
            lblTuneConstraintMinHits.Text = Format(moGA.ConstraintMinHits, "0")
            lblTuneConstraintHR.Text = Format(moGA.ConstraintMinHitRate, "0.0")
            lblTuneConstraintPPT.Text = Format(moGA.ConstraintMinProfit, "0.0")
            lblTuneConstraintUniqueness.Text = Format(moGA.ConstraintMinUniqueness, "0.0")
            lblTuneConstraintAPR.Visible = moGA.ConstraintMinAPREnabled
            lblTuneConstraintEC.Visible = moGA.ConstraintMinECEnabled
            lblTuneConstraintHR.Visible = moGA.ConstraintMinHitRateEnabled
            lblTuneConstraintPPT.Visible = moGA.ConstraintMinProfitEnabled
            lblTuneConstraintUniqueness.Visible = moGA.ConstraintMinUniquenessEnabled
            lblTuneAPR.Text = Format(moGA.AvgPopulationAPR(), "0.00")
            lblTuneEC.Text = Format(moGA.AvgPopulationEC(), "0.00")
            lblTuneHits.Text = Format(moGA.AvgPopulationHits(oValidationDataSet), "0")
            lblTuneHR.Text = Format(moGA.AvgPopulationHR(), "0.0")
            lblTunePPT.Text = Format(moGA.AvgPopulationPPT(), "0.0")
            lblTuneUniqueness.Text = Format(moGA.AvgPopulationUniqueness(), "0.0")
            lblTuneAPR.Visible = moGA.ConstraintMinAPREnabled
            lblTuneEC.Visible = moGA.ConstraintMinECEnabled
            lblTuneHR.Visible = moGA.ConstraintMinHitRateEnabled
            lblTunePPT.Visible = moGA.ConstraintMinProfitEnabled
            lblTuneUniqueness.Visible = moGA.ConstraintMinUniquenessEnabled

            oSW_ResizeArrays.Start()
            ' The history arrays grow by one slot per iteration, and the slot index equals the
            ' iteration number.
            nIteration = nIteration + 1
            'Allocate space for the new iteration
            ReDim Preserve afAvgFitness(nIteration), afMaxFitness(nIteration), anNumRules(nIteration)
            oSW_ResizeArrays.Stop()

            ' When tuning changes the constraints, the cached hit results are cleared, since they
            ' were scored under the old values.
            If moGA.AutomaticConstraintTuning Then
                If moGA.DoTuning(bLong, nIteration, anNumRules, oValidationDataSet, nStartIteration, nTotalIterations, nLastReinitIteration, moGA.Reinitialize) Then
                    asDataSampleHitsBacktest.Clear()
                End If
            End If

            ' Hit limits are scaled to the validation set's sample ratio. For example, 100 with a
            ' ratio of 0.5 becomes 50.
            moGA.ConstraintMinHitsAdjusted = CInt(moGA.ConstraintMinHits * oValidationDataSet.mfDataSampleRatio)
            moGA.ConstraintMaxHitsAdjusted = CInt(moGA.ConstraintMaxHits * oValidationDataSet.mfDataSampleRatio)

            oSW_Evolve.Start()
            moGA.Evolve(bLong, nGenes, abRequired, anFrequencyDomain, nIteration, anNumRules, nLastTotalNumRules)
            oSW_Evolve.Stop()

            oSW_FindHits.Start()
            anHits = moGA.FindHits(asDataSampleHitsBacktest, False, oValidationDataSet, nGenes)
            oSW_FindHits.Stop()

            oSW_CalculateFitness.Start()
            moGA.CalculateFitness(asDataSampleHitsBacktest, anHits, oValidationDataSet, nGenes, dStartDate, dEndDate)
            oSW_CalculateFitness.Stop()

            oSW_OrderByFitness.Start()
            ' OrderByFitness returns a cut-off fitness value. It is stored as this iteration's max
            ' fitness and shown in the status bar.
            fCutOff = moGA.OrderByFitness()
            oSW_OrderByFitness.Stop()

            oSW_SelectNewGoodRules.Start()
            moGA.SelectNewGoodRules(asDataSampleHitsBacktest, nGenes, dEndDate, dStartDate, oValidationDataSet, aoDataSets, oDataSet, abRequired)
            oSW_SelectNewGoodRules.Stop()

            oSW_CalculateAverageFitness.Start()
            afAvgFitness(nIteration) = moGA.CalculateAverageFitness()
            oSW_CalculateAverageFitness.Stop()

            oSW_SaveNewRules.Start()
            ' The last argument is True only on the first iteration of this call.
            moGA.SaveNewRules(bLong, nGenes, dEndDate, dStartDate, nIteration = nStartIteration + 1, colGenes)

            oSW_SaveNewRules.Stop()

            oSW_SaveInfo.Start()
            moGA.SaveInfo(bLong, True, False, nIteration, nIteration - nStartIteration, dEndDate, bLastDynamicGA, afAvgFitness(nIteration), fCutOff, moGA.NumRulesFound)
            oSW_SaveInfo.Stop()

            'Save our progress
            oSW_Miscellaneous.Start()
            ' Long results are also copied into the form fields, so that PlotCurve can show them
            ' again during the short phase.
            afMaxFitness(nIteration) = fCutOff
            anNumRules(nIteration) = moGA.NumRulesFound
            If bLong Then
                ReDim Preserve mafAvgFittestLong(nIteration)
                mafAvgFittestLong(nIteration) = afAvgFitness(nIteration)
                ReDim Preserve mafMaxFitnessLong(nIteration)
                mafMaxFitnessLong(nIteration) = afMaxFitness(nIteration)
                ReDim Preserve manNumRulesLong(nIteration)
                manNumRulesLong(nIteration) = anNumRules(nIteration)
                Me.mnLongIterations = nIteration
            End If


            ' Status text is written only while the status bar is still on a form.
            If sbMainStatus.FindForm IsNot Nothing Then
                sbMainStatus.Panels(0).Text = TL("Running GA for " & If(bLong, "Longs", "Shorts") & " - Iteration: " & nIteration & ". Fitness: " & Math.Round(afAvgFitness(nIteration), 2) & " %.")
                sbMainStatus.Panels(1).Text = TL("%1 rules found (%2).", moGA.NumRulesFound, Format(fCutOff, "#.00"))
            End If

            ' Plots every iteration below 100, then at every fifth iteration or when more than two
            ' seconds have passed. For example, iteration 151 one second after the last plot is
            ' skipped.
            If nIteration > 1 AndAlso (DateAndTime.Now.Subtract(dNow).TotalSeconds > 2 OrElse nIteration < 100 OrElse nIteration Mod 5 = 0) Then
                PlotCurve(bLong, nIteration, anNumRules, afAvgFitness, afMaxFitness)
                dNow = DateAndTime.Now
            End If
            oSW_Miscellaneous.Stop()

            oSW_DoReinject.Start()
            ' Reinitializes the population every Reinitialize iterations. For example, with 50
            ' this happens at iterations 50, 100 and so on. A Reinitialize of 0 makes
            ' IEEERemainder return NaN, so reinitialization never happens.
            If System.Math.IEEERemainder(nIteration, moGA.Reinitialize) = 0 Then
                moGA.InitializePopulation(False, nGenes, bLong, abRequired, anFrequencyDomain, anNumDomainGenes, bAllFreqOnlyOneGeneTemp)
                nLastReinitIteration = nIteration
                nLastTotalNumRules = moGA.NumRulesFound
            End If
            ' Limits the hit cache to about 15000 entries by clearing it completely.
            If asDataSampleHitsBacktest.Count > 15000 Then
                asDataSampleHitsBacktest.Clear()
            End If
            oSW_DoReinject.Stop()

            ' The phase timers restart every 100 iterations.
            If nIteration Mod 100 = 0 Then
                oSW_ResizeArrays.Reset()
                oSW_Evolve.Reset()
                oSW_FindHits.Reset()
                oSW_CalculateFitness.Reset()
                oSW_OrderByFitness.Reset()
                oSW_SelectNewGoodRules.Reset()
                oSW_CalculateAverageFitness.Reset()
                oSW_SaveNewRules.Reset()
                oSW_SaveInfo.Reset()
                oSW_Miscellaneous.Reset()
                oSW_DoReinject.Reset()
                dStartNow = DateAndTime.Now
            End If
            ' DoEvents lets the Stop and Reset buttons and the Closing handler run and set the
            ' flags that the Loop Until test below reads.
            goProcess.DoEvents(True)

        Loop Until mbStop Or (Not moGA.Manual And nIteration >= nTotalIterations)

        ' Tuned constraints are saved first, and then the original constraint values are restored.
        moGA.SaveTunedConstraints()
        moGA.RestoreConstraints()

        sbMainStatus.Panels(0).Text = "Saving Final Gene Stats"
        ' Final stats are saved with the last iteration's average fitness and cut-off.
        moGA.MarkAllInputsAsBeenUsed(bLong, colGenes)
        moGA.SaveInfo(bLong, False, True, nIteration, nIteration - nStartIteration, dEndDate, bLastDynamicGA, _
                      afAvgFitness(nIteration), fCutOff, moGA.NumRulesFound)
        sbMainStatus.Panels(0).Text = ""

        If moGA.UploadInputStatsEnabled AndAlso moGA.NumRulesFound > 0 Then
            moGA.SaveInputStatsToServer(nIx, bLong, colGenes, adDates, nIteration, nTotalNumNoDNNSignalSamples, nGenes, oDataSet)
            sbMainStatus.Panels(0).Text = ""
        End If

        ' A quit from Reset or from closing the form discards the grid, rules, info and stats
        ' tables for both sides.
        If mbQuit Then
            moGA.DeleteGridTable(True)
            moGA.DeleteGridTable(False)
            moGA.DeleteRulesTable(True, False, True)
            moGA.DeleteRulesTable(False, False, True)
            moGA.DeleteInfoTable(True)
            moGA.DeleteInfoTable(False)
            moGA.DeleteStatsTable(True)
            moGA.DeleteStatsTable(False)
        End If

    End Sub

    ''' <summary>
    ''' Redraws the chart. During the long phase it shows only the given long series. During the
    ''' short phase it shows the long history kept in the form fields plus the given short series.
    ''' </summary>
    Private Sub PlotCurve(ByVal bLong As Boolean, ByVal nIterations As Integer, ByVal anNumRules() As Integer, ByVal afAvgFitness() As Single, ByVal afMaxFitness() As Single)
        Dim sTitle As String
        Dim afNumRulesLong() As Single = Nothing
        Dim afNumRulesShort() As Single = Nothing

        Select Case moGA.FitnessType
            Case CGeneticAlgorithm.enuFitnessType.enuProfit : sTitle = TL("Profit per Trade")
            Case CGeneticAlgorithm.enuFitnessType.enuAPR : sTitle = TL("APR")
            Case CGeneticAlgorithm.enuFitnessType.enuHitRate : sTitle = TL("Hit Rate")
            Case CGeneticAlgorithm.enuFitnessType.enuSignalToNoise : sTitle = TL("Signal To Noise Ratio")
            Case CGeneticAlgorithm.enuFitnessType.enuExcursion : sTitle = TL("Profit vs. Excursion")
            Case CGeneticAlgorithm.enuFitnessType.enuWildersRisk : sTitle = TL("Signal vs. Wilders Risk")
            Case CGeneticAlgorithm.enuFitnessType.enuOmniLanguageFormula : sTitle = TL("OmniLanguage Formula")
            Case CGeneticAlgorithm.enuFitnessType.enuEquityCurve : sTitle = TL("Equity Curve")
            Case Else : sTitle = "?"
        End Select

        If bLong Then
            ' anNumRules is Nothing on a fresh run before the first iteration, so the series is
            ' passed as Nothing.
            If anNumRules IsNot Nothing Then
                ReDim afNumRulesLong(anNumRules.Length - 1)
                anNumRules.CopyTo(afNumRulesLong, 0)
            End If
            ctlCurvePlot1.Initialize(sTitle, TL("Rules Found"), TL("Iterations"), 0, False, nIterations, Nothing, afNumRulesLong, afAvgFitness, 0, Nothing, Nothing, False)
        Else
            ' The long series comes from the form fields, which are filled during the long phase
            ' or on resume.
            If manNumRulesLong IsNot Nothing Then
                ReDim afNumRulesLong(manNumRulesLong.Length - 1)
                manNumRulesLong.CopyTo(afNumRulesLong, 0)
            End If
            If anNumRules IsNot Nothing Then
                ReDim afNumRulesShort(anNumRules.Length - 1)
                anNumRules.CopyTo(afNumRulesShort, 0)
            End If
            ctlCurvePlot1.Initialize(sTitle, TL("Rules Found"), TL("Iterations"), 0, False, mnLongIterations, Nothing, afNumRulesLong, mafAvgFittestLong, nIterations, afNumRulesShort, afAvgFitness, False)
        End If
        ctlCurvePlot1.Refresh()
    End Sub

#End Region

End Class
