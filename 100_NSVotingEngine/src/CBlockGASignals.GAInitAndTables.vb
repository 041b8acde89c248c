' Loads the genetic-algorithm settings from an ini file into a CGeneticAlgorithm and into this
' block's own fields, and checks and creates the database tables the block keeps its genes,
' filters and their parameters in. InitGA builds the four canned filter lookups with LoadFilter,
' then passes the selected one to SetFilterValues, which copies it onto the GA. SaveFilter writes
' a lookup back under the same keys that LoadFilter reads. Every table name is msUniqueID followed
' by a suffix constant. CreateAllTables adds only tables that are missing, ValidateTables raises
' an error when any expected column, key or column count does not match, and AddInputParameter
' replaces one indicator's rows in a parameters table.
Imports System.Data.OleDb
Imports System.Runtime.Serialization

Imports CallaRo
Imports PelviLix
Imports DaldeVex

Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase
    Implements ISerializable, IDisposable

    ''' <summary>
    ''' Each value comes from LoadData(section, key, default), so a missing key falls back to the
    ''' default written here. Besides the GA object, it also fills several fields of this block (the
    ''' VBA targets, data filters, canned setting and selected date). Keys are spread over the
    ''' GASettings, Constraints, Settings, General, Tuning, Rerun and FitnessType sections and the
    ''' four filter sections.
    ''' </summary>
    Private Sub InitGA(ByVal oIni As CIni, ByVal oGA As CGeneticAlgorithm)
        'When changes are made here, to settings key values etc. Please make sure the changes
        'are also made in the CUpgrade.UGASettingsUsage upgrade routine in NSUpgrade.CUpGrades

        oGA.AutomaticConstraintTuning = oIni.LoadData("GASettings", "AutomaticConstraintTuning", True)
        oGA.ECMaxPositions = oIni.LoadData("GASettings", "ECMaxPositions", 10)

        oGA.Automatic = oIni.LoadData("GASettings", "Automatic", True)
        ' CShort narrows the loaded value to a Short, so a stored number above 32767 raises an
        ' overflow instead of being truncated; the same holds for Discretization, NoOfSurvivors,
        ' PopulationSize and MutationRate below.
        oGA.Genes = CShort(oIni.LoadData("GASettings", "NoOfGenes", 0))
        oGA.RunFor = oIni.LoadData("GASettings", "RunFor", 0)
        oGA.Dynamic = oIni.LoadData("GASettings", "Dynamic", False)
        oGA.DynamicStep = oIni.LoadData("GASettings", "DynamicStep", DaldeVex.CGeneticAlgorithm.enuDynamicStepType.eLandMarks)
        oGA.DynamicLockTrainedPeriods = oIni.LoadData("GASettings", "DynamicLockTrainedPeriods", True)
        oGA.DataPeriod = oIni.LoadData("GASettings", "DataPeriod", False)
        oGA.BarsPriorTo = oIni.LoadData("GASettings", "BarsPriorTo", 0)
        If modUtilityMain.goProfileIni IsNot Nothing Then
            ' The default is chained: the GASettings LastDate key wins, then the profile's
            ' FixedEndDate, then today's date. The profile lookup is used only when the global
            ' profile ini has been created.
            oGA.LastDate = oIni.LoadData("GASettings", "LastDate", modUtilityMain.goProfileIni.LoadData("Time Periods", "FixedEndDate", Today))
        Else
            oGA.LastDate = oIni.LoadData("GASettings", "LastDate", Today)
        End If
        oGA.DontCare = oIni.LoadData("GASettings", "DontCare", True)
        oGA.Discretization = CShort(oIni.LoadData("GASettings", "Discretization", 8))
        oGA.NoOfRules = CShort(oIni.LoadData("GASettings", "NoOfSurvivors", 100))
        oGA.PopulationSize = CShort(oIni.LoadData("GASettings", "PopulationSize", 1000))
        oGA.MutationRate = CShort(oIni.LoadData("GASettings", "MutationRate", 20))
        oGA.CombineHits = oIni.LoadData("GASettings", "CombineHits", True)
        oGA.CombineUpToExit = oIni.LoadData("GASettings", "CombineUpToExit", False)
        oGA.ConsecutiveBars = oIni.LoadData("GASettings", "ConsecutiveBars", 2)
        oGA.FrequencyDomain = oIni.LoadData("GASettings", "FrequencyDomain", True)
        oGA.Manual = oIni.LoadData("GASettings", "Manual", False)
        oGA.Iterations = oIni.LoadData("GASettings", "MaxIter", 1000)
        oGA.Reinitialize = oIni.LoadData("GASettings", "Reinitialize", 100)
        ' Rerun and FitnessType each have their own section with a single key named Value.
        oGA.ReRun = oIni.LoadData("Rerun", "Value", False)
        ' The fallback fitness type comes from this block's own moGeneticAlgorithm, not from oGA.
        ' So when oGA is a different object and the key is missing, it takes whatever fitness type
        ' the block's GA already has.
        oGA.FitnessType = CType(oIni.LoadData("FitnessType", "Value", moGeneticAlgorithm.FitnessType), CGeneticAlgorithm.enuFitnessType)

        oGA.RecencyWeighting = oIni.LoadData("GASettings", "RecencyWeighting", False)
        oGA.WeightingCoefficient = CSng(oIni.LoadData("GASettings", "WeightingCoefficient", 0.5))

        oGA.PenaltyFunction = oIni.LoadData("GASettings", "PenaltyFunction", False)
        oGA.PenaltyMultiplier = CSng(oIni.LoadData("GASettings", "PenaltyMultiplier", 10.0))

        oGA.ORFilters = oIni.LoadData("GASettings", "ORFilters", False)

        oGA.ConstraintMinProfit = CSng(oIni.LoadData("Constraints", "Profit", 0.0))
        oGA.ConstraintMinAPR = CSng(oIni.LoadData("Constraints", "APR", 0.0))
        oGA.ConstraintMinHits = oIni.LoadData("Constraints", "Hits", 1)
        oGA.ConstraintMaxHits = oIni.LoadData("Constraints", "MaxHits", 1000)
        ' The hit constraints can be read either as absolute counts or as percentages, and the two
        ' AsPercentage flags below choose between them. The ! suffix makes these defaults Single
        ' literals.
        oGA.mfConstraintMinHitsPercentage = oIni.LoadData("Constraints", "HitsPercentage", 0.0075!)
        oGA.mfConstraintMaxHitsPercentage = oIni.LoadData("Constraints", "MaxHitsPercentage", 0.075!)
        oGA.mbConstraintMinHitsAsPercentage = oIni.LoadData("Constraints", "ConstraintMinHitsAsPercentage", False)
        oGA.mbConstraintMaxHitsAsPercentage = oIni.LoadData("Constraints", "ConstraintMaxHitsAsPercentage", False)
        oGA.ConstraintMinHitRate = CSng(oIni.LoadData("Constraints", "HitRate", 0.0))
        oGA.ConstraintMinUniqueness = CSng(oIni.LoadData("Constraints", "Uniqueness", 0.0))
        oGA.ConstraintMaxExcursion = CSng(oIni.LoadData("Constraints", "MaxExcursion", 0.0))
        oGA.ConstraintMinNumActiveGenes = oIni.LoadData("Constraints", "NumActiveGenes", 0)
        oGA.ConstraintMaxNumActiveGenes = oIni.LoadData("Constraints", "MaxGenes", 0)
        oGA.ConstraintMinRewardRisk = CSng(oIni.LoadData("Constraints", "RewardRisk", 0.0))
        oGA.ConstraintMinHRProfit = CSng(oIni.LoadData("Constraints", "HRProfit", 0.0))
        oGA.ConstraintMinEC = CSng(oIni.LoadData("Constraints", "MinEC", 0.0))

        oGA.ConstraintMinProfitEnabled = oIni.LoadData("Constraints", "EnableProfit", False)
        oGA.ConstraintMinAPREnabled = oIni.LoadData("Constraints", "EnableAPR", False)
        oGA.ConstraintMinHitsEnabled = oIni.LoadData("Constraints", "EnableHits", True)
        oGA.ConstraintMaxHitsEnabled = oIni.LoadData("Constraints", "EnableMaxHits", False)
        oGA.ConstraintMaxGenesEnabled = oIni.LoadData("Constraints", "EnableMaxGenes", False)
        oGA.ConstraintMinUniquenessEnabled = oIni.LoadData("Constraints", "EnableUniqueness", False)
        oGA.ConstraintMinHitRateEnabled = oIni.LoadData("Constraints", "EnableHitRate", False)
        oGA.ConstraintMaxExcursionEnabled = oIni.LoadData("Constraints", "EnableMaxExcursion", False)
        oGA.ConstraintMinECEnabled = oIni.LoadData("Constraints", "EnableMinEC", False)

        oGA.AutoDisableGenes = oIni.LoadData("Settings", "AutoDisableGenes", False)
        oGA.AutoDisablePercent = CSng(oIni.LoadData("Settings", "AutoDisablePercent", 50.0))
        oGA.AutoDisableHighest = oIni.LoadData("Settings", "AutoDisableHighest", False)
        oGA.AutoDisableMetric = oIni.LoadData("Settings", "AutoDisableMetric", 0)

        oGA.ShowDisableLong = oIni.LoadData("Settings", "ShowDisableLong", True)

        'Get the replacment parameter.
        msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
        ' The VBA targets and data filter settings are kept per direction on this block, not on
        ' oGA, so later code reads them from the block fields.
        msVBATargetShort = oIni.LoadData("Settings", "VBATargetShort", "")

        msDataFilterLong = oIni.LoadData("Settings", "DataFilterLong", "")
        msDataFilterShort = oIni.LoadData("Settings", "DataFilterShort", "")
        msDataFilterLongSymbol = oIni.LoadData("Settings", "DataFilterLongSymbol", "")
        msDataFilterShortSymbol = oIni.LoadData("Settings", "DataFilterShortSymbol", "")
        ' Timeframes default to 0, and the two TFDynamic flags default to True.
        mnDataFilterLongTimeframe = oIni.LoadData("Settings", "DataFilterLongTimeframe", 0)
        mnDataFilterShortTimeframe = oIni.LoadData("Settings", "DataFilterShortTimeframe", 0)
        mbDataFilterLongTFDynamic = oIni.LoadData("Settings", "DataFilterLongTFDynamic", True)
        mbDataFilterShortTFDynamic = oIni.LoadData("Settings", "DataFilterShortTFDynamic", True)

        ' The stored integer is cast straight to enuCannedAccuracy without a range check. It is
        ' later used as the index into matCannedSettings, and only entries 0 to 3 are loaded here.
        mnCannedSetting = CType(oIni.LoadData("General", "CannedSetting", 0), enuCannedAccuracy)
        ' Slot 0 comes from the plain Filters section and slots 1 to 3 from the Low, Medium and
        ' High sections. Each LoadFilter call replaces the array element through its ByRef
        ' parameter.
        LoadFilter(matCannedSettings(0), oIni, "Filters")
        LoadFilter(matCannedSettings(1), oIni, "Filters_Low")
        LoadFilter(matCannedSettings(2), oIni, "Filters_Medium")
        LoadFilter(matCannedSettings(3), oIni, "Filters_High")

        ' This must run after the four loads above, because it copies the chosen slot onto the GA;
        ' run earlier, it would copy an entry that had not been loaded yet.
        SetFilterValues(oGA, matCannedSettings(CInt(mnCannedSetting)))

        'Load the dynamic E/D settings
        If oGA.Dynamic Then
            ' ShowDate is read only for dynamic runs, so in the non-dynamic case mdSelectedDate
            ' keeps whatever value it already had.
            mdSelectedDate = oIni.LoadData("Settings", "ShowDate", #1/1/1970#)
        End If

        oGA.mbTraining_EnableValidation = oIni.LoadData("GASettings", "Training_EnableValidation", False)
        oGA.mnDataSetValidationMethod = oIni.LoadData("GASettings", "DataSetValidationMethod", CInt(CGADataSet.EnumDataSetMethod.FIXED))
        ' A stored NONE method is quietly turned into FIXED, so settings files saved with NONE
        ' still load with a usable validation method.
        If oGA.mnDataSetValidationMethod = CGADataSet.EnumDataSetMethod.NONE Then
            'deleted from UI - switch to fixed number of days, if loaded.
            oGA.mnDataSetValidationMethod = CGADataSet.EnumDataSetMethod.FIXED
        End If
        oGA.mnNumValidationDataSets = oIni.LoadData("GASettings", "NumValidationDataSets", 1)

        ' Both bar counts default to 20 when their keys are absent.
        oGA.mnValidationTrainingNumBars = oIni.LoadData("GASettings", "ValidationTrainingNumBars", 20)
        oGA.mnValidateNumBars = oIni.LoadData("GASettings", "ValidateNumBars", 20)

        ' Of the six tuning switches, only PPT and HR default to on.
        oGA.mbTuning_TunePPT = oIni.LoadData("Tuning", "TunePPT", True)
        oGA.mbTuning_TuneHR = oIni.LoadData("Tuning", "TuneHR", True)
        oGA.mbTuning_TuneEC = oIni.LoadData("Tuning", "TuneEC", False)
        oGA.mbTuning_TuneAPR = oIni.LoadData("Tuning", "TuneAPR", False)
        oGA.mbTuning_TuneUniqueness = oIni.LoadData("Tuning", "TuneUniqueness", False)
        oGA.mbTuning_TuneHits = oIni.LoadData("Tuning", "TuneHits", False)

        oGA.AutoInputs = oIni.LoadData("GASettings", "AutoInputs", False)
        oGA.UploadInputStatsEnabled = oIni.LoadData("GASettings", "UploadInputStats", False)
        oGA.AutoInputsMaxInputs = oIni.LoadData("GASettings", "AutoInputsMaxInputs", 50)
        oGA.AutoInputsNumInputReplacement = oIni.LoadData("GASettings", "AutoInputsNumInputReplacement", 10)
    End Sub

    ''' <summary>
    ''' The lookup is built positionally from 29 loaded values, so the argument order must match the
    ''' TypeGALookup constructor exactly; swapping two lines would silently put a value into the
    ''' wrong field. When the keys are absent, only the Hits filter starts enabled, with a minimum
    ''' of 1, and the defaults are 10 for MaxNumActiveGenes and 1000 for DesiredSignals. The ini
    ''' keys are the same ones SaveFilter writes.
    ''' </summary>
    Private Sub LoadFilter(ByRef tFilter As CGeneticAlgorithm.TypeGALookup, ByVal oIni As CIni, ByVal sSection As String)
        tFilter = New CGeneticAlgorithm.TypeGALookup(
            oIni.LoadData(sSection, "EnableAPR", False),
            oIni.LoadData(sSection, "APR", 0.0F),
            oIni.LoadData(sSection, "EnableProfit", False),
            oIni.LoadData(sSection, "Profit", 0.0F),
            oIni.LoadData(sSection, "EnableHitRate", False),
            oIni.LoadData(sSection, "HitRate", 0.0F),
            oIni.LoadData(sSection, "EnableHits", True),
            oIni.LoadData(sSection, "Hits", 1),
            oIni.LoadData(sSection, "EnableDeviation", False),
            oIni.LoadData(sSection, "Deviation", 0.0F),
            oIni.LoadData(sSection, "EnableMinSNR", False),
            oIni.LoadData(sSection, "MinSNR", 0.0F),
            oIni.LoadData(sSection, "EnableMinWildersRisk", False),
            oIni.LoadData(sSection, "MinWildersRisk", 0.0F),
            oIni.LoadData(sSection, "EnableMinExcursion", False),
            oIni.LoadData(sSection, "MinExcursion", 0.0F),
            oIni.LoadData(sSection, "EnableMinBarsInTrade", False),
            oIni.LoadData(sSection, "MinBarsInTrade", 0.0F),
            oIni.LoadData(sSection, "EnableMaxBarsInTrade", False),
            oIni.LoadData(sSection, "MaxBarsInTrade", 0.0F),
            oIni.LoadData(sSection, "EnableMinNumActiveGenes", False),
            oIni.LoadData(sSection, "MinNumActiveGenes", 0),
            oIni.LoadData(sSection, "EnableMaxNumActiveGenes", False),
            oIni.LoadData(sSection, "MaxNumActiveGenes", 10),
            oIni.LoadData(sSection, "EnableUniqueness", False),
            oIni.LoadData(sSection, "Uniqueness", 0.0F),
            oIni.LoadData(sSection, "AutomaticAdjustment", False),
            CType(oIni.LoadData(sSection, "AutomaticMetric", 1), CGeneticAlgorithm.enuGALookupType),
            oIni.LoadData(sSection, "DesiredSignals", 1000.0F))
    End Sub

    ''' <summary>
    ''' Writes the 29 fields under the same key names LoadFilter reads, so saving a lookup and then
    ''' loading it from the same section gives back the same settings.
    ''' </summary>
    Private Sub SaveFilter(ByVal tFilter As CGeneticAlgorithm.TypeGALookup, ByVal oIni As CIni, ByVal sSection As String)
        oIni.SaveData(sSection, "Profit", tFilter.MinPPT)
        oIni.SaveData(sSection, "APR", tFilter.MinAPR)
        oIni.SaveData(sSection, "Hits", tFilter.MinHits)
        oIni.SaveData(sSection, "Uniqueness", tFilter.MinUniqueness)
        oIni.SaveData(sSection, "HitRate", tFilter.MinHitRate)
        oIni.SaveData(sSection, "Deviation", tFilter.MaxDeviation)
        oIni.SaveData(sSection, "MinSNR", tFilter.MinSNR)
        oIni.SaveData(sSection, "MinWildersRisk", tFilter.MinWildersRisk)
        oIni.SaveData(sSection, "MinExcursion", tFilter.MinExcursion)
        oIni.SaveData(sSection, "MinBarsInTrade", tFilter.MinBarsInTrade)
        oIni.SaveData(sSection, "MaxBarsInTrade", tFilter.MaxBarsInTrade)
        oIni.SaveData(sSection, "MinNumActiveGenes", tFilter.MinNumActiveGenes)
        oIni.SaveData(sSection, "MaxNumActiveGenes", tFilter.MaxNumActiveGenes)
        oIni.SaveData(sSection, "EnableProfit", tFilter.EnableMinPPT)
        oIni.SaveData(sSection, "EnableAPR", tFilter.EnableMinAPR)
        oIni.SaveData(sSection, "EnableHits", tFilter.EnableMinHits)
        oIni.SaveData(sSection, "EnableUniqueness", tFilter.EnableMinUniqueness)
        oIni.SaveData(sSection, "EnableHitRate", tFilter.EnableMinHitRate)
        oIni.SaveData(sSection, "EnableDeviation", tFilter.EnableMaxDeviation)
        oIni.SaveData(sSection, "EnableMinSNR", tFilter.EnableMinSNR)
        oIni.SaveData(sSection, "EnableMinWildersRisk", tFilter.EnableMinWildersRisk)
        oIni.SaveData(sSection, "EnableMinExcursion", tFilter.EnableMinExcursion)
        oIni.SaveData(sSection, "EnableMinBarsInTrade", tFilter.EnableMinBarsInTrade)
        oIni.SaveData(sSection, "EnableMaxBarsInTrade", tFilter.EnableMaxBarsInTrade)
        oIni.SaveData(sSection, "EnableMinNumActiveGenes", tFilter.EnableMinNumActiveGenes)
        oIni.SaveData(sSection, "EnableMaxNumActiveGenes", tFilter.EnableMaxNumActiveGenes)
        oIni.SaveData(sSection, "AutomaticAdjustment", tFilter.AutomaticAdjustment)
        ' The enum is stored as its integer value, and LoadFilter casts it back with CType.
        oIni.SaveData(sSection, "AutomaticMetric", CInt(tFilter.AutomaticMetric))
        oIni.SaveData(sSection, "DesiredSignals", tFilter.DesiredSignals)
    End Sub

    ''' <summary>
    ''' Only the filter thresholds, their enable flags, DesiredSignals and the automatic-adjustment
    ''' settings are copied. The lookup's MaxDeviation goes to the GA's FilterStdDev pair.
    ''' </summary>
    Private Sub SetFilterValues(ByVal oGA As CGeneticAlgorithm, ByVal tFilter As CGeneticAlgorithm.TypeGALookup)
        ' Canned setting changes. Copy values to our GA object
        oGA.FilterProfit = tFilter.MinPPT
        oGA.FilterAPR = tFilter.MinAPR
        oGA.FilterHits = tFilter.MinHits
        oGA.FilterHitRate = tFilter.MinHitRate
        oGA.FilterStdDev = tFilter.MaxDeviation
        oGA.FilterMinNumActiveGenes = tFilter.MinNumActiveGenes
        oGA.FilterMaxNumActiveGenes = tFilter.MaxNumActiveGenes
        oGA.FilterMinExcursion = tFilter.MinExcursion
        oGA.FilterMinWildersRisk = tFilter.MinWildersRisk
        oGA.FilterMinSNR = tFilter.MinSNR
        oGA.FilterMinBarsInTrade = tFilter.MinBarsInTrade
        oGA.FilterMaxBarsInTrade = tFilter.MaxBarsInTrade
        oGA.FilterMinUniqueness = tFilter.MinUniqueness
        oGA.DesiredSignals = tFilter.DesiredSignals
        oGA.FilterProfitEnabled = tFilter.EnableMinPPT
        oGA.FilterAPREnabled = tFilter.EnableMinAPR
        oGA.FilterHitsEnabled = tFilter.EnableMinHits
        oGA.FilterHitRateEnabled = tFilter.EnableMinHitRate
        oGA.FilterStdDevEnabled = tFilter.EnableMaxDeviation
        oGA.FilterMinNumActiveGenesEnabled = tFilter.EnableMinNumActiveGenes
        oGA.FilterMaxNumActiveGenesEnabled = tFilter.EnableMaxNumActiveGenes
        oGA.FilterMinExcursionEnabled = tFilter.EnableMinExcursion
        oGA.FilterMinWildersRiskEnabled = tFilter.EnableMinWildersRisk
        oGA.FilterMinSNREnabled = tFilter.EnableMinSNR
        oGA.FilterMinBarsInTradeEnabled = tFilter.EnableMinBarsInTrade
        oGA.FilterMaxBarsInTradeEnabled = tFilter.EnableMaxBarsInTrade
        oGA.FilterMinUniquenessEnabled = tFilter.EnableMinUniqueness
        oGA.AutomaticAdjustment = tFilter.AutomaticAdjustment
        oGA.AutomaticMetric = tFilter.AutomaticMetric
    End Sub

    ''' <summary>
    ''' Every check result is combined with And. Because And (unlike AndAlso) evaluates both sides,
    ''' every check still runs after one fails. A single mismatch in any of the four tables makes
    ''' bValid False, which raises the error at the end.
    ''' </summary>
    Private Sub ValidateTables(ByVal oConn As CADOConnection)
        'Make sure that the games table has the correct schema.
        Dim bOptional As Boolean = False

        ' The genes table is checked column by column for type, with a size of 255 for the text
        ' columns. There are 38 column names here, the count NumFieldCheck expects below.
        Dim bValid As Boolean = oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Number", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Measurement", OleDbType.WChar, 255, True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Symbol", OleDbType.WChar, 255, True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Timeframe", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Dynamic", OleDbType.Boolean, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Tolerance", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Signal", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Req", OleDbType.Boolean, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "PreserveGeneLong", OleDbType.Boolean, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "PreserveGeneShort", OleDbType.Boolean, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "FrequencyDomain", OleDbType.Boolean, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "FDFormula", OleDbType.WChar, 255, True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "FDParent", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Type", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DisabledLong", OleDbType.Boolean, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DisabledShort", OleDbType.Boolean, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "IterationsLong", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "IterationsShort", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "UsedLong", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "UsedShort", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "RemovedLong", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "RemovedShort", OleDbType.Integer, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaFitnessLong", OleDbType.Double, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaFitnessShort", OleDbType.Double, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StDevLong", OleDbType.Double, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StDevShort", OleDbType.Double, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaPPTLong", OleDbType.Double, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaPPTShort", OleDbType.Double, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevPPTLong", OleDbType.Double, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevPPTShort", OleDbType.Double, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaHRLong", OleDbType.Double, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaHRShort", OleDbType.Double, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevHRLong", OleDbType.Double, , True) _
             And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevHRShort", OleDbType.Double, , True, , bOptional _
                 And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaECLong", OleDbType.Double, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaECShort", OleDbType.Double, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevECLong", OleDbType.Double, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevECShort", OleDbType.Double, , True))

        ' The genes table must have Number as its primary key.
        bValid = bValid And _
                 oConn.PrimaryKeyCheck(msUniqueID & GENES_TABLE, New String() {"Number"})
        ' The 38 passed here equals the number of genes-table columns checked above. Adding a
        ' column to the table means updating both the field checks and this count.
        bValid = bValid And _
                 oConn.NumFieldCheck(msUniqueID & GENES_TABLE, 38)

        ' The system parameters table has the same four columns that CreateSystemParamsTable
        ' creates.
        bValid = bValid _
                 And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Number", OleDbType.Integer, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Parameter", OleDbType.Integer, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "ParameterName", OleDbType.WChar, 255, True) _
                 And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Value", OleDbType.Single, , True)

        ' The composite key (Number, Parameter) matches the Primary Key clause in
        ' CreateSystemParamsTable.
        bValid = bValid And _
                 oConn.PrimaryKeyCheck(msUniqueID & SYSTEMPARAMS_TABLE, New String() {"Number", "Parameter"})
        bValid = bValid And _
                 oConn.NumFieldCheck(msUniqueID & SYSTEMPARAMS_TABLE, 4)

        'Make sure that the Filter table has the correct schema
        bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Number", OleDbType.Integer, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Measurement", OleDbType.WChar, 255, True) _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Symbol", OleDbType.WChar, 255, True) _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Timeframe", OleDbType.Integer, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Dynamic", OleDbType.Boolean, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Tolerance", OleDbType.Integer, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Signal", OleDbType.Integer, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Req", OleDbType.Boolean, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Type", OleDbType.Integer, , True) _
                 And bValid = bValid _
                 And oConn.PrimaryKeyCheck(msUniqueID & FILTERS_TABLE, New String() {"Number"})
        ' The 9 equals the nine filter columns checked above.
        bValid = bValid And _
                 oConn.NumFieldCheck(msUniqueID & FILTERS_TABLE, 9)

        ' The filter parameters table has the same layout as the system parameters table, since
        ' CreateSystemParamsTable builds both.
        bValid = bValid _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERSPARAMS_TABLE, "Number", OleDbType.Integer, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERSPARAMS_TABLE, "Parameter", OleDbType.Integer, , True) _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERSPARAMS_TABLE, "ParameterName", OleDbType.WChar, 255, True) _
                 And oConn.FieldTypeCheck(msUniqueID & FILTERSPARAMS_TABLE, "Value", OleDbType.Single, , True)

        bValid = bValid And _
                 oConn.PrimaryKeyCheck(msUniqueID & FILTERSPARAMS_TABLE, New String() {"Number", "Parameter"})
        bValid = bValid And _
                 oConn.NumFieldCheck(msUniqueID & FILTERSPARAMS_TABLE, 4)

        ' Err.Raise turns a failed check into an exception, and it is not caught here, so the
        ' caller stops loading the strategy.
        If Not bValid Then
            Err.Raise(-1, "CBlockGASignals.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If
    End Sub

    ''' <summary>
    ''' Creates only tables that do not exist yet and never alters an existing one. A table left
    ''' over from an older layout is therefore not repaired here, and ValidateTables will reject it.
    ''' The genes and filters calls differ only in their final flag, while ValidateTables expects 38
    ''' columns for genes and 9 for filters.
    ''' </summary>
    Private Sub CreateAllTables(ByVal oConn As CADOConnection, ByVal oIni As CIni)
        If Not oConn.TableExists(msUniqueID & GENES_TABLE) Then
            ' CreateGAGenesTable takes the prefix and the suffix separately, while
            ' CreateSystemParamsTable adds msUniqueID itself.
            DaldeVex.CGeneticAlgorithm.CreateGAGenesTable(oConn, msUniqueID, GENES_TABLE, True)
        End If

        If Not oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then
            CreateSystemParamsTable(oConn, SYSTEMPARAMS_TABLE)
        End If

        If Not oConn.TableExists(msUniqueID & FILTERS_TABLE) Then
            DaldeVex.CGeneticAlgorithm.CreateGAGenesTable(oConn, msUniqueID, FILTERS_TABLE, False)
        End If

        If Not oConn.TableExists(msUniqueID & FILTERSPARAMS_TABLE) Then
            CreateSystemParamsTable(oConn, FILTERSPARAMS_TABLE)
        End If
    End Sub

    ''' <summary>
    ''' The table name is bracketed, and all four columns are NOT NULL, with a composite primary key
    ''' on Number and Parameter. This is the layout ValidateTables checks for both the system and
    ''' the filter parameter tables.
    ''' </summary>
    Private Sub CreateSystemParamsTable(ByVal oConn As CADOConnection, ByVal sTable As String)
        Dim sSQL As String
        sSQL = "CREATE TABLE [" & msUniqueID & sTable & _
                "] ([Number]             INT NOT NULL, " & _
                "[Parameter]           INT NOT NULL, " & _
                "[ParameterName]       TEXT(255) NOT NULL, " & _
                "[Value]               SINGLE NOT NULL, " & _
                "Primary Key ([Number], [Parameter]))"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Deleting before inserting makes a repeated call for the same name replace that indicator's
    ''' rows instead of adding duplicates. An indicator with no parameters therefore just clears its
    ''' rows. The table is msUniqueID plus the fixed suffix _Parameters, which ValidateTables does
    ''' not check.
    ''' </summary>
    Private Sub AddInputParameter(ByVal oConnection As CADOConnection, ByVal oIndicator As CIndicatorBase, ByVal sName As String)
        Dim sSQL As String
        Dim nEachParam As Integer
        Dim nValue As Single

        ' The name is built into the SQL text rather than passed as a parameter. It goes through
        ' SQLFixup here and in the inserts, so the WHERE clause and the inserted rows use the same
        ' string.
        sSQL = "DELETE FROM [" & Me.msUniqueID & "_Parameters] " & _
                "WHERE [Name]='" & SQLFixup(sName) & "'"
        oConnection.ExecuteNonQuery(sSQL)

        ' One row is written for each parameter, with the loop index as Parameter. For example, an
        ' indicator with three parameters gets rows 0, 1 and 2, each holding its parameter name
        ' and value.
        For nEachParam = 0 To oIndicator.NumParameters - 1
            ' The parameter value is narrowed to Single for the Value column, and the index is
            ' cast to Short because the indicator's accessors take a Short.
            nValue = CSng(oIndicator.ParameterValue(CShort(nEachParam)))
            sSQL = "INSERT INTO [" & msUniqueID & "_Parameters] ([Name], [Parameter], [ParameterName], [Value]) VALUES " & _
                    "('" & SQLFixup(sName) & "', " & CStr(nEachParam) & ", '" & SQLFixup(oIndicator.ParameterName(CShort(nEachParam))) & "', " & NumericToUS(nValue) & ")"
            oConnection.ExecuteNonQuery(sSQL)
        Next
    End Sub

End Class
