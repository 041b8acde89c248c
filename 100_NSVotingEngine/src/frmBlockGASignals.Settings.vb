' Moves genetic-algorithm settings between the moGA object and this form's controls in both
' directions. InitSettings fills the controls from moGA, and when mdelAddParam is Nothing it also
' enables each input from its check box or option. GetValues first collects genes, filters, stops
' and fitness options from the child editor controls, then sets oGA to moGA and has GetSettings
' copy every control value back into it. The validation and tuning values are not held in controls
' but in form fields, which carry them from InitSettings to GetSettings. mbWindows10 picks which
' last-date control both directions use, so they stay paired.
Imports CallaRo.frmBase
Imports System.Drawing.Imaging
Imports DaldeVex
Imports PelviLix

Partial Friend Class frmBlockGASignals
    Inherits CallaRo.frmBase


    ' **************************************************
    ' GA Variables
    ' **************************************************

    Private Sub InitSettings(bOnlyGASettings As Boolean)
        ' Set before the bOnlyGASettings branch so it is always loaded, because the later enabling
        ' of the population and mutation inputs reads chkAutomatic.Checked.
        chkAutomatic.Checked = moGA.Automatic

        ' When bOnlyGASettings is True, filters, run side, dynamic mode, data period, constraints
        ' and iterations are left as they are, and only the core GA parameters below are reloaded.
        If Not bOnlyGASettings Then

            ' Both options come from one boolean, so exactly one of the pair ends up checked.
            optFilterAll.Checked = Not moGA.ORFilters
            optFilterAny.Checked = moGA.ORFilters


            ' A RunFor value outside these three cases leaves the run-side options as they were.
            Select Case moGA.RunFor
                Case CGeneticAlgorithm.enuRunFor.Both
                    optBoth.Select()
                Case CGeneticAlgorithm.enuRunFor.Longs
                    optLongs.Select()
                Case CGeneticAlgorithm.enuRunFor.Shorts
                    optShorts.Select()
            End Select

            optStatic.Checked = Not moGA.Dynamic
            optDynamic.Checked = moGA.Dynamic
            ' DynamicStep is used directly as a list index, and GetSettings stores SelectedIndex
            ' back, so the list order must match the step values. A value outside -1 to Count-1
            ' makes SelectedIndex throw.
            lstDynamicStep.SelectedIndex = moGA.DynamicStep
            chkDynamicLockTrainedPeriods.Checked = moGA.DynamicLockTrainedPeriods


            optBacktest.Checked = Not moGA.DataPeriod
            optCustomDate.Checked = moGA.DataPeriod
            txtBarsPriorTo.Text = moGA.BarsPriorTo

            ' The same flag selects the control in GetSettings, so the date is read back from the
            ' control it was written to.
            If mbWindows10 Then
                txtLastDate.Text = moGA.LastDate
            Else
                tpLastDate.Text = moGA.LastDate
            End If

            chkAutomaticTuning.Checked = moGA.AutomaticConstraintTuning
            chkProfit.Checked = moGA.ConstraintMinProfitEnabled
            txtProfit.Text = moGA.ConstraintMinProfit
            chkAPR.Checked = moGA.ConstraintMinAPREnabled
            txtAPR.Text = moGA.ConstraintMinAPR
            chkMinHits.Checked = moGA.ConstraintMinHitsEnabled

            ' The "%" format multiplies by 100, so a stored fraction of 0.125 shows as "12.5%".
            ' GetSettings sees the "%" and divides by 100 to get 0.125 again. At most three
            ' decimals are kept, so 0.123456 shows as "12.346%".
            If moGA.mbConstraintMinHitsAsPercentage Then
                Me.txtMinHits.Text = Format$(moGA.mfConstraintMinHitsPercentage, "0.###%")
            Else
                txtMinHits.Text = moGA.ConstraintMinHits
            End If

            chkMaxHits.Checked = moGA.ConstraintMaxHitsEnabled

            If moGA.mbConstraintMaxHitsAsPercentage Then
                Me.txtMaxHits.Text = Format$(moGA.mfConstraintMaxHitsPercentage, "0.###%")
            Else
                txtMaxHits.Text = moGA.ConstraintMaxHits
            End If

            chkUniqueness.Checked = moGA.ConstraintMinUniquenessEnabled
            txtUniqueness.Text = moGA.ConstraintMinUniqueness
            chkHitRate.Checked = moGA.ConstraintMinHitRateEnabled
            txtHitRate.Text = moGA.ConstraintMinHitRate
            txtMinProfit.Text = moGA.ConstraintMinHRProfit
            chkMinEC.Checked = moGA.ConstraintMinECEnabled
            txtMinEC.Text = moGA.ConstraintMinEC
            chkMaxGenesEnabled.Checked = moGA.ConstraintMaxGenesEnabled

            optManual.Checked = moGA.Manual
            optMaxIter.Checked = Not moGA.Manual
            txtIterations.Text = moGA.Iterations
            txtReInitialize.Text = moGA.Reinitialize


            ' Enabled states are set only when mdelAddParam is Nothing. Otherwise each input keeps
            ' whatever enabled state it already had.
            If mdelAddParam Is Nothing Then
                txtBarsPriorTo.Enabled = moGA.DataPeriod
                If Me.mbWindows10 Then
                    txtLastDate.Enabled = moGA.DataPeriod
                Else
                    tpLastDate.Enabled = moGA.DataPeriod
                End If

                txtProfit.Enabled = chkProfit.Checked
                txtAPR.Enabled = chkAPR.Checked
                txtMinHits.Enabled = chkMinHits.Checked
                txtMaxHits.Enabled = chkMaxHits.Checked
                txtMaxGenes.Enabled = chkMaxGenesEnabled.Checked
                txtUniqueness.Enabled = chkUniqueness.Checked
                txtHitRate.Enabled = chkHitRate.Checked
                ' The minimum profit input follows the hit-rate check box because GetSettings
                ' writes ConstraintMinHRProfit only when the hit-rate constraint is enabled.
                txtMinProfit.Enabled = chkHitRate.Checked

                txtIterations.Enabled = Not optManual.Checked
            End If

        End If

        txtPopSize.Text = moGA.PopulationSize
        txtNumRules.Text = moGA.NoOfRules
        txtDiscretization.Text = moGA.Discretization
        txtMutation.Text = moGA.MutationRate
        chkDontCare.Checked = moGA.DontCare

        ' 1.0.1869.48862: check min
        txtMinGenes.Text = Math.Max(moGA.ConstraintMinNumActiveGenes, 1)
        txtMaxGenes.Text = moGA.ConstraintMaxNumActiveGenes

        chkCombineHits.Checked = moGA.CombineHits
        txtConsecutiveBars.Text = moGA.ConsecutiveBars

        optCombineBars.Checked = Not moGA.CombineUpToExit
        optCombineExit.Checked = moGA.CombineUpToExit

        chkFrequencyDomain.Checked = moGA.FrequencyDomain





        ' This gate sits outside the bOnlyGASettings branch, so these inputs track chkAutomatic on
        ' every load.
        If mdelAddParam Is Nothing Then
            txtPopSize.Enabled = Not chkAutomatic.Checked
            txtNumRules.Enabled = Not chkAutomatic.Checked
            txtDiscretization.Enabled = Not chkAutomatic.Checked
            txtMutation.Enabled = Not chkAutomatic.Checked
            chkDontCare.Enabled = Not chkAutomatic.Checked
        End If


        chkInternalValidation.Checked = moGA.mbTraining_EnableValidation
        ' These values live in form fields rather than controls. GetSettings writes them back to
        ' the GA exactly as they stand at that time.
        mnDataSetValidationMethod = moGA.mnDataSetValidationMethod
        mnNumValidationDataSets = moGA.mnNumValidationDataSets
        mnValidateNumBars = moGA.mnValidateNumBars
        mnValidationTrainNumBars = moGA.mnValidationTrainingNumBars
        mbTuning_TunePPT = moGA.mbTuning_TunePPT
        mbTuning_TuneHR = moGA.mbTuning_TuneHR
        mbTuning_TuneEC = moGA.mbTuning_TuneEC
        mbTuning_TuneAPR = moGA.mbTuning_TuneAPR
        mbTuning_TuneUniqueness = moGA.mbTuning_TuneUniqueness
        mbTuning_TuneHits = moGA.mbTuning_TuneHits


        ' If the ini file is missing, or it has no EnableAutoInputUI key, the auto-input UI stays
        ' disabled.
        Dim strIniPath As String = modAppUtils.UserAppPath & "\ARM6.ini"
        Dim bEnableAutoInputUI = False
        If modAppUtils.FileExists(strIniPath) Then
            bEnableAutoInputUI = CIni.LoadStringBooleanFromIni(strIniPath, "AutoInputs", "EnableAutoInputUI", False)
        End If

        chkUploadInputStats.Checked = moGA.UploadInputStatsEnabled
        ' The box is shown checked only when the UI is enabled. Because GetSettings saves
        ' chkAutoInputs.Checked, a disabled UI stores AutoInputs as False on the next save.
        chkAutoInputs.Checked = bEnableAutoInputUI AndAlso moGA.AutoInputs
        txtNumMaxInputs.Text = moGA.AutoInputsMaxInputs.ToString
        txtNumInputReplacement.Text = moGA.AutoInputsNumInputReplacement.ToString
        pnlAutoReplaceInputs.Visible = bEnableAutoInputUI

    End Sub

    ''' <summary>
    ''' The outputs are filled in order: genes, then filters, then target and stop settings from
    ''' ctlAITarget1, and only then are the GA fields set.
    ''' </summary>
    Public Overloads Sub GetValues(ByRef colGenes As Collection, ByRef colFilters As Collection, ByRef oStopNBar As CallaRo.CStopBase, ByRef oStopNPP As CallaRo.CStopBase, ByRef oGA As CGeneticAlgorithm, ByRef sVBATargetLong As String, ByRef sVBATargetShort As String)
        ctlAIEditor1.GetValues(colGenes)
        ctlAIDataFilters1.GetValues(colFilters)

        Dim nFitnessType As Integer
        Dim bRecencyWeighting As Boolean
        Dim fWeightingCoefficient As Single
        Dim bPenaltyFunction As Boolean
        Dim fPenaltyMultiplier As Single
        Dim fTargetValue As Single
        Dim nECMaxPositions As Integer

        ctlAITarget1.GetValues(oStopNBar, oStopNPP, nFitnessType, fTargetValue, sVBATargetLong, sVBATargetShort, nECMaxPositions,
                               bRecencyWeighting, fWeightingCoefficient, bPenaltyFunction, fPenaltyMultiplier)

        ' The fitness values and all the form settings below are applied to the object that oGA
        ' refers to after this assignment.
        oGA = moGA

        ' The fitness type comes back from the target control as an integer and is cast to the
        ' GA's enum.
        oGA.FitnessType = CType(nFitnessType, DaldeVex.CGeneticAlgorithm.enuFitnessType)
        oGA.ECMaxPositions = nECMaxPositions
        oGA.RecencyWeighting = bRecencyWeighting
        oGA.WeightingCoefficient = fWeightingCoefficient
        oGA.PenaltyFunction = bPenaltyFunction
        oGA.PenaltyMultiplier = fPenaltyMultiplier

        oGA.ReRun = chkRerun.Checked

        ' Runs last, so every control value is written after the target settings.
        GetSettings(oGA)

    End Sub

    ''' <summary>
    ''' Each setting is read from its control. BarsPriorTo, LastDate and Iterations are assigned
    ''' only when their text parses, so unparsable text keeps the earlier value. Constraint
    ''' thresholds are assigned only while their check box is enabled.
    ''' </summary>
    Private Sub GetSettings(oGA As CGeneticAlgorithm)
        oGA.AutomaticConstraintTuning = chkAutomaticTuning.Checked

        oGA.Automatic = chkAutomatic.Checked

        ' Select Case True takes the first checked option. If none is checked, it falls back to
        ' Both.
        Select Case True
            Case optBoth.Checked
                oGA.RunFor = CGeneticAlgorithm.enuRunFor.Both
            Case optLongs.Checked
                oGA.RunFor = CGeneticAlgorithm.enuRunFor.Longs
            Case optShorts.Checked
                oGA.RunFor = CGeneticAlgorithm.enuRunFor.Shorts
            Case Else
                oGA.RunFor = CGeneticAlgorithm.enuRunFor.Both
        End Select

        oGA.Dynamic = optDynamic.Checked
        oGA.DynamicStep = lstDynamicStep.SelectedIndex
        oGA.DynamicLockTrainedPeriods = chkDynamicLockTrainedPeriods.Checked

        oGA.DataPeriod = optCustomDate.Checked
        ' Non-numeric text keeps the earlier BarsPriorTo value.
        If IsNumeric(txtBarsPriorTo.Text) Then
            oGA.BarsPriorTo = txtBarsPriorTo.Text
        End If

        If Me.mbWindows10 Then
            If IsDate(txtLastDate.Text) Then
                oGA.LastDate = CDate(txtLastDate.Text)
            End If
        Else
            If IsDate(tpLastDate.Text) Then
                oGA.LastDate = CDate(tpLastDate.Text)
            End If
        End If

        oGA.AutomaticConstraintTuning = chkAutomaticTuning.Checked

        oGA.ConstraintMinProfitEnabled = chkProfit.Checked
        ' When disabled, the threshold is not overwritten, so the last stored value remains for
        ' when the constraint is turned on again.
        If oGA.ConstraintMinProfitEnabled Then
            oGA.ConstraintMinProfit = txtProfit.Text
        End If

        oGA.ConstraintMinAPREnabled = chkAPR.Checked
        If oGA.ConstraintMinAPREnabled Then
            oGA.ConstraintMinAPR = txtAPR.Text
        End If

        oGA.ConstraintMinHitsEnabled = chkMinHits.Checked
        If oGA.ConstraintMinHitsEnabled Then
            ' A "%" marks a percentage. "12.5%" becomes 12.5 / 100 = 0.125. Any other text left
            ' after "%" is removed makes CSng throw.
            If Me.txtMinHits.Text.Contains("%") Then
                oGA.mbConstraintMinHitsAsPercentage = True
                oGA.mfConstraintMinHitsPercentage = CSng(Me.txtMinHits.Text.Replace("%", "").Trim) / 100

            Else
                oGA.mbConstraintMinHitsAsPercentage = False
                oGA.ConstraintMinHits = txtMinHits.Text
            End If
        End If

        oGA.ConstraintMaxHitsEnabled = chkMaxHits.Checked
        If oGA.ConstraintMaxHitsEnabled Then
            If Me.txtMaxHits.Text.Contains("%") Then
                oGA.mbConstraintMaxHitsAsPercentage = True
                oGA.mfConstraintMaxHitsPercentage = CSng(Me.txtMaxHits.Text.Replace("%", "").Trim) / 100

            Else
                oGA.mbConstraintMaxHitsAsPercentage = False
                oGA.ConstraintMaxHits = txtMaxHits.Text
            End If
        End If

        oGA.ConstraintMinUniquenessEnabled = chkUniqueness.Checked
        If oGA.ConstraintMinUniquenessEnabled Then
            oGA.ConstraintMinUniqueness = txtUniqueness.Text
        End If

        oGA.ConstraintMinHitRateEnabled = chkHitRate.Checked
        ' Both the hit rate and the HR profit are gated by the hit-rate check box, matching the
        ' enabling done in InitSettings.
        If oGA.ConstraintMinHitRateEnabled Then
            oGA.ConstraintMinHitRate = txtHitRate.Text
            oGA.ConstraintMinHRProfit = txtMinProfit.Text
        End If

        oGA.ConstraintMinECEnabled = chkMinEC.Checked
        If oGA.ConstraintMinECEnabled Then
            oGA.ConstraintMinEC = txtMinEC.Text
        End If

        oGA.Manual = optManual.Checked

        ' Non-numeric text keeps the earlier iteration count.
        If IsNumeric(txtIterations.Text) Then
            oGA.Iterations = txtIterations.Text
        End If

        oGA.Reinitialize = txtReInitialize.Text

        oGA.PopulationSize = txtPopSize.Text
        oGA.NoOfRules = txtNumRules.Text
        oGA.Discretization = txtDiscretization.Text
        oGA.MutationRate = txtMutation.Text
        oGA.DontCare = chkDontCare.Checked
        ' CShort throws InvalidCastException on non-numeric text and OverflowException beyond
        ' -32768 to 32767.
        oGA.ConstraintMinNumActiveGenes = CShort(txtMinGenes.Text)
        oGA.ConstraintMaxNumActiveGenes = CShort(txtMaxGenes.Text)
        oGA.ConstraintMaxGenesEnabled = chkMaxGenesEnabled.Checked
        oGA.CombineHits = chkCombineHits.Checked
        oGA.ConsecutiveBars = txtConsecutiveBars.Text
        oGA.CombineUpToExit = optCombineExit.Checked

        oGA.FrequencyDomain = chkFrequencyDomain.Checked

        ' NEW STUFF IN 1869

        oGA.mbTraining_EnableValidation = chkInternalValidation.Checked
        ' These are the form-field values copied in by InitSettings.
        oGA.mnDataSetValidationMethod = mnDataSetValidationMethod
        oGA.mnNumValidationDataSets = mnNumValidationDataSets
        oGA.mnValidateNumBars = mnValidateNumBars
        oGA.mnValidationTrainingNumBars = mnValidationTrainNumBars
        oGA.mbTuning_TunePPT = mbTuning_TunePPT
        oGA.mbTuning_TuneHR = mbTuning_TuneHR
        oGA.mbTuning_TuneEC = mbTuning_TuneEC
        oGA.mbTuning_TuneAPR = mbTuning_TuneAPR
        oGA.mbTuning_TuneUniqueness = mbTuning_TuneUniqueness
        oGA.mbTuning_TuneHits = mbTuning_TuneHits
        ' End of new stuff in 1869

        oGA.ORFilters = optFilterAny.Checked

        ' AutoInputs is saved from the check box whether or not the auto-input panel is visible.
        oGA.UploadInputStatsEnabled = chkUploadInputStats.Checked
        oGA.AutoInputs = chkAutoInputs.Checked
        oGA.AutoInputsMaxInputs = txtNumMaxInputs.Text
        oGA.AutoInputsNumInputReplacement = txtNumInputReplacement.Text

    End Sub

End Class
