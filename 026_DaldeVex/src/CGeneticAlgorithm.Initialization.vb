' Sets up a genetic algorithm and saves its state. It serializes configuration fields under named
' keys, and reads and writes an ARM6.ini file in the user application folder. It applies default
' settings and builds a random starting population. InitializeSettings and SetGeneType prepare the
' fields and the per-gene type arrays that RandomizeGene reads. InitializePopulation fills every
' slot through CreateRandomChromosome, which randomizes each gene and then calls
' CheckFrequencyDomain so that at most one gene stays active in each run of genes sharing a
' frequency-domain number. In every chromosome, a gene value of -1 marks a gene as inactive.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports CallaRo.ExhaustiveIterator
Imports PelviLix
Imports System.Runtime.Serialization

Partial Public Class CGeneticAlgorithm
    Implements ISerializable

    ''' <summary>
    ''' Writes each configuration field into the serialization bag under its field name with an
    ''' explicit type. Any code that reads this data back must ask for the same keys and types. The
    ''' security attribute makes callers hold the SerializationFormatter permission before this
    ''' runs.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        'Need to save values that are important to the environment of the algorithm itself - can probably leave out the strategy stuff, except long/short settings
        With oData
            .AddValue("mnNumGenes", mnNumGenes, GetType(Short))
            ' The long and short grids are stored whole as two-dimensional Short arrays, so their
            ' dimensions travel with the data.
            .AddValue("mafGridLong", mafGridLong, GetType(Short(,)))
            .AddValue("mafGridShort", mafGridShort, GetType(Short(,)))
            ' The gene-type arrays are stored as arrays of enuGeneType. They are saved here
            ' because RandomizeGene reads them to decide each gene's value range.
            .AddValue("manTypeLong", manTypeLong, GetType(enuGeneType()))
            .AddValue("manTypeShort", manTypeShort, GetType(enuGeneType()))
            .AddValue("mnDiscretization", mnDiscretization, GetType(Short))
            .AddValue("mbManual", mbManual, GetType(Boolean))
            .AddValue("mnNoOfRules", mnNoOfRules, GetType(Short))
            .AddValue("mnPopulationSize", mnPopulationSize, GetType(Short))
            .AddValue("mnIterations", mnIterations, GetType(Integer))
            .AddValue("mnReinitialize", mnReinitialize, GetType(Integer))
            .AddValue("mbCombineHits", mbCombineHits, GetType(Boolean))
            .AddValue("mbCombineUpToExit", mbCombineUpToExit, GetType(Boolean))
            .AddValue("mnConsecutiveBars", mnConsecutiveBars, GetType(Integer))
            .AddValue("mbFrequencyDomain", mbFrequencyDomain, GetType(Boolean))
            .AddValue("mnRunFor", mnRunFor, GetType(enuRunFor))
            .AddValue("mbDynamic", mbDynamic, GetType(Boolean))
            .AddValue("mnDynamicStep", mnDynamicStep, GetType(Integer))
            .AddValue("mbDynamicLockTrainedPeriods", mbDynamicLockTrainedPeriods, GetType(Boolean))
            .AddValue("mbDontCare", mbDontCare, GetType(Boolean))
            .AddValue("mbDataPeriod", mbDataPeriod, GetType(Boolean))
            .AddValue("mnBarsPriorTo", mnBarsPriorTo, GetType(Integer))
            ' Stored as DateTime; InitializeSettings fills it from the profile ini or today's date
            ' when bConstraints is True.
            .AddValue("mdLastDate", mdLastDate, GetType(DateTime))
            .AddValue("mnMutationRate", mnMutationRate, GetType(Short))
            .AddValue("mnFitnessType", mnFitnessType, GetType(enuFitnessType))
            .AddValue("mbRecencyWeighting", mbRecencyWeighting, GetType(Boolean))
            .AddValue("mfWeightingCoefficient", mfWeightingCoefficient, GetType(Single))
            .AddValue("mbPenaltyFunction", mbPenaltyFunction, GetType(Boolean))
            .AddValue("mfPenaltyMultiplier", mfPenaltyMultiplier, GetType(Single))
            .AddValue("mbORFilters", mbORFilters, GetType(Boolean))
            .AddValue("mfConstraintMinProfit", mfConstraintMinProfit, GetType(Single))
            .AddValue("mfConstraintMinAPR", mfConstraintMinAPR, GetType(Single))
            .AddValue("mnConstraintMinHits", mnConstraintMinHits, GetType(Integer))
            .AddValue("mnConstraintMaxHits", mnConstraintMaxHits, GetType(Integer))
            .AddValue("mfConstraintMinHitRate", mfConstraintMinHitRate, GetType(Single))
            .AddValue("mfConstraintMaxExcursion", mfConstraintMaxExcursion, GetType(Single))
            .AddValue("mnConstraintMinNumActiveGenes", mnConstraintMinNumActiveGenes, GetType(Integer))
            .AddValue("mnConstraintMaxNumActiveGenes", mnConstraintMaxNumActiveGenes, GetType(Integer))
            .AddValue("mfConstraintMinHRProfit", mfConstraintMinHRProfit, GetType(Single))
            .AddValue("mfConstraintMinUniqueness", mfConstraintMinUniqueness, GetType(Single))
            .AddValue("mfConstraintMinEC", mfConstraintMinEC, GetType(Single))
            .AddValue("mbConstraintMinProfitEnabled", mbConstraintMinProfitEnabled, GetType(Boolean))
            .AddValue("mbConstraintMinAPREnabled", mbConstraintMinAPREnabled, GetType(Boolean))
            .AddValue("mbConstraintMinHitsEnabled", mbConstraintMinHitsEnabled, GetType(Boolean))
            .AddValue("mbConstraintMaxHitsEnabled", mbConstraintMaxHitsEnabled, GetType(Boolean))
            .AddValue("mbConstraintMaxGenesEnabled", mbConstraintMaxGenesEnabled, GetType(Boolean))
            .AddValue("mbConstraintMinHitRateEnabled", mbConstraintMinHitRateEnabled, GetType(Boolean))
            .AddValue("mbConstraintMaxExcursionEnabled", mbConstraintMaxExcursionEnabled, GetType(Boolean))
            .AddValue("mbConstraintMinUniquenessEnabled", mbConstraintMinUniquenessEnabled, GetType(Boolean))
            .AddValue("mbConstraintMinECEnabled", mbConstraintMinECEnabled, GetType(Boolean))
            .AddValue("mbAutoDisableGenes", mbAutoDisableGenes, GetType(Boolean))
            .AddValue("mfAutoDisablePercent", mfAutoDisablePercent, GetType(Single))
            .AddValue("mbAutoDisableHighest", mbAutoDisableHighest, GetType(Boolean))
            .AddValue("mnAutoDisableMetric", mnAutoDisableMetric, GetType(Integer))
            .AddValue("mbShowDisableLong", mbShowDisableLong, GetType(Boolean))
            .AddValue("mfFilterProfit", mfFilterProfit, GetType(Single))
            .AddValue("mfFilterAPR", mfFilterAPR, GetType(Single))
            .AddValue("mnFilterHits", mnFilterHits, GetType(Integer))
            .AddValue("mfFilterHitRate", mfFilterHitRate, GetType(Single))
            .AddValue("mnFilterMinNumActiveGenes", mnFilterMinNumActiveGenes, GetType(Integer))
            .AddValue("mnFilterMaxNumActiveGenes", mnFilterMaxNumActiveGenes, GetType(Integer))
            .AddValue("mfFilterMinExcursion", mfFilterMinExcursion, GetType(Single))
            .AddValue("mfFilterMinWildersRisk", mfFilterMinWildersRisk, GetType(Single))
            .AddValue("mfFilterMinSNR", mfFilterMinSNR, GetType(Single))
            .AddValue("mfFilterMinBarsInTrade", mfFilterMinBarsInTrade, GetType(Single))
            .AddValue("mfFilterMaxBarsInTrade", mfFilterMaxBarsInTrade, GetType(Single))
            .AddValue("mfFilterStdDev", mfFilterStdDev, GetType(Single))
            .AddValue("mfFilterMinUniqueness", mfFilterMinUniqueness, GetType(Single))
            .AddValue("mfDesiredSignals", mfDesiredSignals, GetType(Single))
            .AddValue("mbFilterProfitEnabled", mbFilterProfitEnabled, GetType(Boolean))
            .AddValue("mbFilterAPREnabled", mbFilterAPREnabled, GetType(Boolean))
            .AddValue("mbFilterHitsEnabled", mbFilterHitsEnabled, GetType(Boolean))
            .AddValue("mbFilterHitRateEnabled", mbFilterHitRateEnabled, GetType(Boolean))
            .AddValue("mbFilterMinNumActiveGenesEnabled", mbFilterMinNumActiveGenesEnabled, GetType(Boolean))
            .AddValue("mbFilterMaxNumActiveGenesEnabled", mbFilterMaxNumActiveGenesEnabled, GetType(Boolean))
            .AddValue("mbFilterMinExcursionEnabled", mbFilterMinExcursionEnabled, GetType(Boolean))
            .AddValue("mbFilterMinWildersRiskEnabled", mbFilterMinWildersRiskEnabled, GetType(Boolean))
            .AddValue("mbFilterMinSNREnabled", mbFilterMinSNREnabled, GetType(Boolean))
            .AddValue("mbFilterMinBarsInTradeEnabled", mbFilterMinBarsInTradeEnabled, GetType(Boolean))
            .AddValue("mbFilterMaxBarsInTradeEnabled", mbFilterMaxBarsInTradeEnabled, GetType(Boolean))
            .AddValue("mbFilterStdDevEnabled", mbFilterStdDevEnabled, GetType(Boolean))
            .AddValue("mbFilterMinUniquenessEnabled", mbFilterMinUniquenessEnabled, GetType(Boolean))
            .AddValue("mbAutomaticAdjustment", mbAutomaticAdjustment, GetType(Boolean))
            .AddValue("mnAutomaticMetric", mnAutomaticMetric, GetType(enuGALookupType))
            .AddValue("mbTraining_EnableValidation", mbTraining_EnableValidation, GetType(Boolean))
            ' The enum is converted with CInt and stored as Integer, so a reader gets an Integer
            ' and must cast it back to CGADataSet.EnumDataSetMethod.
            .AddValue("mnDataSetValidationMethod", CInt(mnDataSetValidationMethod), GetType(Integer))
            .AddValue("mnNumValidationDataSets", mnNumValidationDataSets, GetType(Integer))
            .AddValue("mnValidateNumBars", mnValidateNumBars, GetType(Integer))
            .AddValue("mnValidationTrainingNumBars", mnValidationTrainingNumBars, GetType(Integer))
            .AddValue("mbUploadInputStats", mbUploadInputStats, GetType(Boolean))
            .AddValue("mbAutoInputs", mbAutoInputs, GetType(Boolean))
            .AddValue("mnAutoInputsMaxInputs", mnAutoInputsMaxInputs, GetType(Integer))
            .AddValue("mnAutoInputsNumInputReplacement", mnAutoInputsNumInputReplacement, GetType(Integer))
        End With
    End Sub

    ''' <summary>
    ''' Copies tuning values from ARM6.ini into fields. If the file is missing, nothing is read and
    ''' each field keeps its current value. Reads run in order inside one Try, so a bad entry stops
    ''' the remaining reads, leaves the later fields as they were, and shows a message box with the
    ''' exception text instead of throwing.
    ''' </summary>
    Public Sub LoadInternalSettings()
        Dim sFilename As String

        sFilename = modAppUtils.UserAppPath & "\ARM6.ini"
        If modAppUtils.FileExists(sFilename) Then
            Try
                'Research
                mfGeneReduction_MinDeltaFitnessPerc = CSng(CIni.LoadStringFromIni(sFilename, "InputReduction", "MinDeltaFitnessPercent", "0")) / 100
                ' Analyze is True if the boolean reader says so or if the raw text trimmed equals
                ' "1", so both boolean text and 1 are accepted. With both defaults set to True or
                ' "1", a missing key yields True.
                mbGeneReduction_Analyze = CIni.LoadStringBooleanFromIni(sFilename, "InputReduction", "Analyze", True) Or CIni.LoadStringFromIni(sFilename, "InputReduction", "Analyze", "1").Trim = "1"
                mbGeneReduction_Remove = CIni.LoadStringBooleanFromIni(sFilename, "InputReduction", "Remove", True)
                ' Dump uses the same two-reader test, but both defaults are off, so a missing key
                ' leaves logging False.
                mbGeneReduction_Log = CIni.LoadStringBooleanFromIni(sFilename, "InputReduction", "Dump", False) Or CIni.LoadStringFromIni(sFilename, "InputReduction", "Dump", "0").Trim = "1"
                mbAutoInputs_Log = CIni.LoadStringBooleanFromIni(sFilename, "AutoInputs", "DebugAutoInput", False)
                ' The percent is parsed with CInt and divided by 100.0F. The default "40" gives
                ' 0.4, and a non-integer text such as "4x" throws into the Catch.
                mfAutoInputs_ExploratoryPercent = CInt(CIni.LoadStringFromIni(sFilename, "AutoInputs", "ExploratoryPercent", "40")) / 100.0F
                mbAutoInputs_DeleteByUsedStatistic = CIni.LoadStringBooleanFromIni(sFilename, "AutoInputs", "DeleteByUsedStatistic", False)
                ' Table numbers are stored as the integer of an enum value and assigned from a
                ' string. With Option Strict Off, that string is converted implicitly when
                ' assigned, so non-numeric text throws here.
                mnAutoInputs_SaveToTable = CIni.LoadStringFromIni(sFilename, "AutoInputs", "SaveToTable", CInt(CGAServer.enuTable.enuAGATS).ToString)
                mnAutoInputs_DownloadTable = CIni.LoadStringFromIni(sFilename, "AutoInputs", "DownloadTable", CInt(CGAServer.enuTable.enuAGATS).ToString)
                mnEvolve_KickSurvivorsNumIterations = CIni.LoadStringFromIni(sFilename, "Evolve", "KickSurvivorsNumIterations", "100")
                mnEvolve_KickSurvivorsMinRules = CIni.LoadStringFromIni(sFilename, "Evolve", "KickSurvivorsMinRules", "10")
                ' Same percent-to-fraction rule as above: the default "10" becomes 0.1.
                mfEvolve_RuleCrossoverPercent = CInt(CIni.LoadStringFromIni(sFilename, "Evolve", "RuleCrossoverPercent", "10")) / 100.0F
                mbFilterInTrade = CIni.LoadStringBooleanFromIni(sFilename, "Evolve", "FilterInTrade", False)
                mnTuning_MinRulesFoundToEnableTuning = CIni.LoadStringFromIni(sFilename, "Tuning", "MinRulesFoundToEnableTuning", "100")
                mnTuning_DeltaRules = CIni.LoadStringFromIni(sFilename, "Tuning", "DeltaRules", "20")
                mnTuning_DeltaIterations = CIni.LoadStringFromIni(sFilename, "Tuning", "DeltaIterations", "10")
                mnTuning_PopulationIndex = CIni.LoadStringFromIni(sFilename, "Tuning", "PopulationIndex", "20")
                mnTuning_RestoreAfterNIterations = CIni.LoadStringFromIni(sFilename, "Tuning", "RestoreAfterNIterations", "100")
                ' The default is the integer value of enuTuningMode.enuWeighted, written as text.
                mnTuningMethod_HitsHR = CIni.LoadStringFromIni(sFilename, "Tuning", "TuningMethod", CInt(CGeneticAlgorithm.enuTuningMode.enuWeighted).ToString)
                mnTuning_HRMax = CIni.LoadStringFromIni(sFilename, "Tuning", "MaxHR", "95")
                mnTuning_HRIncrement = CIni.LoadStringFromIni(sFilename, "Tuning", "IncrementHR", "5")
                ' The text "False" or "True" is converted implicitly to the Boolean field, so
                ' other text throws into the Catch.
                mbTuning_BasedOnReset = CIni.LoadStringFromIni(sFilename, "Tuning", "RatchetRangeBasedOnReset", "False")
            Catch ex As Exception
                MsgBox("Exception while loading ARM6.ini. Please check the format: " & ex.ToString)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Writes back only the values that differ from what the ini currently yields. A new instance
    ''' loads the file, so goDefault holds the file's values, or that instance's own defaults where
    ''' the file or key is missing. Keys whose values match are left untouched in the file.
    ''' </summary>
    Public Sub SaveInternalSettings()
        Dim goDefault As New CGeneticAlgorithm
        Dim sFilename As String

        ' goDefault must load before the comparisons, or each field would be compared with an
        ' unloaded value.
        goDefault.LoadInternalSettings()
        sFilename = modAppUtils.UserAppPath & "\ARM6.ini"

        'Research
        If mfGeneReduction_MinDeltaFitnessPerc <> goDefault.mfGeneReduction_MinDeltaFitnessPerc Then CIni.SaveStringToIni(sFilename, "InputReduction", "MinDeltaFitnessPercent", CInt(mfGeneReduction_MinDeltaFitnessPerc * 100).ToString)
        If mbGeneReduction_Log <> goDefault.mbGeneReduction_Log Then CIni.SaveStringBooleanToIni(sFilename, "InputReduction", "Dump", mbGeneReduction_Log)
        If mbAutoInputs_Log <> goDefault.mbAutoInputs_Log Then CIni.SaveStringBooleanToIni(sFilename, "AutoInputs", "DebugAutoInput", mbAutoInputs_Log)
        ' For example, 0.4F * 100 comes to about 40.0000006, and CInt rounds it to 40, so the
        ' round trip with the load step keeps the value 40.
        If mfAutoInputs_ExploratoryPercent <> goDefault.mfAutoInputs_ExploratoryPercent Then CIni.SaveStringToIni(sFilename, "AutoInputs", "ExploratoryPercent", CInt(mfAutoInputs_ExploratoryPercent * 100).ToString)
        If mbAutoInputs_DeleteByUsedStatistic <> goDefault.mbAutoInputs_DeleteByUsedStatistic Then CIni.SaveStringBooleanToIni(sFilename, "AutoInputs", "DeleteByUsedStatistic", mbAutoInputs_DeleteByUsedStatistic)
        If mnEvolve_KickSurvivorsNumIterations <> goDefault.mnEvolve_KickSurvivorsNumIterations Then CIni.SaveStringToIni(sFilename, "Evolve", "KickSurvivorsNumIterations", mnEvolve_KickSurvivorsNumIterations.ToString)
        If mnEvolve_KickSurvivorsMinRules <> goDefault.mnEvolve_KickSurvivorsMinRules Then CIni.SaveStringToIni(sFilename, "Evolve", "KickSurvivorsMinRules", mnEvolve_KickSurvivorsMinRules.ToString)
        If mfEvolve_RuleCrossoverPercent <> goDefault.mfEvolve_RuleCrossoverPercent Then CIni.SaveStringToIni(sFilename, "Evolve", "RuleCrossoverPercent", CInt(mfEvolve_RuleCrossoverPercent * 100).ToString)
        If mbFilterInTrade <> goDefault.mbFilterInTrade Then CIni.SaveStringBooleanToIni(sFilename, "Evolve", "FilterInTrade", mbFilterInTrade)
        If mnTuning_MinRulesFoundToEnableTuning <> goDefault.mnTuning_MinRulesFoundToEnableTuning Then CIni.SaveStringToIni(sFilename, "Tuning", "MinRulesFoundToEnableTuning", mnTuning_MinRulesFoundToEnableTuning.ToString)
        If mnTuning_DeltaRules <> goDefault.mnTuning_DeltaRules Then CIni.SaveStringToIni(sFilename, "Tuning", "DeltaRules", mnTuning_DeltaRules.ToString)
        If mnTuning_DeltaIterations <> goDefault.mnTuning_DeltaIterations Then CIni.SaveStringToIni(sFilename, "Tuning", "DeltaIterations", mnTuning_DeltaIterations.ToString)
        If mnTuning_PopulationIndex <> goDefault.mnTuning_PopulationIndex Then CIni.SaveStringToIni(sFilename, "Tuning", "PopulationIndex", mnTuning_PopulationIndex.ToString)
        If mnTuning_RestoreAfterNIterations <> goDefault.mnTuning_RestoreAfterNIterations Then CIni.SaveStringToIni(sFilename, "Tuning", "RestoreAfterNIterations", mnTuning_RestoreAfterNIterations.ToString)
    End Sub
    ''' <summary>
    ''' Resets the algorithm to default settings. bConstraints decides whether run-length, date and
    ''' constraint fields are reset as well. nNumFDs, read as a count of frequency domains, sizes
    ''' the discretization and the minimum number of active genes.
    ''' </summary>
    Public Sub InitializeSettings(ByVal bConstraints As Boolean, ByVal nNumFDs As Integer)
        mnNumGenes = Genes
        mbAutomatic = True
        mbAutomaticConstraintTuning = True
        mnECMaxPositions = 1
        mbDynamic = False
        mnDynamicStep = enuDynamicStepType.enuQuarterly
        mbDynamicLockTrainedPeriods = True
        mbDontCare = True
        mnNoOfRules = 100
        ' The / operator gives floating division, and the result is assigned to a Short with
        ' implicit rounding. For example, nNumFDs 30 gives 8 - 1 = 7. nNumFDs 18 gives 7.5, which
        ' rounds to 8. nNumFDs 102 or more is held at 4 by Math.Max. Counts below 6 give about 8,
        ' for example 0 gives 8.25, which rounds to 8.
        mnDiscretization = Math.Max(4, 8 - (nNumFDs - 6) / 24)

        'Default values
        mnMutationRate = 20
        ' Together with mnNoOfRules, this sets the size of the population array; for example, 1000
        ' + 100 gives 1100 chromosomes.
        mnPopulationSize = 1000
        ' mbDontCare was set True above, so the minimum becomes 3 capped by nNumFDs. For example,
        ' 2 frequency domains gives a minimum of 2.
        If mbDontCare Then
            mnConstraintMinNumActiveGenes = Math.Min(3, nNumFDs)
        Else
            mnConstraintMinNumActiveGenes = 1
        End If
        ' CreateRandomChromosome only checks this upper bound when mbConstraintMaxGenesEnabled is
        ' True.
        mnConstraintMaxNumActiveGenes = 5

        mbCombineHits = True
        mnConsecutiveBars = 2
        mbCombineUpToExit = True
        mbFrequencyDomain = True

        ' Only with bConstraints are the run, date and constraint fields given defaults. Otherwise
        ' they keep their existing values.
        If bConstraints Then
            mbManual = False
            mnIterations = 1000
            mnReinitialize = 1000
            mbDataPeriod = False
            ' goProfileIni may be Nothing, in which case today's date is used. Otherwise the
            ' profile's fixed end date is read, with today as the fallback.
            If Not goProfileIni Is Nothing Then
                mdLastDate = goProfileIni.LoadData("Time Periods", "FixedEndDate", Today)
            Else
                mdLastDate = Today
            End If
            mnBarsPriorTo = 1000
            mnRunFor = enuRunFor.enuBoth
            mbConstraintMinHitRateEnabled = True
            mfConstraintMinHitRate = 50
            mbConstraintMinHitsAsPercentage = False
            mfConstraintMinHRProfit = 0
            mbConstraintMinHitsEnabled = True
            mnConstraintMinHits = 10
            mbConstraintMaxHitsEnabled = False
            mbConstraintMaxGenesEnabled = False
            mbConstraintMaxHitsAsPercentage = False
            mnConstraintMaxHits = 1000
            mbConstraintMinProfitEnabled = True
            mfConstraintMinProfit = 2
            mbConstraintMaxExcursionEnabled = False
            mfConstraintMaxExcursion = 10
            mbConstraintMinUniquenessEnabled = False
            mfConstraintMinUniqueness = 50
            mbConstraintMinECEnabled = False
            mfConstraintMinEC = 0
        End If

        'Training Settings
        mbTraining_EnableValidation = False 'Default to our EA not worrying about a Validation dataset during training
        ' Validation defaults to a single time-slice set of 20 bars, used only if validation is
        ' turned on.
        mnDataSetValidationMethod = CGADataSet.EnumDataSetMethod.enuTimeSlices
        mnNumValidationDataSets = 1
        mnValidateNumBars = 20
        mnValidationTrainingNumBars = 20

        mbUploadInputStats = True

        mbAutoInputs = False
        mnAutoInputsMaxInputs = 50
        mnAutoInputsNumInputReplacement = 10
    End Sub
    ''' <summary>
    ''' Builds the starting population. The array holds mnPopulationSize + mnNoOfRules slots, each
    ''' filled with a random chromosome, so InitializeSettings or a load must set both sizes first.
    ''' abRequired and anFrequencyDomain need at least nGenes entries, and SetGeneType must have
    ''' filled the type array for this side.
    ''' </summary>
    Public Sub InitializePopulation(ByVal bResetRules As Boolean, ByVal nGenes As Integer, ByVal bLong As Boolean, ByVal abRequired() As Boolean, ByVal anFrequencyDomain() As Integer, ByVal anFDCount() As Integer, ByVal bAnyFD As Boolean)
        Dim nChromosome As Integer


        'Create a new chromosome object for each member of the population
        ReDim matPopulation(mnPopulationSize + mnNoOfRules - 1)


        ' bResetRules clears the saved good rules and the found count. Without it, rules kept from
        ' an earlier run survive the new population.
        If bResetRules Then
            'Clear out the list of saved rules for Evolve
            matGoodRules = Nothing 'Rules that were saved
            ' The array is re-created empty rather than left as Nothing, so code that reads its
            ' bounds sees UBound -1 instead of a null reference.
            ReDim matGoodRules(-1)
            mnRulesFound = 0
        End If

        'Randomly create the chromosomes in the population
        Randomize()
        For nChromosome = 0 To mnPopulationSize + mnNoOfRules - 1
            matPopulation(nChromosome) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
        Next
    End Sub
    ''' <summary>
    ''' Sizes the per-gene statistics arrays to nNumGenes. ReDim without Preserve discards earlier
    ''' contents, so each call starts the counts fresh.
    ''' </summary>
    Public Sub InitializePreTraining(ByVal nNumGenes As Integer)
        ReDim manGeneUsedCount(nNumGenes - 1)
        ReDim manGeneDeleteCount(nNumGenes - 1)
        ReDim malistGeneDeleteEffect(nNumGenes - 1)
    End Sub
    ''' <summary>
    ''' Makes one random chromosome for the long or short side. It randomizes every gene, enforces
    ''' one active gene per frequency domain, and then checks the active-gene count. Up to nine
    ''' attempts are retried if the count breaks the rules, and the tenth is accepted whatever it
    ''' holds.
    ''' </summary>
    Private Function CreateRandomChromosome(ByVal nNumGenes As Integer, _
            ByVal bLong As Boolean, ByVal abRequired() As Boolean, ByVal anFrequencyDomain() As Integer) As CChromosome
        Dim nGene As Integer
        Dim oChromosome As New CChromosome(bLong)
        Dim n As Integer
        Dim bCheck As Boolean
        Dim bDone As Boolean

        ' Genes must be sized before RandomizeGene writes to an index.
        ReDim oChromosome.Genes(nNumGenes - 1)
        Do
            n += 1
            For nGene = 0 To nNumGenes - 1
                RandomizeGene(oChromosome, nGene, bLong, nNumGenes, abRequired(nGene))
            Next
            ' The frequency-domain pass comes after every gene is drawn, since it needs all active
            ' genes of a domain to pick one survivor.
            CheckFrequencyDomain(oChromosome, nNumGenes, anFrequencyDomain)
            ' Reset runs before NumActiveGenes is read below.
            oChromosome.Reset()

            ' Attempts 1 to 9 are retried if no gene is active, or if don't-care is on and the
            ' count falls below the minimum. They are also retried if don't-care and the max-genes
            ' constraint are on and the count is above the maximum. For example, with a minimum of
            ' 3, a chromosome with 2 active genes is redrawn. From attempt 10, bCheck is False, so
            ' the loop ends.
            If n < 10 Then
                If oChromosome.NumActiveGenes = 0 Then
                    bCheck = True
                Else
                    bCheck = mbDontCare AndAlso oChromosome.NumActiveGenes < mnConstraintMinNumActiveGenes
                    If Not bCheck Then
                        bCheck = mbDontCare AndAlso mbConstraintMaxGenesEnabled AndAlso oChromosome.NumActiveGenes > mnConstraintMaxNumActiveGenes
                    End If
                End If
            Else
                bCheck = False
            End If

            bDone = Not bCheck
        Loop While Not bDone

        Return oChromosome
    End Function

    ''' <summary>
    ''' Applies the frequency-domain pass to a population member given by its index.
    ''' </summary>
    Private Sub CheckFrequencyDomain(ByVal nPopulationIndex As Integer, ByVal nNumGenes As Integer, ByVal anFrequencyDomain() As Integer)
        CheckFrequencyDomain(matPopulation(nPopulationIndex), nNumGenes, anFrequencyDomain)
    End Sub
    ''' <summary>
    ''' Scans genes in index order and groups runs of consecutive genes with the same
    ''' frequency-domain number. Genes of one domain must therefore sit next to each other, or they
    ''' form separate groups. If a group has more than one active gene, one is kept at random and
    ''' the rest are set to -1. Nothing happens when mbFrequencyDomain is False.
    ''' </summary>
    Private Sub CheckFrequencyDomain(ByVal oChromosome As CChromosome, ByVal nNumGenes As Integer, ByVal anFrequencyDomain() As Integer)
        'We don't guarantee that the same frequency domain has just one gene active
        'We do guarantee that, if we have two or more genes active in that FD, there will be a random assignment of which gene is believed
        Dim anActive As New List(Of Integer) 'Will point to index of active genes within given FD
        Dim nPicked As Integer
        Dim nGene As Integer
        Dim bFixed As Boolean

        If Not mbFrequencyDomain Then Exit Sub
        For nGene = 0 To nNumGenes - 1
            If oChromosome.Genes(nGene) <> -1 Then anActive.Add(nGene)
            ' OrElse checks for the last gene first, so anFrequencyDomain(nGene + 1) is never read
            ' past the end. A group closes when the next gene's domain differs or the scan reaches
            ' the end.
            If nGene >= nNumGenes - 1 OrElse anFrequencyDomain(nGene) <> anFrequencyDomain(nGene + 1) OrElse nGene = nNumGenes - 1 Then
                If anActive.Count > 1 Then
                    ' The random index is rounded and clamped to 0 through Count - 1. For example,
                    ' with 3 active genes, Rnd 0.1 gives -0.2, which becomes 0. Rnd 0.5 gives 1.0,
                    ' which stays 1. Rnd 0.95 gives 2.35, which becomes 2.
                    nPicked = Math.Min(anActive.Count - 1, Math.Max(0, CInt(Rnd() * anActive.Count - 0.5)))
                    For Each n As Integer In anActive
                        If n <> anActive(nPicked) Then
                            oChromosome.Genes(n) = -1
                            bFixed = True
                        End If
                    Next
                End If
                ' The list is cleared at each group boundary, so genes from one domain never mix
                ' with the next.
                anActive.Clear()
            End If
        Next

        'The programming to fix this is easy (essentially we fix it for next generation), but the logic is hard
        'Think about what happens when it happens at the crossover point, and what if we pick up a gene from the 3rd party
        If bFixed Then oChromosome.Reset()
    End Sub

    ''' <summary>
    ''' Randomizes one gene of a population member given by its index.
    ''' </summary>
    Private Sub RandomizeGene(ByVal nChromosome As Integer, ByVal nGene As Integer, ByVal bLong As Boolean, ByVal nTotGenes As Integer, ByVal bRequired As Boolean)
        RandomizeGene(matPopulation(nChromosome), nGene, bLong, nTotGenes, bRequired)
    End Sub
    ''' <summary>
    ''' Draws a value for one gene according to its type for the long or short side. Without
    ''' don't-care, the range is 0 to N - 1. With don't-care, it is -1 to N - 1. A gene type not
    ''' listed below leaves the gene unchanged. A required gene, or any gene when mbDontCare is off,
    ''' never gets -1 from this method.
    ''' </summary>
    Private Sub RandomizeGene(ByVal oChromosome As CChromosome, ByVal nGene As Integer, ByVal bLong As Boolean, ByVal nTotGenes As Integer, ByVal bRequired As Boolean)
        Dim [Type]() As enuGeneType
        Dim bUseDontCare As Boolean

        If bLong Then
            [Type] = manTypeLong
        Else
            [Type] = manTypeShort
        End If

        bUseDontCare = mbDontCare AndAlso Not bRequired

        Select Case [Type](nGene)
            Case enuGeneType.enuBinary
                If bUseDontCare Then
                    ' Rnd() * 3 - 0.5 lies in [-0.5, 2.5), which CShort rounds to 0, 1 or 2.
                    ' Subtracting 1 gives -1, 0 or 1, where -1 means don't care. Without
                    ' don't-care, the same rounding on [-0.5, 1.5) gives 0 or 1.
                    oChromosome.Genes(nGene) = CShort(Rnd() * 3 - 0.5) - 1
                Else
                    oChromosome.Genes(nGene) = CShort(Rnd() * 2 - 0.5)
                End If
            Case enuGeneType.enuTrinary
                If bUseDontCare Then
                    oChromosome.Genes(nGene) = CShort(Rnd() * 4 - 0.5) - 1
                Else
                    oChromosome.Genes(nGene) = CShort(Rnd() * 3 - 0.5)
                End If
            Case enuGeneType.enuContinuous
                If bUseDontCare Then
                    ' Continuous genes use mnDiscretization levels. For example, with 8 levels the
                    ' values run -1 to 7 with don't-care, or 0 to 7 without.
                    oChromosome.Genes(nGene) = CShort(Rnd() * (mnDiscretization + 1) - 0.5) - 1
                Else
                    oChromosome.Genes(nGene) = CShort(Rnd() * mnDiscretization - 0.5)
                End If
            Case enuGeneType.enuSymbol
                If bUseDontCare Then
                    ' Symbol and group genes index into mlistSymbols and mlistGroups, so those
                    ' lists must be filled before any chromosome is created.
                    oChromosome.Genes(nGene) = CShort(Rnd() * (mlistSymbols.Count + 1) - 0.5) - 1
                Else
                    oChromosome.Genes(nGene) = CShort(Rnd() * mlistSymbols.Count - 0.5)
                End If
            Case enuGeneType.enuGroup
                If bUseDontCare Then
                    oChromosome.Genes(nGene) = CShort(Rnd() * (mlistGroups.Count + 1) - 0.5) - 1
                Else
                    oChromosome.Genes(nGene) = CShort(Rnd() * mlistGroups.Count - 0.5)
                End If
        End Select

        ' Non-required genes are then cleared with probability 1 - 5/nTotGenes, which keeps the
        ' expected number of active genes near five. For example, with 50 genes, Rnd above 0.1
        ' clears the gene 90% of the time. With 5 or fewer genes, 5/nTotGenes is at least 1, so no
        ' gene is cleared. Because And does not short-circuit, Rnd is drawn even when bUseDontCare
        ' is False.
        If bUseDontCare And Rnd() > 5 / nTotGenes Then
            oChromosome.Genes(nGene) = -1
        End If
    End Sub

    ''' <summary>
    ''' Records the type of gene n for one side. ReDim Preserve resizes the array to nNumgenes and
    ''' keeps the entries already set, so n must be below nNumgenes. Calling it again with the same
    ''' count does not lose earlier types.
    ''' </summary>
    Public Sub SetGeneType(ByVal n As Integer, ByVal nGeneType As enuGeneType, ByVal nNumgenes As Integer, ByVal bLong As Boolean)
        If bLong Then
            ReDim Preserve manTypeLong(nNumgenes - 1)
            manTypeLong(n) = nGeneType
        Else
            ReDim Preserve manTypeShort(nNumgenes - 1)
            manTypeShort(n) = nGeneType
        End If
    End Sub

End Class
