Imports CallaRo.NSGlobals

<Serializable>
Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

    'Constants
    '---------- Gene Database Stuff (moved to SetupAuto & Manual Tables, 4/22/13
    Public Const GENES_TABLE As String = "_GAGenes" 'This tables' data will be deleted each time we create new genes for the tables below. It is the list of all inputs to the genetic algorithm.
    Public Const DATA_TABLE As String = "_Data" 'This tables' name not updated, as it is not as yet part of the genetic algorithm. It is just a collection of variables collected for evaluation.
    ''' <summary>
    ''' This table is updated but not cleared when new genes are created, so its entries persist
    ''' across regenerations.
    ''' </summary>
    Public Const GROUPS_TABLE As String = "_Groups" 'This tables' data will be updated, but not deleted, when we create new genes for the tables below.

    '----------Manual and Automatic Data TAbles (see FHandleManual.ComputeFitness)
    '  Manual:
    '  Automatic:
    Public Const SYSTEMPARAMS_TABLE = "_SystemParams"

    'Symbols to be included in genome... array for storage (can only store long lists, not sortedlists!!!)
    Private mlistSymbols As SortedList(Of String, Integer)  'historical reasons--changes done with only one method
    Private mlistGroups As SortedList(Of String, Integer)

#Region "Field Variables"
    'Things we need to know for the binary string
    Private mbManual As Boolean 'Manual or automatic
    Private mnNumGenes As Short 'Total number of genes
    ''' <summary>
    ''' The record count is not serialized, so a restored object does not carry the prior run's
    ''' record total.
    ''' </summary>
    Private mlNumRecs As Integer 'Total number of records
    Private mnNoOfRules As Short  'Filter: No of Rules per Iteration
    ''' <summary>
    ''' Example: a value of 4 gives 5 states per gene once the don't-care slot is added.
    ''' </summary>
    Private mnDiscretization As Short  'Total resolutions (discretization) without the don't care (It is automatically adjusted by one when used to account for don't care)
    Private mnPopulationSize As Short  'Population size
    Private mnIterations As Integer  'No of Iterations
    Private mnReinitialize As Integer  'No of Iterations after which we will re-initialize, if no good rules are found
    Private mbCombineHits As Boolean 'Filter all but once per n-bar period
    Private mnConsecutiveBars As Integer 'num bars for consecutive filter
    Private mbCombineUpToExit As Boolean 'if true, combine consecutive all the way to exit
    Private mbFrequencyDomain As Boolean 'Enable FREQUENCY DOMAIN (much slower) Analysis
    Private mnECMaxPositions As Integer 'Number of simulataneous positions for path sim to estimate effective capital

    'Constraints and Filters:
    Private mfFilterProfit As Single   'Filter: Minimum Profit, due to filter values, %'s, accounts for leverage, estimated costs of trading, etc.
    Private mfFilterAPR As Single   'Filter:
    Private mnFilterHits As Integer
    Private mfFilterHitRate As Single  'Filter:
    Private mfFilterStdDev As Single  'Filter:
    ''' <summary>
    ''' Setting this to a single rule number lets one rule be tested at a time, when
    ''' mbFilterRuleNumberEnabled is set.
    ''' </summary>
    Private mnFilterRuleNumber As Integer  'Filter: Use this rule number (to test one rule at a time
    Private mnFilterMinNumActiveGenes As Integer 'Filter:
    Private mnFilterMaxNumActiveGenes As Integer 'Filter:
    Private mfFilterMinExcursion As Single  'Filter:
    Private mfFilterMinWildersRisk As Single  'Filter:
    Private mfFilterMinSNR As Single  'Filter:
    Private mfFilterMinBarsInTrade As Single  'Filter:
    Private mfFilterMaxBarsInTrade As Single  'Filter:
    Private mfFilterMinUniqueness As Single 'Filter:
    Private mfDesiredSignals As Single
    Private mbFilterProfitEnabled As Boolean  'Filter: Enabled
    Private mbFilterAPREnabled As Boolean  'Filter: Enabled
    Private mbFilterHitsEnabled As Boolean  'Filter: Enabled
    Private mbFilterHitRateEnabled As Boolean  'Filter: Enabled
    Private mbFilterStdDevEnabled As Boolean  'Filter: Enabled
    Private mbFilterRuleNumberEnabled As Boolean  'Filter: Enabled
    Private mbFilterMinNumActiveGenesEnabled As Boolean  'Filter: Enabled
    Private mbFilterMaxNumActiveGenesEnabled As Boolean  'Filter: Enabled
    Private mbFilterMinExcursionEnabled As Boolean  'Filter: Enabled
    Private mbFilterMinWildersRiskEnabled As Boolean  'Filter: Enabled
    Private mbFilterMinSNREnabled As Boolean  'Filter: Enabled
    Private mbFilterMinBarsInTradeEnabled As Boolean  'Filter: Enabled
    Private mbFilterMaxBarsInTradeEnabled As Boolean  'Filter: Enabled
    Private mbFilterMinUniquenessEnabled As Boolean  'Filter: Enabled
    ''' <summary>
    ''' When this is False, the number of rules per iteration stays constant at mnNoOfRules.
    ''' </summary>
    Private mbAutomaticAdjustment As Boolean  'Filter: Automatic Adjustment, if False, constant rules per iteration
    Private mnAutomaticMetric As CGeneticAlgorithm.enuGALookupType 'Metric to use for Automatic Adjustment
    Private mfAdjustedFilterValue As Single  'Filter: Value for Automatic Adjustment

    'Constraints in Evolution -> Fitness function
    Private mfConstraintMinProfit As Single   'Filter: Minimum Profit, due to filter values, %'s, accounts for leverage, estimated costs of trading, etc.
    Private mfConstraintMinAPR As Single   'Filter:
    ''' <summary>
    ''' When a run is restored from saved data, this is forced to False.
    ''' </summary>
    Public mbConstraintMinHitsAsPercentage As Boolean
    Public mfConstraintMinHitsPercentage As Single
    Private mnConstraintMinHits As Integer  'Constraint: No of minimum hits per Iteration
    ''' <summary>
    ''' This is not serialized; it keeps whatever value LoadInternalSettings or later code gives
    ''' it.
    ''' </summary>
    Private mnConstraintMinHitsAdjusted As Integer  'if min hits is percentage (mbConstraintMinHitsAsPercentage)
    ''' <summary>
    ''' When a run is restored from saved data, this is forced to False.
    ''' </summary>
    Public mbConstraintMaxHitsAsPercentage As Boolean
    Public mfConstraintMaxHitsPercentage As Single
    Private mnConstraintMaxHits As Integer  'Constraint: No of maximum hits per Iteration
    Private mnConstraintMaxHitsAdjusted As Integer  'if max hits is percentage (mbConstraintMinHitsAsPercentage)
    Private mfConstraintMinHitRate As Single  'Constraint:
    Private mfConstraintMinUniqueness As Single 'Constraint:
    Private mfConstraintMaxExcursion As Single  'Constraint:
    Private mfConstraintMinRewardRisk As Single  'Constraint:
    Private mnConstraintMinNumActiveGenes As Integer 'Constraint:
    Private mnConstraintMaxNumActiveGenes As Integer 'Constraint:
    Private mfConstraintMinHRProfit As Single   'Constraint: Minimum Profit, due to filter values, %'s, accounts for leverage, estimated costs of trading, etc.
    Private mfConstraintMinEC As Single   'Constraint:
    Private mbConstraintMinProfitEnabled As Boolean  'Constraint: Enabled
    Private mbConstraintMinAPREnabled As Boolean  'Constraint: Enabled
    Private mbConstraintMaxGenesEnabled As Boolean  'Constraint: Enabled
    Private mbConstraintMinHitsEnabled As Boolean  'Constraint: Enabled
    Private mbConstraintMaxHitsEnabled As Boolean  'Constraint: Enabled
    Private mbConstraintMinUniquenessEnabled As Boolean  'Constraint: Enabled
    Private mbConstraintMinHitRateEnabled As Boolean  'Constraint: Enabled
    Private mbConstraintMaxExcursionEnabled As Boolean  'Constraint: Enabled
    Private mbConstraintMinECEnabled As Boolean  'Constraint: Enabled
    'Saved starting constraints (used in ConstraintTuning)
    Public mfPriorConstraintMinProfit As Single
    Public mfPriorConstraintMinAPR As Single
    Public mfPriorConstraintMinUniqueness As Single
    Public mfPriorConstraintMinEC As Single
    Public mfPriorConstraintMinHitRate As Single
    Public mnPriorConstraintMinHits As Integer

    'Dynamically computed 
    Public mfActualConstraintMinHitRate As Single  'computed based on adaptive constraints in fitness

    'Auto disabling genes during optimization
    Private mbAutoDisableGenes As Boolean
    Private mfAutoDisablePercent As Single
    Private mbAutoDisableHighest As Boolean
    Private mnAutoDisableMetric As Integer
    Private mbShowDisableLong As Boolean

    'Grid Stuff
    Private mafGridLong(,) As Single
    Private mafGridShort(,) As Single
    Private manTypeLong() As enuGeneType  'Type of condition
    Private manTypeShort() As enuGeneType  'Type of condition

    'Paths (for the most part these are windows directories for both sides)
    Private msPath As String
    Private msName As String
    Private mnRunFor As enuRunFor  'If automatic, are we running for the current signal or for the historical signals?
    Private mbDynamic As Boolean  'Are we running a dynamic genetic algorithm?
    Private mnDynamicStep As enuDynamicStepType 'Hourly, Daily, Weekly, or Monthly steps
    Private mbDynamicLockTrainedPeriods As Boolean
    Private mbAutomaticConstraintTuning As Boolean
    Private mbAutomatic As Boolean
    Private mbDontCare As Boolean 'Is system Is using don't cares?
    Private mbDataPeriod As Boolean  'If true, we are Using a Data Period, not fixed # of bars
    Private mnBarsPriorTo As Integer  'This specifies the last bar in the data file to Use for analysis
    Private mdLastDate As Date  'This specifies the last date in the data file to Use for analysis

    'Other Parameters
    Private mnMutationRate As Short  'Mutation Rate in Percent

    'Local working arrays
    Private matPopulation() As CChromosome
    ''' <summary>
    ''' These working arrays and the rule count are not serialized. A restored object starts
    ''' without a population or found rules from the saved run.
    ''' </summary>
    Private matGoodRules() As CChromosome
    Private mnRulesFound As Integer  'Number of rules that matched the filter parameters

    'Profit Reward
    Private mnFitnessType As CGeneticAlgorithm.enuFitnessType  'Fitness based on profit only or w/ risk
    Private mbRecencyWeighting As Boolean  'Weight bars more recent
    Private mfWeightingCoefficient As Single  'Exponential coefficient
    Private mbPenaltyFunction As Boolean  'Penalty function
    Private mfPenaltyMultiplier As Single  'Amount to multiply penalty by

    'Test Stuff
    Private mbRerun As Boolean
    ''' <summary>
    ''' This is restored from saved data, unlike most of the test settings.
    ''' </summary>
    Private mbORFilters As Boolean 'initially enable OR Filters for debugging and later just always OR filters on disabled genes

#End Region

#Region "New 1.1.32"
    'Kick surviving rules from generation to generation
    Public mnEvolve_KickSurvivorsNumIterations As Integer = 100
    Public mnEvolve_KickSurvivorsMinRules As Integer = 10
    Public mfEvolve_RuleCrossoverPercent As Single = 0.1

    ''' <summary>
    ''' This is public and not serialized, so it reverts to False, or to the
    ''' LoadInternalSettings value, after loading.
    ''' </summary>
    Public mbFilterInTrade As Boolean = False

    'Auto Reduce Genes (GA dimentionality reduction)
    Public mbGeneReduction_Analyze As Boolean = True
    ''' <summary>
    ''' This is private and not serialized, so a restored run always starts with this default or
    ''' the LoadInternalSettings value.
    ''' </summary>
    Private mbGeneReduction_Remove As Boolean = True 'Should be true... that's the purpose of deletions... works good in years period for some reason, but not days periods?
    Public mbGeneReduction_Log As Boolean = False
    ''' <summary>
    ''' These per-gene counters and delete-effect lists are not serialized.
    ''' </summary>
    Private manGeneUsedCount() As Integer
    Private manGeneDeleteCount() As Integer
    Private malistGeneDeleteEffect() As List(Of CDeleteEffect)  'stores the deltas in profits for deletions
    Public mfGeneReduction_MinDeltaFitnessPerc As Single = 0

    'Improved Tuning
    Public mnTuning_MinRulesFoundToEnableTuning As Integer = 100
    Public mnTuning_DeltaRules As Integer = 20
    Public mnTuning_DeltaIterations As Integer = 10
    Public mnTuning_PopulationIndex As Integer = 20
    Public mnTuning_RestoreAfterNIterations As Integer = 100
    'Tuning by Property:
    Public mbTuning_TunePPT As Boolean = True
    Public mbTuning_TuneHR As Boolean = True
    Public mbTuning_TuneEC As Boolean = False
    Public mbTuning_TuneAPR As Boolean = False
    Public mbTuning_TuneUniqueness As Boolean = False
    Public mbTuning_TuneHits As Boolean = False
    'Ways to tune
    Private mnTuningMethod_HitsHR As CGeneticAlgorithm.enuTuningMode = enuTuningMode.enuHitsHRRatchet
    Private mnTuning_HRMax As Integer = 95
    Private mnTuning_HRIncrement As Integer = 5
    Private mbTuning_BasedOnReset As Boolean = False  'The automated recall can run based on increments, or after each time the rules are exhausted


    'Auto Inputs:
    'Below should be specified by user:
    Private mbUploadInputStats As Boolean
    Private mbAutoInputs As Boolean
    Private mnAutoInputsMaxInputs As Integer
    Private mnAutoInputsNumInputReplacement As Integer 'used by old persistent hill climbing logic

    'Below should be specified by order type:
    Public mbAutoInputs_Log As Boolean  'Log each AI result
    Public mfAutoInputs_ExploratoryPercent As Single = 0.4 'THe percent amount to vary the specified inputs by for a single period
    Public mbAutoInputs_DeleteByUsedStatistic As Boolean = False  'If no rules found, should we delete the least used statistic?
    ''' <summary>
    ''' By default, results are saved to one table and inputs are downloaded from another, so a
    ''' save does not feed the next download unless these defaults are changed.
    ''' </summary>
    Private mnAutoInputs_SaveToTable As CGAServer.enuTable = CGAServer.enuTable.enuDirty
    Private mnAutoInputs_DownloadTable As CGAServer.enuTable = CGAServer.enuTable.enuClean

    'Training Options
    Public mbTraining_EnableValidation As Boolean = False
    ''' <summary>
    ''' These validation defaults apply only to newly built objects. A deserialized object takes
    ''' the stored values instead.
    ''' </summary>
    Public mnDataSetValidationMethod As CGADataSet.EnumDataSetMethod = CGADataSet.EnumDataSetMethod.enuTimeSlices
    Public mnNumValidationDataSets As Integer = 1
    Public mnValidateNumBars As Integer = 20
    Public mnValidationTrainingNumBars As Integer = 20

#End Region


    ''' <summary>
    ''' Status updates are raised through this event; handlers attached to a deserialized object
    ''' must be reattached, since events are not part of the stored data.
    ''' </summary>
    Public Event UpdateStatus As UpdateStatusEventHandler

    ''' <summary>
    ''' This does not call LoadSymbolAndGroupIDs, and neither does the deserialization
    ''' constructor. Symbol and group IDs are loaded only by the three-argument constructor.
    ''' </summary>
    Public Sub New()
        'serialization ctor
        LoadInternalSettings()
    End Sub

    'Instantiate with no name (used to compute fitness without db engine for rule classification)
    Public Sub New(ByVal sName As String, ByVal nNumGenes As Short, ByVal sPath As String)
        msName = sName
        mnNumGenes = nNumGenes
        msPath = sPath
        LoadInternalSettings()
        ' This runs last, after the internal settings are loaded.
        LoadSymbolAndGroupIDs()
    End Sub

    'this ctor is called for deserialization
    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        ' This runs first so any setting not read below keeps the value LoadInternalSettings
        ' or the field initializer gave it. Reordering it after the reads would overwrite the
        ' restored values.
        LoadInternalSettings()
        ' The gene count is restored along with the long and short type and grid arrays.
        ' Consumers that index these arrays by gene depend on the restored mnNumGenes and the
        ' stored arrays agreeing.
        mnNumGenes = (DirectCast(oData.GetValue("mnNumGenes", GetType(Short)), Short))
        manTypeLong = CType(oData.GetValue("manTypeLong", GetType(enuGeneType())), enuGeneType())
        manTypeShort = CType(oData.GetValue("manTypeShort", GetType(enuGeneType())), enuGeneType())
        mafGridLong = CType(oData.GetValue("mafGridLong", GetType(Single(,))), Single(,))
        mafGridShort = CType(oData.GetValue("mafGridShort", GetType(Single(,))), Single(,))
        mnDiscretization = (DirectCast(oData.GetValue("mnDiscretization", GetType(Short)), Short))
        mbManual = (DirectCast(oData.GetValue("mbManual", GetType(Boolean)), Boolean))
        mnNoOfRules = (DirectCast(oData.GetValue("mnNoOfRules", GetType(Short)), Short))
        mnPopulationSize = (DirectCast(oData.GetValue("mnPopulationSize", GetType(Short)), Short))
        mnIterations = (DirectCast(oData.GetValue("mnIterations", GetType(Integer)), Integer))
        mnReinitialize = CInt(oData.GetValue("mnReinitialize", GetType(Integer)))
        mbCombineHits = CBool(oData.GetValue("mbCombineHits", GetType(Boolean)))
        mbCombineUpToExit = CBool(oData.GetValue("mbCombineUpToExit", GetType(Boolean)))
        mnConsecutiveBars = CInt(oData.GetValue("mnConsecutiveBars", GetType(Integer)))
        mbFrequencyDomain = CBool(oData.GetValue("mbFrequencyDomain", GetType(Boolean)))
        mnRunFor = CType(oData.GetValue("mnRunFor", GetType(enuRunFor)), enuRunFor)
        mbDynamic = CBool(oData.GetValue("mbDynamic", GetType(Boolean)))
        ' Stored as an Integer and cast to the enum. CType does not check that the number is a
        ' defined enuDynamicStepType member, so an unknown stored value passes through
        ' unchanged.
        mnDynamicStep = CType(oData.GetValue("mnDynamicStep", GetType(Integer)), enuDynamicStepType)
        mbDynamicLockTrainedPeriods = CBool(oData.GetValue("mbDynamicLockTrainedPeriods", GetType(Boolean)))
        mbDontCare = CBool(oData.GetValue("mbDontCare", GetType(Boolean)))
        mbDataPeriod = CBool(oData.GetValue("mbDataPeriod", GetType(Boolean)))
        mnBarsPriorTo = CInt(oData.GetValue("mnBarsPriorTo", GetType(Integer)))
        mdLastDate = (CDate(oData.GetValue("mdLastDate", GetType(Date))))
        mnMutationRate = (CShort(oData.GetValue("mnMutationRate", GetType(Short))))
        mnFitnessType = CType(oData.GetValue("mnFitnessType", GetType(enuFitnessType)), enuFitnessType)
        mbRecencyWeighting = CBool(oData.GetValue("mbRecencyWeighting", GetType(Boolean)))
        mfWeightingCoefficient = CSng(oData.GetValue("mfWeightingCoefficient", GetType(Single)))
        mbPenaltyFunction = CBool(oData.GetValue("mbPenaltyFunction", GetType(Boolean)))
        mfPenaltyMultiplier = CSng(oData.GetValue("mfPenaltyMultiplier", GetType(Single)))
        mbORFilters = CBool(oData.GetValue("mbORFilters", GetType(Boolean)))
        mfConstraintMinProfit = CSng(oData.GetValue("mfConstraintMinProfit", GetType(Single)))
        mfConstraintMinAPR = CSng(oData.GetValue("mfConstraintMinAPR", GetType(Single)))
        ' Percentage-based hit limits are never restored; a reloaded run always uses the
        ' absolute mnConstraintMinHits and mnConstraintMaxHits counts.
        mbConstraintMinHitsAsPercentage = False
        mnConstraintMinHits = CInt(oData.GetValue("mnConstraintMinHits", GetType(Integer)))
        mnConstraintMaxHits = CInt(oData.GetValue("mnConstraintMaxHits", GetType(Integer)))
        mfConstraintMinHitRate = CSng(oData.GetValue("mfConstraintMinHitRate", GetType(Single)))
        mfConstraintMaxExcursion = CSng(oData.GetValue("mfConstraintMaxExcursion", GetType(Single)))
        mnConstraintMinNumActiveGenes = CInt(oData.GetValue("mnConstraintMinNumActiveGenes", GetType(Integer)))
        mnConstraintMaxNumActiveGenes = CInt(oData.GetValue("mnConstraintMaxNumActiveGenes", GetType(Integer)))
        mfConstraintMinHRProfit = CSng(oData.GetValue("mfConstraintMinHRProfit", GetType(Single)))
        mfConstraintMinUniqueness = CSng(oData.GetValue("mfConstraintMinUniqueness", GetType(Single)))
        mfConstraintMinEC = CSng(oData.GetValue("mfConstraintMinEC", GetType(Single)))
        mbConstraintMaxHitsAsPercentage = False
        mbConstraintMinProfitEnabled = CBool(oData.GetValue("mbConstraintMinProfitEnabled", GetType(Boolean)))
        mbConstraintMinAPREnabled = CBool(oData.GetValue("mbConstraintMinAPREnabled", GetType(Boolean)))
        mbConstraintMinHitsEnabled = CBool(oData.GetValue("mbConstraintMinHitsEnabled", GetType(Boolean)))
        mbConstraintMaxHitsEnabled = CBool(oData.GetValue("mbConstraintMaxHitsEnabled", GetType(Boolean)))
        mbConstraintMaxGenesEnabled = CBool(oData.GetValue("mbConstraintMaxGenesEnabled", GetType(Boolean)))
        mbConstraintMinHitRateEnabled = CBool(oData.GetValue("mbConstraintMinHitRateEnabled", GetType(Boolean)))
        mbConstraintMaxExcursionEnabled = CBool(oData.GetValue("mbConstraintMaxExcursionEnabled", GetType(Boolean)))
        mbConstraintMinUniquenessEnabled = CBool(oData.GetValue("mbConstraintMinUniquenessEnabled", GetType(Boolean)))
        mbConstraintMinECEnabled = CBool(oData.GetValue("mbConstraintMinECEnabled", GetType(Boolean)))
        mbAutoDisableGenes = CBool(oData.GetValue("mbAutoDisableGenes", GetType(Boolean)))
        mfAutoDisablePercent = CSng(oData.GetValue("mfAutoDisablePercent", GetType(Single)))
        mbAutoDisableHighest = CBool(oData.GetValue("mbAutoDisableHighest", GetType(Boolean)))
        mnAutoDisableMetric = CInt(oData.GetValue("mnAutoDisableMetric", GetType(Integer)))
        mbShowDisableLong = CBool(oData.GetValue("mbShowDisableLong", GetType(Boolean)))
        mfFilterProfit = CSng(oData.GetValue("mfFilterProfit", GetType(Single)))
        mfFilterAPR = CSng(oData.GetValue("mfFilterAPR", GetType(Single)))
        mnFilterHits = CInt(oData.GetValue("mnFilterHits", GetType(Integer)))
        mfFilterHitRate = CSng(oData.GetValue("mfFilterHitRate", GetType(Single)))
        mnFilterMinNumActiveGenes = CInt(oData.GetValue("mnFilterMinNumActiveGenes", GetType(Integer)))
        mnFilterMaxNumActiveGenes = CInt(oData.GetValue("mnFilterMaxNumActiveGenes", GetType(Integer)))
        mfFilterMinSNR = CSng(oData.GetValue("mfFilterMinSNR", GetType(Single)))
        mfFilterMinExcursion = CSng(oData.GetValue("mfFilterMinExcursion", GetType(Single)))
        mfFilterMinWildersRisk = CSng(oData.GetValue("mfFilterMinWildersRisk", GetType(Single)))
        mfFilterMinBarsInTrade = CSng(oData.GetValue("mfFilterMinBarsInTrade", GetType(Single)))
        mfFilterMaxBarsInTrade = CSng(oData.GetValue("mfFilterMaxBarsInTrade", GetType(Single)))
        mfFilterStdDev = CSng(oData.GetValue("mfFilterStdDev", GetType(Single)))
        mfFilterMinUniqueness = CSng(oData.GetValue("mfFilterMinUniqueness", GetType(Single)))
        mfDesiredSignals = CSng(oData.GetValue("mfDesiredSignals", GetType(Single)))
        mbFilterProfitEnabled = CBool(oData.GetValue("mbFilterProfitEnabled", GetType(Boolean)))
        mbFilterAPREnabled = CBool(oData.GetValue("mbFilterAPREnabled", GetType(Boolean)))
        mbFilterHitsEnabled = CBool(oData.GetValue("mbFilterHitsEnabled", GetType(Boolean)))
        mbFilterHitRateEnabled = CBool(oData.GetValue("mbFilterHitRateEnabled", GetType(Boolean)))
        mbFilterMinNumActiveGenesEnabled = CBool(oData.GetValue("mbFilterMinNumActiveGenesEnabled", GetType(Boolean)))
        mbFilterMaxNumActiveGenesEnabled = CBool(oData.GetValue("mbFilterMaxNumActiveGenesEnabled", GetType(Boolean)))
        mbFilterMinSNREnabled = CBool(oData.GetValue("mbFilterMinSNREnabled", GetType(Boolean)))
        mbFilterMinExcursionEnabled = CBool(oData.GetValue("mbFilterMinExcursionEnabled", GetType(Boolean)))
        mbFilterMinWildersRiskEnabled = CBool(oData.GetValue("mbFilterMinWildersRiskEnabled", GetType(Boolean)))
        mbFilterMinBarsInTradeEnabled = CBool(oData.GetValue("mbFilterMinBarsInTradeEnabled", GetType(Boolean)))
        mbFilterMaxBarsInTradeEnabled = CBool(oData.GetValue("mbFilterMaxBarsInTradeEnabled", GetType(Boolean)))
        mbFilterStdDevEnabled = CBool(oData.GetValue("mbFilterStdDevEnabled", GetType(Boolean)))
        mbFilterMinUniquenessEnabled = CBool(oData.GetValue("mbFilterMinUniquenessEnabled", GetType(Boolean)))
        mbAutomaticAdjustment = CBool(oData.GetValue("mbAutomaticAdjustment", GetType(Boolean)))
        mnAutomaticMetric = CType(oData.GetValue("mnAutomaticMetric", GetType(enuGALookupType)), enuGALookupType)
        ' These validation settings replace the field initializers declared under Training
        ' Options whenever a saved run is loaded.
        mbTraining_EnableValidation = CBool(oData.GetValue("mbTraining_EnableValidation", GetType(Boolean)))
        ' Read as an Integer and cast, like mnDynamicStep. An undefined stored number becomes
        ' an out-of-range EnumDataSetMethod without an error.
        mnDataSetValidationMethod = CType(CInt(oData.GetValue("mnDataSetValidationMethod", GetType(Integer))), CGADataSet.EnumDataSetMethod)
        mnNumValidationDataSets = CInt(oData.GetValue("mnNumValidationDataSets", GetType(Integer)))
        mnValidateNumBars = CInt(oData.GetValue("mnValidateNumBars", GetType(Integer)))
        mnValidationTrainingNumBars = CInt(oData.GetValue("mnValidationTrainingNumBars", GetType(Integer)))

        ' Auto-input settings are restored, but the order-type options (mbAutoInputs_Log,
        ' mfAutoInputs_ExploratoryPercent and the table choices) are not. They keep their
        ' defaults after loading.
        mbUploadInputStats = CBool(oData.GetValue("mbUploadInputStats", GetType(Boolean)))
        mbAutoInputs = CBool(oData.GetValue("mbAutoInputs", GetType(Boolean)))
        mnAutoInputsMaxInputs = CInt(oData.GetValue("mnAutoInputsMaxInputs", GetType(Integer)))
        mnAutoInputsNumInputReplacement = CInt(oData.GetValue("mnAutoInputsNumInputReplacement", GetType(Integer)))

    End Sub


End Class
