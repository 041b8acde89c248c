' Loads the genetic-algorithm input tables, writes its settings to an INI file, computes
' per-record target constraints for training, and scans records against trained rules to produce
' signals. LoadInputs reads the gene, filter and parameter tables named with the msUniqueID
' prefix. CalculateTarget fills per-record constraint arrays through CalculateTargetPerRecord.
' SearchMatchesOld matches discretized record data against rule genes, writing signals, scores,
' probe objects and an optional per-record statistic chosen by Statistic and Calculation.
' moGeneticAlgorithm, mcolGenes and matGA are shared state and must be populated before the target
' and search methods run; ResetGAData and DeleteResults clear stored knowledge bases and samples.
Option Strict On
Imports CallaRo
Imports PelviLix
Imports DaldeVex

Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase

#Region "Declarations"

#End Region


#Region " Private Functions "

    Private Sub LoadInputs(oConnection As CADOConnection)

        ' Each existing table or DataSet is disposed before its field is reassigned below, so
        ' repeated calls do not keep the previous copies alive.
        If mdtGAGenes IsNot Nothing Then mdtGAGenes.Dispose()
        If mdtSystemParams IsNot Nothing Then mdtSystemParams.Dispose()
        If mdsData IsNot Nothing Then mdsData.Dispose()
        If mdtFilters IsNot Nothing Then mdtFilters.Dispose()
        If mdtFiltersParams IsNot Nothing Then mdtFiltersParams.Dispose()
        If mdsFiltersData IsNot Nothing Then mdsFiltersData.Dispose()

        'load all tables used for inputs (GA genes, data filter definitions, system params)
        mdtGAGenes = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_GAGenes] ORDER BY Number ASC", msUniqueID & GENES_TABLE)
        ' Parameter tables are sorted by Number and then Parameter, so each parent row's
        ' parameters come back grouped and in a stable order.
        mdtSystemParams = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC", msUniqueID & SYSTEMPARAMS_TABLE)
        ' The genes table and its parameter table are passed to ConnectTables with Number as the
        ' key column on both sides, and the result replaces mdsData; the same pairing is repeated
        ' below for the data filters.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtGAGenes, "Number", mdtSystemParams, "Number")
        mdtFilters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_DataFilters] ORDER BY Number ASC", msUniqueID & FILTERS_TABLE)
        mdtFiltersParams = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_FilterParams] ORDER BY Number ASC, Parameter ASC", msUniqueID & FILTERSPARAMS_TABLE)
        mdsFiltersData = CADOConnection.ConnectTables("Parameters", mdtFilters, "Number", mdtFiltersParams, "Number")

    End Sub

    ''' <summary>
    ''' Sets the ReRun flag and then removes stored results: knowledge bases for the genes in
    ''' mcolGenes, both info tables (the True and False variants) and the collected samples.
    ''' </summary>
    Friend Sub ResetGAData()
        moGeneticAlgorithm.ReRun = True
        moGeneticAlgorithm.DeleteKBs(mcolGenes, True)
        moGeneticAlgorithm.DeleteInfoTable(True)
        moGeneticAlgorithm.DeleteInfoTable(False)
        moGeneticAlgorithm.DeleteSamples()
    End Sub

    ''' <summary>
    ''' Writes every setting as section/key pairs through CIni.SaveData. Enum-valued settings are
    ''' stored as Int32 via CInt, so whatever reads them back must convert the integer to the enum.
    ''' Several keys differ from the member they hold: NoOfSurvivors stores NoOfRules, MaxIter
    ''' stores Iterations and MaxGenes stores ConstraintMaxNumActiveGenes, so a loader must use
    ''' these exact keys.
    ''' </summary>
    Friend Sub SaveINISettings(oIni As CIni)
        ' Both stop objects go through SaveStop, which decides the section each one is written to.
        SaveStop(oIni, moStopNBar)
        SaveStop(oIni, moStopNPP)
        oIni.SaveData("FitnessType", "Value", CInt(moGeneticAlgorithm.FitnessType))
        oIni.SaveData("GASettings", "RecencyWeighting", moGeneticAlgorithm.RecencyWeighting)
        oIni.SaveData("GASettings", "WeightingCoefficient", moGeneticAlgorithm.WeightingCoefficient)
        oIni.SaveData("GASettings", "PenaltyFunction", moGeneticAlgorithm.PenaltyFunction)
        oIni.SaveData("GASettings", "PenaltyMultiplier", moGeneticAlgorithm.PenaltyMultiplier)
        oIni.SaveData("GASettings", "ORFilters", moGeneticAlgorithm.ORFilters)
        oIni.SaveData("Rerun", "Value", moGeneticAlgorithm.ReRun)
        oIni.SaveData("Samples", "Collected", mbDataCollectionComplete)
        oIni.SaveData("TrainBarsCount", "Value", mnTrainBarsCount)
        oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
        oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        oIni.SaveData("GASettings", "ECMaxPositions", moGeneticAlgorithm.ECMaxPositions)
        oIni.SaveData("GASettings", "AutomaticConstraintTuning", moGeneticAlgorithm.AutomaticConstraintTuning)
        oIni.SaveData("GASettings", "Automatic", moGeneticAlgorithm.Automatic)
        oIni.SaveData("GASettings", "NoOfGenes", CInt(moGeneticAlgorithm.Genes))
        oIni.SaveData("GASettings", "RunFor", CInt(moGeneticAlgorithm.RunFor))
        oIni.SaveData("GASettings", "Dynamic", moGeneticAlgorithm.Dynamic)
        oIni.SaveData("GASettings", "DynamicStep", CInt(moGeneticAlgorithm.DynamicStep))
        oIni.SaveData("GASettings", "DynamicLockTrainedPeriods", moGeneticAlgorithm.DynamicLockTrainedPeriods)
        oIni.SaveData("GASettings", "DataPeriod", moGeneticAlgorithm.DataPeriod)
        oIni.SaveData("GASettings", "BarsPriorTo", moGeneticAlgorithm.BarsPriorTo)
        oIni.SaveData("GASettings", "LastDate", moGeneticAlgorithm.LastDate)
        oIni.SaveData("GASettings", "DontCare", moGeneticAlgorithm.DontCare)
        oIni.SaveData("GASettings", "Discretization", CInt(moGeneticAlgorithm.Discretization))
        oIni.SaveData("GASettings", "NoOfSurvivors", CInt(moGeneticAlgorithm.NoOfRules))
        oIni.SaveData("GASettings", "PopulationSize", CInt(moGeneticAlgorithm.PopulationSize))
        oIni.SaveData("GASettings", "MutationRate", CInt(moGeneticAlgorithm.MutationRate))
        oIni.SaveData("GASettings", "CombineHits", moGeneticAlgorithm.CombineHits)
        oIni.SaveData("GASettings", "CombineUpToExit", moGeneticAlgorithm.CombineUpToExit)
        oIni.SaveData("GASettings", "ConsecutiveBars", moGeneticAlgorithm.ConsecutiveBars)
        oIni.SaveData("GASettings", "FrequencyDomain", moGeneticAlgorithm.FrequencyDomain)
        oIni.SaveData("GASettings", "Manual", moGeneticAlgorithm.Manual)
        oIni.SaveData("GASettings", "MaxIter", moGeneticAlgorithm.Iterations)
        oIni.SaveData("GASettings", "Reinitialize", moGeneticAlgorithm.Reinitialize)
        oIni.SaveData("Constraints", "Profit", moGeneticAlgorithm.ConstraintMinProfit)
        oIni.SaveData("Constraints", "APR", moGeneticAlgorithm.ConstraintMinAPR)
        oIni.SaveData("Constraints", "Hits", moGeneticAlgorithm.ConstraintMinHits)
        oIni.SaveData("Constraints", "MaxHits", moGeneticAlgorithm.ConstraintMaxHits)
        ' These four values are read from public fields of the algorithm rather than properties;
        ' each AsPercentage flag is saved next to the percentage it pairs with.
        oIni.SaveData("Constraints", "HitsPercentage", moGeneticAlgorithm.mfConstraintMinHitsPercentage)
        oIni.SaveData("Constraints", "MaxHitsPercentage", moGeneticAlgorithm.mfConstraintMaxHitsPercentage)
        oIni.SaveData("Constraints", "ConstraintMinHitsAsPercentage", moGeneticAlgorithm.mbConstraintMinHitsAsPercentage)
        oIni.SaveData("Constraints", "ConstraintMaxHitsAsPercentage", moGeneticAlgorithm.mbConstraintMaxHitsAsPercentage)
        oIni.SaveData("Constraints", "Uniqueness", moGeneticAlgorithm.ConstraintMinUniqueness)
        oIni.SaveData("Constraints", "HitRate", moGeneticAlgorithm.ConstraintMinHitRate)
        oIni.SaveData("Constraints", "MaxExcursion", moGeneticAlgorithm.ConstraintMaxExcursion)
        oIni.SaveData("Constraints", "NumActiveGenes", moGeneticAlgorithm.ConstraintMinNumActiveGenes)
        oIni.SaveData("Constraints", "MaxGenes", moGeneticAlgorithm.ConstraintMaxNumActiveGenes)
        oIni.SaveData("Constraints", "RewardRisk", moGeneticAlgorithm.ConstraintMinRewardRisk)
        oIni.SaveData("Constraints", "HRProfit", moGeneticAlgorithm.ConstraintMinHRProfit)
        oIni.SaveData("Constraints", "MinEC", moGeneticAlgorithm.ConstraintMinEC)
        oIni.SaveData("Constraints", "EnableProfit", moGeneticAlgorithm.ConstraintMinProfitEnabled)
        oIni.SaveData("Constraints", "EnableAPR", moGeneticAlgorithm.ConstraintMinAPREnabled)
        oIni.SaveData("Constraints", "EnableHits", moGeneticAlgorithm.ConstraintMinHitsEnabled)
        oIni.SaveData("Constraints", "EnableMaxHits", moGeneticAlgorithm.ConstraintMaxHitsEnabled)
        oIni.SaveData("Constraints", "EnableMaxGenes", moGeneticAlgorithm.ConstraintMaxGenesEnabled)
        oIni.SaveData("Constraints", "EnableUniqueness", moGeneticAlgorithm.ConstraintMinUniquenessEnabled)
        oIni.SaveData("Constraints", "EnableHitRate", moGeneticAlgorithm.ConstraintMinHitRateEnabled)
        oIni.SaveData("Constraints", "EnableMaxExcursion", moGeneticAlgorithm.ConstraintMaxExcursionEnabled)
        oIni.SaveData("Constraints", "EnableMinEC", moGeneticAlgorithm.ConstraintMinECEnabled)
        oIni.SaveData("Settings", "AutoDisableGenes", moGeneticAlgorithm.AutoDisableGenes)
        oIni.SaveData("Settings", "AutoDisablePercent", moGeneticAlgorithm.AutoDisablePercent)
        oIni.SaveData("Settings", "AutoDisableHighest", moGeneticAlgorithm.AutoDisableHighest)
        oIni.SaveData("Settings", "AutoDisableMetric", moGeneticAlgorithm.AutoDisableMetric)
        oIni.SaveData("Settings", "ShowDisableLong", moGeneticAlgorithm.ShowDisableLong)
        oIni.SaveData("Settings", "VBATargetLong", msVBATargetLong)
        oIni.SaveData("Settings", "VBATargetShort", msVBATargetShort)
        oIni.SaveData("Settings", "DataFilterLong", msDataFilterLong)
        oIni.SaveData("Settings", "DataFilterShort", msDataFilterShort)
        oIni.SaveData("Settings", "DataFilterLongSymbol", msDataFilterLongSymbol)
        oIni.SaveData("Settings", "DataFilterShortSymbol", msDataFilterShortSymbol)
        oIni.SaveData("Settings", "DataFilterLongTimeframe", mnDataFilterLongTimeframe)
        oIni.SaveData("Settings", "DataFilterShortTimeframe", mnDataFilterShortTimeframe)
        oIni.SaveData("Settings", "DataFilterLongTFDynamic", mbDataFilterLongTFDynamic)
        oIni.SaveData("Settings", "DataFilterShortTFDynamic", mbDataFilterShortTFDynamic)

        ' The canned setting index is saved as an integer, then matCannedSettings slots 0 to 3 are
        ' written to sections Filters, Filters_Low, Filters_Medium and Filters_High; the array
        ' must hold at least four entries or this throws IndexOutOfRangeException.
        oIni.SaveData("General", "CannedSetting", CInt(mnCannedSetting))
        SaveFilter(matCannedSettings(0), oIni, "Filters")
        SaveFilter(matCannedSettings(1), oIni, "Filters_Low")
        SaveFilter(matCannedSettings(2), oIni, "Filters_Medium")
        SaveFilter(matCannedSettings(3), oIni, "Filters_High")
        ' The symbol filter writes itself into the SymbolFilter section.
        mtSymbolFilter.Save(oIni, "SymbolFilter")

        oIni.SaveData("Filters", "EnableRuleNumberFilter", moGeneticAlgorithm.FilterRuleNumberEnabled)
        oIni.SaveData("Filters", "RuleNumberFilter", moGeneticAlgorithm.FilterRuleNumber)
        oIni.SaveData("Settings", "ShowDate", mdSelectedDate)

        ' Validation settings come from the algorithm's fields, and the validation method enum is
        ' stored as an integer.
        oIni.SaveData("GASettings", "Training_EnableValidation", moGeneticAlgorithm.mbTraining_EnableValidation)
        oIni.SaveData("GASettings", "DataSetValidationMethod", CInt(moGeneticAlgorithm.mnDataSetValidationMethod))
        oIni.SaveData("GASettings", "NumValidationDataSets", moGeneticAlgorithm.mnNumValidationDataSets)
        oIni.SaveData("GASettings", "ValidationTrainingNumBars", moGeneticAlgorithm.mnValidationTrainingNumBars)
        oIni.SaveData("GASettings", "ValidateNumBars", moGeneticAlgorithm.mnValidateNumBars)
        oIni.SaveData("GASettings", "AutoInputs", moGeneticAlgorithm.AutoInputs)
        oIni.SaveData("GASettings", "UploadInputStats", moGeneticAlgorithm.UploadInputStatsEnabled)
        oIni.SaveData("GASettings", "AutoInputsMaxInputs", moGeneticAlgorithm.AutoInputsMaxInputs)
        oIni.SaveData("GASettings", "AutoInputsNumInputReplacement", moGeneticAlgorithm.AutoInputsNumInputReplacement)

        oIni.SaveData("Tuning", "TunePPT", moGeneticAlgorithm.mbTuning_TunePPT)
        oIni.SaveData("Tuning", "TuneHR", moGeneticAlgorithm.mbTuning_TuneHR)
        oIni.SaveData("Tuning", "TuneEC", moGeneticAlgorithm.mbTuning_TuneEC)
        oIni.SaveData("Tuning", "TuneAPR", moGeneticAlgorithm.mbTuning_TuneAPR)
        oIni.SaveData("Tuning", "TuneUniqueness", moGeneticAlgorithm.mbTuning_TuneUniqueness)
        oIni.SaveData("Tuning", "TuneHits", moGeneticAlgorithm.mbTuning_TuneHits)
    End Sub

    ''' <summary>
    ''' Clears knowledge bases and samples as ResetGAData does, but leaves the ReRun flag and info
    ''' tables untouched. It then compacts the strategy database; when msStrategyPath is Nothing the
    ''' compaction is skipped.
    ''' </summary>
    Private Sub DeleteResults()
        moGeneticAlgorithm.DeleteKBs(mcolGenes, True)
        moGeneticAlgorithm.DeleteSamples()
        If msStrategyPath IsNot Nothing Then DBCompact(msStrategyPath)
    End Sub

    ''' <summary>
    ''' Returns the HashSet held in mcolUserDataFilters itself, so a caller that adds or removes
    ''' entries changes this block's set.
    ''' </summary>
    Friend ReadOnly Property UserDataFilters As HashSet(Of String)
        Get
            Return mcolUserDataFilters
        End Get
    End Property

    ''' <summary>
    ''' Both read-only properties forward to the genetic algorithm, so they reflect its current
    ''' Dynamic and Manual settings rather than a stored copy.
    ''' </summary>
    Friend ReadOnly Property GADynamic() As Boolean
        Get
            Return moGeneticAlgorithm.Dynamic
        End Get
    End Property

    Friend ReadOnly Property GAStopManually() As Boolean
        Get
            Return moGeneticAlgorithm.Manual
        End Get
    End Property

    ''' <summary>
    ''' Selects which rule statistic SearchMatchesOld writes per record: 0 fitness, 1 profit, 2 APR,
    ''' 3 hit rate, 4 signal-to-noise, 5 WildersRisk, 6 excursion, 7 average bars in trade, 8 active
    ''' genes, 9 hits, 10 standard deviation, 11 rule number. A negative value writes the count of
    ''' matching rules instead.
    ''' </summary>
    Public Property Statistic() As Int32
        Get
            Statistic = mnStatistic
        End Get
        Set
            mnStatistic = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects how SearchMatchesOld combines the statistic when several rules match one record: 0
    ''' average, 1 median, 2 maximum, 3 minimum. Any other value leaves the record's entry at the 0
    ''' it starts from.
    ''' </summary>
    Public Property Calculation() As Int32
        Get
            Calculation = mnCalculation
        End Get
        Set
            mnCalculation = Value
        End Set
    End Property

    ''' <summary>
    ''' AnalysisAuthorized(): Returns true if the security allows the Strategy to proceed
    ''' </summary>
    ''' <returns>Boolean</returns>
    Private Function AnalysisAuthorized(nSymbolType As enuSymbolType) As Boolean
        ' bAuth starts False, so the function returns False unless a check passes. Checks run in
        ' order: ARM3 authorization for the symbol type stands alone, while each ARM5 check runs
        ' only when its matching member flag is set.
        Dim bAuth As Boolean

        If goSecurity.AuthorizedARM3(nSymbolType) Then
            bAuth = True

        ElseIf mbSecurityARMStocksLiquid AndAlso goSecurity.AuthorizedARM5StocksLiquid() Then
            bAuth = True

        ElseIf mbSecurityARMStocksRTM AndAlso goSecurity.AuthorizedARM5StocksRTM Then
            bAuth = True
        End If

        'end of function
        Return bAuth

    End Function

    ''' <summary>
    ''' Opens the strategy database through goDBEngine, runs COUNT(*) on the msUniqueID_Data table,
    ''' and closes the recordset and then the database before returning the count. The table must
    ''' exist for the query to succeed.
    ''' </summary>
    Private Function CountSamples() As Int32
        Dim sSQL As String
        Dim sTable As String
        Dim nNumRec As Int32

        With goDBEngine.OpenDatabase(msStrategyPath, False, False)
            sTable = msUniqueID & "_Data"
            sSQL = "SELECT COUNT(*) AS RecNum FROM [" & sTable & "]"
            With .OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
                nNumRec = CInt(.Fields("RecNum").Value)
                .Close()
            End With
            .Close()
        End With

        CountSamples = nNumRec

    End Function

    ''' <summary>
    ''' Drops the msUniqueID_Data table when it exists and holds no rows. The ADO connection is
    ''' opened and closed around each step, so it is closed while CountSamples opens msStrategyPath
    ''' separately.
    ''' </summary>
    Private Sub RemoveEmptyTables(oConn As CADOConnection)
        Dim sTable As String
        Dim bExists As Boolean

        sTable = msUniqueID & "_Data"

        oConn.Open()
        bExists = oConn.TableExists(sTable)
        oConn.Close()

        If bExists Then

            ' CountSamples runs only after the table was found, since counting a missing table
            ' would fail.
            If CountSamples() <= 0 Then
                oConn.Open()
                oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
                oConn.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' SymbolFilter(): Returns true if symbol passes filter.
    ''' </summary>
    Private Function SymbolFilter(oSymbol As LandeBex, oDP As CNSDPBase, tSymbolFilter As TypeSymbolFilter) As Boolean
        ' When nFilter matches none of the three cases below, the function returns its default of
        ' False.
        Dim nBS As Int32
        Dim bStock As Boolean
        Dim sCommodityGroup As String = ""

        'determine whether the symbol is a stock
        bStock = (oDP.SymbolType = enuSymbolType.stock) Or (oDP.SymbolType = enuSymbolType.stockTicks)

        'determine filter type
        Select Case tSymbolFilter.nFilter

            ' The All filter accepts every symbol without looking at it.
            Case enuSymbolFilter.enuSymbolFilterAll
                SymbolFilter = True

            Case enuSymbolFilter.enuSymbolFilterCommodityGroup

                'have a stock...get its commodity group
                If bStock Then
                    'get commodity group for stock
                    If oSymbol IsNot Nothing Then sCommodityGroup = oSymbol.GetString("comgroup").Trim
                    ' CompareMethod.Text makes the comparison case-insensitive. A stock with no
                    ' symbol object compares an empty group name, and a non-stock always fails
                    ' this filter.
                    SymbolFilter = (StrComp(sCommodityGroup, tSymbolFilter.sCommodityGroup, CompareMethod.Text) = 0)
                Else
                    'not a stock
                    SymbolFilter = False
                End If

            ' BinarySearch needs asCommodities sorted in the default comparer's order, or it can
            ' miss a symbol that is present; a negative result means not found.
            Case enuSymbolFilter.enuSymbolFilterSymbolList
                'Array.BinarySearch returns the zero-based index of the found value.
                nBS = Array.BinarySearch(tSymbolFilter.asCommodities, oDP.Symbol)
                If nBS >= 0 Then

                    'return true
                    SymbolFilter = True

                Else
                    'if symbol is a stock, see if the base symbol is in the list
                    If bStock AndAlso oSymbol IsNot Nothing Then
                        ' For a stock not matched by its full symbol, the trimmed Commodity of the
                        ' symbol object is searched next, so a list entry equal to that value
                        ' accepts the stock even when oDP.Symbol differs.
                        nBS = Array.BinarySearch(tSymbolFilter.asCommodities, oSymbol.Commodity.Trim)
                        SymbolFilter = nBS >= 0
                    Else
                        'not a stock, or no symbol object...return false
                        SymbolFilter = False
                    End If
                End If

        End Select

    End Function

    ''' <summary>
    ''' CalculateTarget(): Calculates target value (fitness function).
    ''' </summary>
    Private Sub CalculateTarget(oDP As CNSDPBase, oSymbol As LandeBex, nStartRec As Int32, nNumRec As Int32, nStartBT As Int32, nNumBT As Int32, ByRef anBarsInTradeLong() As Int32, ByRef anBarsInTradeShort() As Int32, ByRef afConstraintsLong(,) As Single, ByRef afConstraintsShort(,) As Single, tSettings As TypeAnalyzeSettings, oResult As CVotingResultBase, anLongScore() As Int16, anShortScore() As Int16)
        ' oDP must be a COTDPBase, or the cast below throws InvalidCastException. The arrays cover
        ' indexes 0 to nStartRec+nNumRec-1 but are filled only for the backtest range: for
        ' example, nStartRec 100 and nNumRec 50 give 150 entries, so nStartBT and nNumBT must stay
        ' within 0..149. Because the arrays are ByRef and re-dimensioned, the caller's previous
        ' arrays are replaced, and records without a target stay at zero.
        Dim nNumBarsPerYear As Int32
        Dim n As Int32

        'get num bars per year
        nNumBarsPerYear = CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear

        'resize constraint arrays
        ReDim afConstraintsLong(6, nStartRec + nNumRec - 1)
        ' Constraint rows 0 to 6 hold bars in trade, profit, APR, signal-to-noise, excursion,
        ' WildersRisk and the VBA target, as CalculateTargetPerRecord fills them.
        ReDim afConstraintsShort(6, nStartRec + nNumRec - 1)
        ReDim anBarsInTradeLong(nStartRec + nNumRec - 1)
        ReDim anBarsInTradeShort(nStartRec + nNumRec - 1)

        'loop thru backtests
        For n = nStartBT To nStartBT + nNumBT - 1
            'calc target per record
            CalculateTargetPerRecord(True, oDP, oSymbol, n, nNumBarsPerYear, afConstraintsLong, anBarsInTradeLong, tSettings, oResult, anLongScore, anShortScore)
            ' Long and short targets are computed separately for each record, each into its own
            ' constraint and bars arrays, while both calls share the score arrays.
            CalculateTargetPerRecord(False, oDP, oSymbol, n, nNumBarsPerYear, afConstraintsShort, anBarsInTradeShort, tSettings, oResult, anLongScore, anShortScore)
        Next n

    End Sub

    ''' <summary>
    ''' CalculateTargetPerRecord(): Calculates target value (fitness function) for a given record.
    ''' </summary>
    Private Sub CalculateTargetPerRecord(bLong As Boolean, oDP As CNSDPBase, oSymbol As LandeBex, nRec As Int32, nNumBarsPerYear As Int32, ByRef afConstraints(,) As Single, ByRef anBarsInTrade() As Int32, tSettings As TypeAnalyzeSettings, oResult As CVotingResultBase, anLongScore() As Int16, anShortScore() As Int16)
        ' Returns without touching the arrays when GetTargetOrders finds no target trade, leaving
        ' that record at the zeros CalculateTarget set. Otherwise it records bars in trade, fills
        ' rows 1 to 5 from the order strategy and the helper measures, and fills row 6 only under
        ' the VBATarget fitness type.
        Dim anHits(oDP.NumRec - 1) As Int32
        Dim oStrategy As COrderStrategy = Nothing
        Dim fProfit As Single
        Dim fAPR As Single
        Dim nBarsInTrade As Int32
        ' sSystem is the strategy file name without folder or extension, and it is passed to
        ' GetTargetOrders.
        Dim sSystem As String

        'get system path to store historical trade data in
        sSystem = IO.Path.GetFileNameWithoutExtension(msStrategyPath)

        'see if there's a target trade for that record
        If Not GetTargetOrders(bLong, nRec, CType(oDP, COTDPBase), oSymbol, mbTradePlan, moTradePlans, moStops, tSettings, oResult, anLongScore, anShortScore, msUniqueID, sSystem, nBarsInTrade, oStrategy) Then Exit Sub 'there is no target for the current data point

        ' Bars in trade is stored both in its own array and as constraint row 0.
        anBarsInTrade(nRec) = nBarsInTrade
        afConstraints(0, nRec) = nBarsInTrade

        'get fitness (profit)
        fProfit = oStrategy.fProfitPctGross
        ' Profit is the gross percentage figure, and it is reused below as an input to Excursion.
        fAPR = oStrategy.fAPR

        'get other constraints
        afConstraints(1, nRec) = fProfit
        afConstraints(2, nRec) = fAPR
        afConstraints(3, nRec) = SignalToNoiseRatio(bLong, nRec, nBarsInTrade, CType(oDP, COTDPBase))
        afConstraints(4, nRec) = Excursion(bLong, nRec, nBarsInTrade, fProfit, CType(oDP, COTDPBase))
        afConstraints(5, nRec) = WildersRisk(bLong, nRec, nBarsInTrade, CType(oDP, COTDPBase))
        ' Row 6 stays at zero for every other fitness type.
        If moGeneticAlgorithm.FitnessType = CGeneticAlgorithm.enuFitnessType.VBATarget Then afConstraints(6, nRec) = VBATarget(bLong, nRec, nBarsInTrade, CType(oDP, COTDPBase), msVBARootName)

    End Sub

    ''' <summary>
    ''' Makes two passes over mcolGenes, walked from 1 to Count. The first counts genes per side: a
    ''' gene counts as long unless it is short-only, and as short unless it is long-only. The second
    ''' maps each gene's measurement type and registers it on its side or sides. Example: genes
    ''' long, short and both give two long genes (indexes 0 and 1) and two short genes (indexes 0
    ''' and 1).
    ''' </summary>
    Private Sub SetGeneTypes()
        Dim n As Int32
        Dim nLongGene As Int32
        Dim nShortGene As Int32
        Dim tGene As TypeInput
        Dim nNumLongGenes As Int32
        Dim nNumShortGenes As Int32
        Dim nGeneType As CGeneticAlgorithm.enuGeneType

        'loop thru genes to calc num long and short genes
        For n = 1 To mcolGenes.Count
            tGene = CType(mcolGenes.Item(n), TypeInput)
            If tGene.nSignal <> enuAISignalType.nAIShort Then nNumLongGenes += 1
            If tGene.nSignal <> enuAISignalType.nAILong Then nNumShortGenes += 1
        Next n

        'loop thru genes to set types
        For n = 1 To mcolGenes.Count
            tGene = CType(mcolGenes.Item(n), TypeInput)
            Select Case tGene.nType
                Case enuAIMeasurementType.AINominal
                    nGeneType = CGeneticAlgorithm.enuGeneType.Categorical
                Case enuAIMeasurementType.AIOrdinal
                    nGeneType = CGeneticAlgorithm.enuGeneType.Ordinal
                ' Interval and ratio measurements both become Quantitative, and percent
                ' measurements are registered as the Date gene type.
                Case enuAIMeasurementType.AIInterval
                    nGeneType = CGeneticAlgorithm.enuGeneType.Quantitative
                Case enuAIMeasurementType.AIRatio
                    nGeneType = CGeneticAlgorithm.enuGeneType.Quantitative
                Case enuAIMeasurementType.AIPercent
                    nGeneType = CGeneticAlgorithm.enuGeneType.Date
                Case enuAIMeasurementType.AIDollarIndex
                    nGeneType = CGeneticAlgorithm.enuGeneType.DollarIndex
            End Select
            If tGene.nSignal <> enuAISignalType.nAIShort Then
                ' Long and short genes are numbered separately from zero in collection order, and
                ' each call also passes the total count for its side.
                Call moGeneticAlgorithm.SetGeneType(nLongGene, nGeneType, nNumLongGenes, True)
                nLongGene = nLongGene + 1
            End If
            If tGene.nSignal <> enuAISignalType.nAILong Then
                Call moGeneticAlgorithm.SetGeneType(nShortGene, nGeneType, nNumShortGenes, False)
                nShortGene = nShortGene + 1
            End If
        Next n

    End Sub

    ''' <summary>
    ''' SearchMatchesOld(): Searches for matching rules
    ''' </summary>
    Private Function SearchMatchesOld(oDP As INSDP, nStartRec As Int32, nNumRec As Int32, ByRef oSignals As INSVotingSignals, afData(,) As Single, abDataFilter() As Boolean, anDiscreteData(,) As Int32, nPeriodicity As enuPeriodicity, nCompression As Int16, bLong As Boolean, nGenes As Int32, anDynamicIndex() As Int32, ByRef anSig() As Int32, ByRef anRec() As Int32, ByRef anScore() As Int16, ByRef aoGAProbe() As CAIProbe, ByRef anGARules() As Int32) As Boolean
        ' Walks records nStartRec to nStartRec+nNumRec-1 and compares each record's discretized
        ' data with every rule's genes, skipping records that fail abDataFilter or the voting
        ' check. A matching rule adds a signal through AddSignal, sets anScore from its HitRate
        ' and fills aoGAProbe(nRec). The function returns True when at least one signal was added.
        Dim r As Int32
        Dim n As Int32
        Dim dDate As Date
        Dim nRec As Int32
        Dim nGene As Int32
        Dim nLevel As Int32
        Dim bGotMatch As Boolean
        Dim nNumRules As Int32
        Dim nNumSignals As Int32
        Dim anSigRec() As Int32 = Nothing
        Dim anListIndex() As Int32 = Nothing
        Dim aoGARules() As CChromosome = Nothing
        Dim bCheckSignal As Boolean
        Dim bCheckDataFilter As Boolean
        Dim anTypeOffset() As Int32
        Dim bNonLookBackHit As Boolean
        Dim nNonLookBackHits As Int32
        Dim nStatValue As Int32
        Dim anSum() As Int32 = Nothing
        Dim nPreviousGA As Int32
        Dim tarPatternSystemInfo() As TypePatternSystemInfo = Nothing
        Dim anScoreLists() As Int16 = Nothing
        Dim anListScores() As Int16 = Nothing
        Dim anTradeScores() As Int16 = Nothing

        ' With no signal object, the method runs in statistics mode: every filtered record is
        ' checked, a fresh anGARules array is allocated and per-record statistics are collected.
        ' Otherwise the voted records are fetched for IsVotedRec, and voting is skipped only when
        ' there are no child signals.
        If oSignals Is Nothing Then
            bCheckDataFilter = True
            bCheckSignal = True
            ReDim anGARules(nStartRec + nNumRec - 1) ' Garbage collected
        Else
            bCheckSignal = (oSignals.NumChildSignals <= 0)
            oSignals.VotedSignals(nPeriodicity, oDP.Compression, anSigRec, anListIndex, tarPatternSystemInfo, anScoreLists, anListScores)
        End If

        ' anTypeOffset gives each input's signal side and is indexed from 1, like the input loop
        ' below.
        anTypeOffset = modMiningUtils.GetSignalTypes(mcolGenes)
        ' anScore is replaced with a zeroed array on each call, so only records matched in this
        ' call carry scores.
        ReDim anScore(nStartRec + nNumRec - 1)

        nNumSignals = 0
        ' In dynamic mode the first run's rules are preloaded and nPreviousGA starts at 0.
        ' Otherwise nPreviousGA is -1, and rules load only when a record's dynamic index is 0 or
        ' more.
        If moGeneticAlgorithm.Dynamic Then
            nPreviousGA = 0
            If bLong Then
                aoGARules = matGA(0).LongRules
            Else
                aoGARules = matGA(0).ShortRules
            End If
        Else
            nPreviousGA = -1
        End If

        'loop thru recs
        For nRec = nStartRec To nStartRec + nNumRec - 1

            'see if rec is filtered
            If Not abDataFilter(nRec) Then Continue For

            'see if expert signals are disabled OR rec has vote
            If bCheckSignal OrElse IsVotedRec(nRec, anSigRec, anListIndex, bLong) Then
                'initialize sig found to false
                bGotMatch = False
                ' The hit counter restarts for each record, so averages and the median buffer
                ' cover one record only.
                nNonLookBackHits = 0

                'set GA rec depending on run mode (Auto or Manual)
                If oSignals Is Nothing Then
                    ' In statistics mode, each checked record starts from 0 before rules add to
                    ' it.
                    anGARules(nRec) = 0
                End If

                'get date
                dDate = oDP.Date(nRec)

                'check GA indexes (only in Automatic mode)
                If nPreviousGA >= 0 AndAlso anDynamicIndex(nRec) = -1 Then
                    ' A dynamic index of -1 means no GA run covers this record, so the rule set is
                    ' cleared and no rules are tested.
                    aoGARules = Nothing
                    nNumRules = 0
                Else
                    'which GA run are we on?
                    If anDynamicIndex(nRec) > nPreviousGA OrElse (aoGARules Is Nothing AndAlso anDynamicIndex(nRec) >= 0) Then
                        'we are on a new run, so load it
                        nPreviousGA = anDynamicIndex(nRec)
                        If bLong Then
                            aoGARules = matGA(nPreviousGA).LongRules
                        Else
                            aoGARules = matGA(nPreviousGA).ShortRules
                        End If
                    End If
                End If

                'get num rules
                If aoGARules IsNot Nothing Then nNumRules = aoGARules.Length
                ' With no data array, no rule is tested for this record.
                If afData Is Nothing Then nNumRules = 0

                'check data for each rule
                For nLevel = 0 To nNumRules - 1

                    'make sure non-look-back activities are active
                    If aoGARules(nLevel).Genes Is Nothing Then Continue For

                    bNonLookBackHit = True

                    'check for hits for non-look-backs for all non-look-backs
                    nGene = 0
                    ' Only inputs for this side take part: both-sided inputs, or inputs matching
                    ' bLong. nGene counts just those inputs, so it indexes both the discretized
                    ' data columns and the rule's genes. A gene of -1 is not compared and so
                    ' accepts any level, and the first differing gene rejects the rule.
                    For n = 1 To moGeneticAlgorithm.Genes

                        'see if input is not a look-back
                        If anTypeOffset(n) = enuAISignalType.nAIBoth Or CBool(IIf(bLong, anTypeOffset(n) = enuAISignalType.nAILong, anTypeOffset(n) = enuAISignalType.nAIShort)) Then
                            ' A value at Single.MinValue or Single.MaxValue is not compared.
                            ' Reaching it ends the rule test with no hit and, through bGotMatch,
                            ' stops checking further rules for this record.
                            If afData(n, nRec) > Single.MinValue And afData(n, nRec) < Single.MaxValue Then

                                If aoGARules(nLevel).Genes(nGene) <> -1 Then

                                    'compare data with gene level
                                    If anDiscreteData(nRec, nGene) <> aoGARules(nLevel).Genes(nGene) Then
                                        bNonLookBackHit = False
                                        Exit For
                                    End If

                                End If
                                nGene = nGene + 1
                            Else
                                bNonLookBackHit = False
                                bGotMatch = True
                                Exit For
                            End If
                        End If
                    Next n

                    If bGotMatch Then Exit For

                    'if hit, get score and add to dates
                    If bNonLookBackHit Then

                        'get score and add to dates
                        Call AddSignal(nRec, bLong, anSig, anRec, nNumSignals)
                        ' When several rules match one record, each later match overwrites the
                        ' score and probe fields, so they end up holding the last matching rule.
                        anScore(nRec) = CShort(aoGARules(nLevel).HitRate)

                        'get non-lookback stats (for Excel)
                        'should we get stats?
                        If bCheckDataFilter Then

                            'increment non lookback hits
                            nNonLookBackHits = nNonLookBackHits + 1

                            ' A negative Statistic stores the running count of matching rules, so
                            ' three matches leave 3.
                            If mnStatistic < 0 Then
                                anGARules(nRec) = nNonLookBackHits
                            Else

                                'get statistic
                                nStatValue = 0
                                ' Ratios are scaled to integers before storing: most by 100,
                                ' signal-to-noise and WildersRisk by 100000, and standard
                                ' deviation by 1000. Counts and rule numbers are stored as they
                                ' are. CInt rounds to the nearest integer, so a Profit of 1.234
                                ' gives 123.
                                Select Case mnStatistic
                                    Case 0
                                        nStatValue = CInt(aoGARules(nLevel).Fitness * 100)
                                    Case 1
                                        nStatValue = CInt(aoGARules(nLevel).Profit * 100)
                                    Case 2
                                        nStatValue = CInt(aoGARules(nLevel).APR * 100)
                                    Case 3
                                        nStatValue = CInt(aoGARules(nLevel).HitRate * 100)
                                    Case 4
                                        nStatValue = CInt(aoGARules(nLevel).SignalToNoiseRatio * 100000)
                                    Case 5
                                        nStatValue = CInt(aoGARules(nLevel).WildersRisk * 100000)
                                    Case 6
                                        nStatValue = CInt(aoGARules(nLevel).Excursion * 100)
                                    Case 7
                                        nStatValue = CInt(aoGARules(nLevel).AvgBarsInTrade * 100)
                                    Case 8
                                        nStatValue = aoGARules(nLevel).NumActiveGenes
                                    Case 9
                                        nStatValue = aoGARules(nLevel).Hits
                                    Case 10
                                        nStatValue = CInt(aoGARules(nLevel).StandardDeviation * 1000)
                                    Case 11
                                        nStatValue = aoGARules(nLevel).RuleNumber
                                End Select

                                'get stat
                                Select Case mnCalculation
                                    ' Average sums the values here and divides after the rule
                                    ' loop. Median collects values into anSum, which is resized to
                                    ' the current hit count, so it never keeps entries from
                                    ' another record. Max and min take the first value as it is,
                                    ' then compare each later value.
                                    Case 0 'average
                                        anGARules(nRec) += nStatValue
                                    Case 1 'median
                                        ReDim Preserve anSum(nNonLookBackHits - 1)
                                        anSum(nNonLookBackHits - 1) = nStatValue
                                    Case 2 'max
                                        anGARules(nRec) = CInt(IIf(nNonLookBackHits > 1, Math.Max(nStatValue, anGARules(nRec)), nStatValue))
                                    Case 3 'min
                                        anGARules(nRec) = CInt(IIf(nNonLookBackHits > 1, Math.Min(nStatValue, anGARules(nRec)), nStatValue))
                                End Select

                            End If

                        End If

                        'store GA rule info
                        If aoGAProbe(nRec) Is Nothing Then aoGAProbe(nRec) = New CAIProbe
                        ' The probe is created on a record's first match and reused after that, so
                        ' aoGAProbe must span every record index scanned.
                        aoGAProbe(nRec).Rule = aoGARules(nLevel).RuleNumber
                        aoGAProbe(nRec).HitRate = aoGARules(nLevel).HitRate
                        aoGAProbe(nRec).Fitness = CSng(aoGARules(nLevel).Fitness)
                        aoGAProbe(nRec).StdDev = CSng(aoGARules(nLevel).StandardDeviation)
                        aoGAProbe(nRec).ProfitPerTrade = CSng(aoGARules(nLevel).Profit)
                        aoGAProbe(nRec).Hits = aoGARules(nLevel).Hits
                        aoGAProbe(nRec).APR = CSng(aoGARules(nLevel).APR)
                        aoGAProbe(nRec).LongSig = bLong
                        aoGAProbe(nRec).Dynamic = moGeneticAlgorithm.Dynamic
                        aoGAProbe(nRec).Rec = nRec
                        If moGeneticAlgorithm.Dynamic Then
                            ' Dynamic probes record the end of data collection for the run in use
                            ' and the rule's own start date.
                            aoGAProbe(nRec).DynamicDate = matGA(nPreviousGA).EndDataCollection
                            aoGAProbe(nRec).DynamicStartDate = aoGARules(nLevel).StartDate
                        End If

                        ' RuleReqBin copies the first nGenes entries of the rule's genes, so the
                        ' rule must hold at least nGenes entries.
                        ReDim aoGAProbe(nRec).RuleReqBin(nGenes - 1)
                        For r = 0 To nGenes - 1
                            aoGAProbe(nRec).RuleReqBin(r) = aoGARules(nLevel).Genes(r)
                        Next r

                        ' Outside statistics mode, the first matching rule ends the rule loop for
                        ' this record.
                        If Not bCheckDataFilter Then
                            Exit For
                        End If

                    End If

                Next nLevel

                'check non lookback stat
                If nNonLookBackHits > 0 And mnStatistic >= 0 Then

                    'get stat
                    If mnCalculation = 0 Then 'average
                        ' Average divides the summed values by the hit count, and CInt rounds to
                        ' nearest: for example, 150, 200 and 251 sum to 601, giving 200.
                        anGARules(nRec) = CInt(anGARules(nRec) / nNonLookBackHits)
                    ElseIf mnCalculation = 1 Then 'median

                        Array.Sort(anSum)
                        ' Median takes the middle of the sorted values, and CInt rounds halves to
                        ' even. With 3 hits the index is 1; with 4 hits, 1.5 becomes 2 (the upper
                        ' middle); with 2 hits, 0.5 becomes 0 (the lower).
                        anGARules(nRec) = anSum(CInt((nNonLookBackHits - 1) / 2))

                    End If

                End If
            End If
        Next nRec

        'end of function
        Return nNumSignals > 0
    End Function


#End Region

End Class
