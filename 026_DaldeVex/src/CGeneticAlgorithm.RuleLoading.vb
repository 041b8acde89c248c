' Loads saved genetic-algorithm rules for the long or short direction from a Jet database and
' turns each row into a CChromosome. A rule's gene columns can be spread over a main table and
' numbered overflow tables. LoadRulesFromDB reads those tables, and AddWhereStatement supplies its
' date restriction. LoadRules filters rows either through the class-level requirement fields
' (CheckRequirements) or through a passed TypeGALookup (CheckFilters), and drops rules that set
' disabled genes. LoadGoodRules and FindSurvivingRules both rebuild the shared matGoodRules and
' mnRulesFound: the first copies every stored row, the second re-scores each stored rule and keeps
' only unique rules whose constraints still hold.
Imports PelviLix
Imports PelviLix.modUtilities
Imports PelviLix.modExceptionHandler
Imports CALMEVIA.modVBA
Imports CallaRo.modMain
Imports CallaRo.modConstants
Imports CallaRo.modEnum
Imports PelviLix.modConstants
Imports PelviLix.modEnumerations
Imports PelviLix.modAITypes
Imports PelviLix.modDBUtils
Imports PelviLix.modFileIO

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

#Region "  Constants & Properties  "

    '--- Rule Filter Properites ---
    ' Whether the filter is enabled - e.g., if true then use the filter, else don’t use the filter.

#End Region

#Region "GeneticAlgorithmMain"

    ''' <summary>
    ''' Returns True only when the row passes every enabled check, stopping at the first failure.
    ''' Each column read here goes through CSng or CInt, so it must hold a numeric value; a DBNull
    ''' cannot be converted and would raise.
    ''' </summary>
    Private Function CheckRequirements(ByVal drDataRow As DataRow, ByVal bLong As Boolean) As Boolean
        'This function determines if the rule meets the aggregated user requirements

        If Me.mbFilterRuleNumberEnabled Then
            If CInt(drDataRow("ID")) <> Me.mnFilterRuleNumber Then
                Return False
            End If
        Else
            ' Each metric follows this pattern. When automatic adjustment is on and targets this
            ' metric, mfAdjustedFilterValue replaces the fixed threshold and applies even if the
            ' metric's own enable flag is off. Only one metric can match mnAutomaticMetric, so
            ' every other metric keeps its fixed filter. Comparisons are strict: Profit 0.5
            ' against a limit of 0.5 passes.
            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuPPT) Then
                If CSng(drDataRow("Profit")) < Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterProfitEnabled Then
                    If CSng(drDataRow("Profit")) < Me.mfFilterProfit Then
                        Return False
                    End If
                End If
            End If

            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuAPR) Then
                If CSng(drDataRow("APR")) < Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterAPREnabled Then
                    If CSng(drDataRow("APR")) < Me.mfFilterAPR Then
                        Return False
                    End If
                End If
            End If

            ' Standard deviation is an upper bound, unlike the minimums above: the row fails only
            ' when StDeviation exceeds the limit.
            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuStDev) Then
                If CSng(drDataRow("StDeviation")) > Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterStdDevEnabled Then
                    If CSng(drDataRow("StDeviation")) > Me.mfFilterStdDev Then
                        Return False
                    End If
                End If
            End If
            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuHR) Then
                If CSng(drDataRow("HitRate")) < Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterHitRateEnabled Then
                    If CSng(drDataRow("HitRate")) < Me.mfFilterHitRate Then
                        Return False
                    End If
                End If
            End If

            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuHits) Then
                ' Hits is read as an Integer but compared with the Single adjusted value. An
                ' adjusted value of 10.5 therefore rejects a row with 10 hits and keeps one with
                ' 11.
                If CInt(drDataRow("Hits")) < Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterHitsEnabled Then
                    If CInt(drDataRow("Hits")) < Me.mnFilterHits Then
                        Return False
                    End If
                End If
            End If

            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuMinActiveGenes) Then
                If CInt(drDataRow("NumActiveGenes")) < Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterMinNumActiveGenesEnabled Then
                    If CInt(drDataRow("NumActiveGenes")) < Me.mnFilterMinNumActiveGenes Then
                        Return False
                    End If
                End If
            End If

            ' This upper bound uses the same NumActiveGenes column as the minimum check above, so
            ' together they can confine the count to a range.
            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuMaxActiveGenes) Then
                If CInt(drDataRow("NumActiveGenes")) > Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterMaxNumActiveGenesEnabled Then
                    If CInt(drDataRow("NumActiveGenes")) > Me.mnFilterMaxNumActiveGenes Then
                        Return False
                    End If
                End If
            End If

            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuExcursion) Then
                If CSng(drDataRow("Excursion")) < Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterMinExcursionEnabled Then
                    If CSng(drDataRow("Excursion")) < Me.mfFilterMinExcursion Then
                        Return False
                    End If
                End If
            End If

            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuWildersRisk) Then
                If CSng(drDataRow("WildersRisk")) < Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterMinWildersRiskEnabled Then
                    If CSng(drDataRow("WildersRisk")) < Me.mfFilterMinWildersRisk Then
                        Return False
                    End If
                End If
            End If

            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuSNR) Then
                If CSng(drDataRow("SNR")) < Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterMinSNREnabled Then
                    If CSng(drDataRow("SNR")) < Me.mfFilterMinSNR Then
                        Return False
                    End If
                End If
            End If

            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuMinBIT) Then
                If CSng(drDataRow("AvgBarsInTrade")) < Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterMinBarsInTradeEnabled Then
                    If CSng(drDataRow("AvgBarsInTrade")) < Me.mfFilterMinBarsInTrade Then
                        Return False
                    End If
                End If
            End If

            ' This upper bound on AvgBarsInTrade pairs with the minimum just above and works the
            ' same way.
            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuMaxBIT) Then
                If CSng(drDataRow("AvgBarsInTrade")) > Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterMaxBarsInTradeEnabled Then
                    If CSng(drDataRow("AvgBarsInTrade")) > Me.mfFilterMaxBarsInTrade Then
                        Return False
                    End If
                End If
            End If

            If (Me.mbAutomaticAdjustment) AndAlso (Me.mnAutomaticMetric = enuGALookupType.enuUniqueness) Then
                If CSng(drDataRow("Uniqueness")) < Me.mfAdjustedFilterValue Then
                    Return False
                End If
            Else
                If Me.mbFilterMinUniquenessEnabled Then
                    If CSng(drDataRow("Uniqueness")) < Me.mfFilterMinUniqueness Then
                        Return False
                    End If
                End If
            End If
        End If

        ' Reached when no enabled check rejected the row, including the case where every filter is
        ' disabled.
        Return True
    End Function

    ''' <summary>
    ''' Applies the same metric checks as CheckRequirements, but takes thresholds and enable flags
    ''' from the passed TypeGALookup. It has no rule-number mode and no automatic adjustment, and
    ''' returns False at the first failed check.
    ''' </summary>
    Private Function CheckFilters(ByVal drDataRow As DataRow,
                                  ByVal tFilter As TypeGALookup,
                                  ByVal bExcludeStats As Boolean,
                                  ByVal nLookup As enuGALookupType) As Boolean

        ' When bExcludeStats is True, the one check whose metric equals nLookup is skipped and all
        ' others still apply; when False, nLookup has no effect. For example, bExcludeStats True
        ' with nLookup enuAPR ignores MinAPR even when EnableMinAPR is set, while a Profit below
        ' MinPPT still fails.
        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuPPT Then
            If tFilter.EnableMinPPT Then
                If CSng(drDataRow("Profit")) < tFilter.MinPPT Then
                    Return False
                End If
            End If
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuAPR Then
            If tFilter.EnableMinAPR Then
                If CSng(drDataRow("APR")) < tFilter.MinAPR Then
                    Return False
                End If
            End If
        End If

        ' Deviation is checked as a maximum; the row fails only when StDeviation is greater than
        ' MaxDeviation.
        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuStDev Then
            If tFilter.EnableMaxDeviation Then
                If CSng(drDataRow("StDeviation")) > tFilter.MaxDeviation Then
                    Return False
                End If
            End If
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuHR Then
            If tFilter.EnableMinHitRate Then
                If CSng(drDataRow("HitRate")) < tFilter.MinHitRate Then
                    Return False
                End If
            End If
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuHits Then
            If tFilter.EnableMinHits Then
                If CInt(drDataRow("Hits")) < tFilter.MinHits Then
                    Return False
                End If
            End If
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMinActiveGenes Then
            If tFilter.EnableMinNumActiveGenes Then
                If CInt(drDataRow("NumActiveGenes")) < tFilter.MinNumActiveGenes Then
                    Return False
                End If
            End If
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMaxActiveGenes Then
            If tFilter.EnableMaxNumActiveGenes Then
                If CInt(drDataRow("NumActiveGenes")) > tFilter.MaxNumActiveGenes Then
                    Return False
                End If
            End If
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuExcursion Then
            If tFilter.EnableMinExcursion Then
                If CSng(drDataRow("Excursion")) < tFilter.MinExcursion Then
                    Return False
                End If
            End If
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuWildersRisk Then
            If tFilter.EnableMinWildersRisk Then
                If CSng(drDataRow("WildersRisk")) < tFilter.MinWildersRisk Then
                    Return False
                End If
            End If
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuSNR Then
            If tFilter.EnableMinSNR Then
                If CSng(drDataRow("SNR")) < tFilter.MinSNR Then
                    Return False
                End If
            End If
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMinBIT Then
            If tFilter.EnableMinBarsInTrade Then
                If CSng(drDataRow("AvgBarsInTrade")) < tFilter.MinBarsInTrade Then
                    Return False
                End If
            End If
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMaxBIT Then
            If tFilter.EnableMaxBarsInTrade Then
                If CSng(drDataRow("AvgBarsInTrade")) > tFilter.MaxBarsInTrade Then
                    Return False
                End If
            End If
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuUniqueness Then
            If tFilter.EnableMinUniqueness Then
                If CSng(drDataRow("Uniqueness")) < tFilter.MinUniqueness Then
                    Return False
                End If
            End If
        End If

        ' Every enabled, non-excluded check passed, or nothing was enabled.
        Return True

    End Function

    ''' <summary>
    ''' Builds a WHERE clause, with its leading space, to append after a SELECT ... FROM; returns an
    ''' empty string when no restriction applies. Dates are formatted through DateFormatToUS and
    ''' wrapped in the # delimiters Jet SQL uses for date literals.
    ''' </summary>
    Private Function AddWhereStatement(ByVal dStartDate As Date,
                                       ByVal dEndDate As Date,
                                       ByVal bDataTable As Boolean,
                                       ByVal bLong As Boolean) As String

        Dim sSQL As String = ""
        ' Selects the direction's target-date column, TargetDateLong or TargetDateShort.
        Dim sSignal As String = If(bLong, "Long", "Short")

        'Where clause based on dynamically populated gene constraints
        If mbDynamic Then
            sSQL &= " WHERE "
            ' Keeps rows starting on or after dStartDate whose target date for this direction
            ' falls before dEndDate.
            If bDataTable Then
                sSQL &= "[Date] >= #" & DateFormatToUS(dStartDate) & "# And " &
                "TargetDate" & sSignal & " < #" & DateFormatToUS(dEndDate) & "#"
            Else
                ' Keeps only rows dated on the calendar day of dEndDate. The time part is dropped
                ' and the upper bound is midnight of the next day, so a dEndDate at 15:30 matches
                ' 00:00 that day up to, but not including, 00:00 the next. dStartDate is ignored
                ' in this branch.
                sSQL &= "[Date] >= #" & DateFormatToUS(dEndDate.Date) & "# And " &
                "[Date] < #" & DateFormatToUS(dEndDate.Date.AddDays(1)) & "#"
            End If
        Else
            If bDataTable Then
                ' Comparing a Date with Nothing compares it with the default Date, so the clause
                ' is added only when both dates were set. LoadRulesFromDB passes bDataTable False,
                ' so outside dynamic mode it always gets an empty clause and reads every row.
                If dStartDate <> Nothing AndAlso dEndDate <> Nothing Then
                    sSQL &= " WHERE DATE >= #" & DateFormatToUS(dStartDate) & "# And TargetDate" & sSignal & " < #" & DateFormatToUS(dEndDate) & "#"
                End If
            End If
        End If

        Return sSQL

    End Function


    ''' <summary>
    ''' Returns True whenever the main rules table exists, even if no row is accepted, in which case
    ''' atRules ends empty. When the table is missing, it returns the default False and leaves
    ''' atRules as passed. bFilters chooses between the TypeGALookup filter and the class-level
    ''' requirements. Accepted rules that set any disabled gene are left out.
    ''' </summary>
    Public Function LoadRules(ByVal colGenes As Collection,
                              ByVal bLong As Boolean,
                              ByVal sFileName As String,
                              ByVal nGenes As Integer,
                              ByVal dDate As Date,
                              ByVal bFilters As Boolean,
                              ByVal tFilters As TypeGALookup,
                              ByVal bExcludeStats As Boolean,
                              ByVal nLookup As enuGALookupType,
                              ByVal anDisabled() As Integer,
                              ByRef atRules() As CChromosome) As Boolean
        'Loads the rules that meet the constraints into an array from the rules database.
        '.Returns:  atRules()  Array of rules

        Dim i As Integer
        Dim k As Integer
        Dim nRule As Integer
        Dim x As Integer
        Dim bNoise As Boolean
        Dim dtRules As DataTable
        Dim adtDataExtra() As DataTable = Nothing
        Dim bTooManyGenes As Boolean
        Dim abDisabled() As Boolean
        Dim bMeetsAllConstraints As Boolean

        'Look for and load genetic constraints seperately
        bTooManyGenes = mbDynamic OrElse colGenes.Count > MAX_GENES_PER_TABLE
        If bTooManyGenes AndAlso anDisabled Is Nothing Then
            ' Without a caller-supplied list, DisabledGenes is asked for one for this date and
            ' direction. If anDisabled is still Nothing afterwards, the loop below is skipped and
            ' no gene counts as disabled.
            DisabledGenes(dDate, bLong, anDisabled)
        End If

        ' abDisabled has nGenes + 1 slots (indices 0 to nGenes) and starts all False. It is
        ' indexed by each gene's position among the genes this direction uses, so that count must
        ' fit within it.
        ReDim abDisabled(nGenes)
        If Not bTooManyGenes OrElse Not anDisabled Is Nothing Then
            i = 0
            Dim input As TypeInput
            ' The Collection is 1-based, hence k + 1. Inputs for only the opposite direction are
            ' skipped without advancing i, so i numbers just this direction's genes. For example,
            ' with long inputs typed Long, Short and Both, the Long input gets slot 0 and the Both
            ' input gets slot 1.
            For k = 0 To colGenes.Count - 1
                input = CType(colGenes(k + 1), TypeInput)
                If bLong Then
                    If input.nSignal <> enuAISignalType.enuShort Then
                        If bTooManyGenes Then
                            If Not anDisabled Is Nothing Then
                                ' anDisabled holds collection positions, so it is matched against
                                ' k + 1 rather than against the slot i.
                                abDisabled(i) = anDisabled.Contains((k + 1))
                            End If
                        Else
                            abDisabled(i) = input.bDisabledLong
                        End If
                        i = i + 1
                    End If
                Else
                    If input.nSignal <> enuAISignalType.enuLong Then
                        If bTooManyGenes Then
                            If Not anDisabled Is Nothing Then
                                abDisabled(i) = anDisabled.Contains((k + 1))
                            End If
                        Else
                            abDisabled(i) = input.bDisabledShort
                        End If
                        i = i + 1
                    End If
                End If
            Next k
        End If

        ' The main table's rows arrive ordered by ID. adtDataExtra receives the overflow tables,
        ' whose rows are read at the same index.
        dtRules = LoadRulesFromDB(bLong, dDate, False, adtDataExtra)

        If Not dtRules Is Nothing Then
            ' The array is sized for every row. nRule counts the accepted rules, and the array is
            ' trimmed to that count after the loop.
            ReDim atRules(dtRules.Rows.Count - 1)
            For k = 0 To dtRules.Rows.Count - 1
                If bFilters Then
                    bMeetsAllConstraints = CheckFilters(dtRules.Rows(k), tFilters, bExcludeStats, nLookup)
                Else
                    bMeetsAllConstraints = CheckRequirements(dtRules.Rows(k), bLong)
                End If
                If bMeetsAllConstraints Then
                    atRules(nRule) = New CChromosome(bLong)
                    atRules(nRule).Genes = New Integer((nGenes - 1)) {}
                    bNoise = False
                    'For each gene
                    For i = 0 To Math.Min(nGenes, MAX_GENES_PER_TABLE) - 1
                        x = CInt(dtRules.Rows(k)("Gene" & (i + 1)))
                        ' <> binds tighter than And, and And tighter than OrElse, so this reads
                        ' bNoise OrElse (abDisabled(i) And x <> -1). A rule becomes noise once any
                        ' disabled gene holds a value other than -1; a disabled gene holding -1 is
                        ' tolerated.
                        bNoise = bNoise OrElse abDisabled(i) And x <> -1
                        atRules(nRule).Genes(i) = x
                    Next i
                    If Not adtDataExtra Is Nothing AndAlso adtDataExtra.Length > 0 Then
                        For n As Integer = 1 To adtDataExtra.Length
                            ' Overflow table n, stored at adtDataExtra(n - 1), supplies gene
                            ' indices n*MAX_GENES_PER_TABLE up to (n+1)*MAX_GENES_PER_TABLE - 1,
                            ' capped at nGenes, under their global column names. With a limit of
                            ' 100 and 250 genes, the first overflow table gives Gene101 to Gene200
                            ' and the second gives Gene201 to Gene250. Row k is assumed to be the
                            ' same rule in every table.
                            For i = (n * MAX_GENES_PER_TABLE) To Math.Min(nGenes, (n + 1) * MAX_GENES_PER_TABLE) - 1
                                x = CInt(adtDataExtra(n - 1).Rows(k)("Gene" & (i + 1)))
                                ' Or gives the same result as OrElse here because both operands
                                ' are Booleans; it only evaluates both sides.
                                bNoise = bNoise Or abDisabled(i) And x <> -1
                                atRules(nRule).Genes(i) = x
                            Next i
                        Next n
                    End If
                    atRules(nRule).mbLong = bLong
                    atRules(nRule).RuleNumber = CInt(dtRules.Rows(k)("ID"))
                    atRules(nRule).Fitness = CSng(dtRules.Rows(k)("Fitness"))
                    atRules(nRule).HitRate = CSng(dtRules.Rows(k)("HitRate"))
                    atRules(nRule).StandardDeviation = CSng(dtRules.Rows(k)("StDeviation"))
                    atRules(nRule).APR = CSng(dtRules.Rows(k)("APR"))
                    atRules(nRule).Hits = CInt(dtRules.Rows(k)("Hits"))
                    atRules(nRule).Profit = CSng(dtRules.Rows(k)("Profit"))
                    atRules(nRule).WildersRisk = CSng(dtRules.Rows(k)("WildersRisk"))
                    atRules(nRule).AvgBarsInTrade = CSng(dtRules.Rows(k)("AvgBarsInTrade"))
                    atRules(nRule).Excursion = CSng(dtRules.Rows(k)("Excursion"))
                    atRules(nRule).SignalToNoiseRatio = CSng(dtRules.Rows(k)("SNR"))
                    atRules(nRule).NumActiveGenes = CInt(dtRules.Rows(k)("NumActiveGenes"))
                    atRules(nRule).Uniqueness = CSng(dtRules.Rows(k)("Uniqueness"))
                    ' Only dynamic-mode tables are read for StartDate and the row's Date; in other
                    ' modes these properties are not set here.
                    If mbDynamic Then
                        atRules(nRule).StartDate = CDate(dtRules.Rows(k)("StartDate"))
                        atRules(nRule).EndDate = CDate(dtRules.Rows(k)("Date"))
                    End If
                    atRules(nRule).ConstraintsOK = True
                    ' A noise rule was still written to atRules(nRule), but nRule is not advanced.
                    ' The next accepted row overwrites that slot, and the final ReDim Preserve
                    ' cuts the slot off if it was last. For example, accepted rows A, B (noise)
                    ' and C end as A at 0 and C at 1, with size 2.
                    If Not bNoise Then
                        nRule += 1
                    End If
                End If
            Next k
            LoadRules = True
            ' With nRule at 0 this becomes ReDim Preserve atRules(-1), which leaves an empty
            ' array.
            ReDim Preserve atRules(nRule - 1)

            dtRules.Dispose()
            dtRules = Nothing

            ' The overflow tables are disposed only after every row has been copied, because each
            ' row read them by index.
            If Not adtDataExtra Is Nothing AndAlso adtDataExtra.Length > 0 Then
                For n As Integer = 1 To adtDataExtra.Length
                    adtDataExtra(n - 1).Dispose()
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Rebuilds matGoodRules from every row the database returns for dEndDate. There is no
    ''' requirement filter and no disabled-gene check, and mnRulesFound is set to the row count.
    ''' </summary>
    Public Sub LoadGoodRules(ByVal bLong As Boolean,
                             ByVal dEndDate As Date,
                             ByVal nGenes As Integer)

        Dim k As Integer
        Dim i As Integer
        Dim dtRules As DataTable
        Dim adtDataExtra() As DataTable = Nothing

        dtRules = LoadRulesFromDB(bLong, dEndDate, False, adtDataExtra)
        ' The array is emptied before loading. If the table is missing, matGoodRules ends empty
        ' while mnRulesFound keeps its previous value.
        ReDim matGoodRules(-1)
        If dtRules Is Nothing Then
            Exit Sub
        End If
        mnRulesFound = dtRules.Rows.Count

        For k = 0 To mnRulesFound - 1
            ' The array grows by one element per row, keeping the rules already built.
            ReDim Preserve matGoodRules(k)
            matGoodRules(k) = New CChromosome(bLong)
            matGoodRules(k).Genes = New Integer((nGenes - 1)) {}
            For i = 0 To Math.Min(nGenes, MAX_GENES_PER_TABLE) - 1
                matGoodRules(k).Genes(i) = CInt(dtRules.Rows(k)("Gene" & (i + 1)))
            Next i
            If Not adtDataExtra Is Nothing AndAlso adtDataExtra.Length > 0 Then
                For n As Integer = 1 To adtDataExtra.Length
                    ' Uses the same overflow-table gene mapping as LoadRules: table n supplies the
                    ' next block of gene columns for the same row index.
                    For i = (n * MAX_GENES_PER_TABLE) To Math.Min(nGenes, (n + 1) * MAX_GENES_PER_TABLE) - 1
                        matGoodRules(k).Genes(i) = CInt(adtDataExtra(n - 1).Rows(k)("Gene" & (i + 1)))
                    Next i
                Next n
            End If
            ' Unlike LoadRules, no StartDate or EndDate is read here, even in dynamic mode.
            matGoodRules(k).RuleNumber = CInt(dtRules.Rows(k)("ID"))
            matGoodRules(k).Fitness = CSng(dtRules.Rows(k)("Fitness"))
            matGoodRules(k).Hits = CInt(dtRules.Rows(k)("Hits"))
            matGoodRules(k).StandardDeviation = CSng(dtRules.Rows(k)("StDeviation"))
            matGoodRules(k).Profit = CSng(dtRules.Rows(k)("Profit"))
            matGoodRules(k).APR = CSng(dtRules.Rows(k)("APR"))
            matGoodRules(k).HitRate = CSng(dtRules.Rows(k)("HitRate"))
            matGoodRules(k).WildersRisk = CSng(dtRules.Rows(k)("WildersRisk"))
            matGoodRules(k).AvgBarsInTrade = CSng(dtRules.Rows(k)("AvgBarsInTrade"))
            matGoodRules(k).Excursion = CSng(dtRules.Rows(k)("Excursion"))
            matGoodRules(k).SignalToNoiseRatio = CSng(dtRules.Rows(k)("SNR"))
            matGoodRules(k).NumActiveGenes = CInt(dtRules.Rows(k)("NumActiveGenes"))
            matGoodRules(k).Uniqueness = CSng(dtRules.Rows(k)("Uniqueness"))
        Next k

        dtRules.Dispose()
        dtRules = Nothing

        If Not adtDataExtra Is Nothing AndAlso adtDataExtra.Length > 0 Then
            For n As Integer = 1 To adtDataExtra.Length
                adtDataExtra(n - 1).Dispose()
            Next n
        End If

    End Sub

    ''' <summary>
    ''' Re-evaluates every stored rule dated up to the end of dEndDate's day against oDataSet. It
    ''' keeps each rule whose constraints still hold and that does not duplicate an earlier
    ''' survivor, saves that set, and makes it the new matGoodRules. If no rule survives, nothing is
    ''' saved, and matGoodRules and mnRulesFound stay as they were.
    ''' </summary>
    Public Sub FindSurvivingRules(ByVal bLong As Boolean,
                                  ByVal oDataSet As CGADataSet,
                                  ByVal abRequired() As Boolean,
                                  ByVal nGenes As Integer,
                                  ByVal dStartDate As Date,
                                  ByVal dEndDate As Date,
                                  ByVal colGenes As Collection)
        'Compare the saved rules from a prior run to the goodness criteria for the current run

        Dim k As Integer
        Dim i As Integer
        Dim n As Integer
        Dim nRowCount As Integer
        Dim dtRules As DataTable
        Dim thisRule As CChromosome
        Dim alHits As List(Of Integer)
        Dim bSuccess As Boolean
        Dim adtDataExtra() As DataTable = Nothing
        Dim atNewGoodRules() As CChromosome = Nothing
        Dim x As Integer

        ' bAllDates True selects every row dated before midnight after dEndDate: all earlier dates
        ' plus dEndDate's whole day.
        dtRules = LoadRulesFromDB(bLong, dEndDate, True, adtDataExtra)

        If dtRules Is Nothing Then
            Exit Sub
        End If

        nRowCount = dtRules.Rows.Count
        For k = 0 To nRowCount - 1
            goProcess.DoEvents(True)
            thisRule = New CChromosome(bLong)
            thisRule.Genes = New Integer((nGenes - 1)) {}
            ' Genes are filled exactly as in LoadRules, main table first and then overflow tables
            ' by row index.
            For i = 0 To Math.Min(nGenes, MAX_GENES_PER_TABLE) - 1
                thisRule.Genes(i) = CInt(dtRules.Rows(k)("Gene" & (i + 1)))
            Next i
            If Not adtDataExtra Is Nothing AndAlso adtDataExtra.Length > 0 Then
                For n = 1 To adtDataExtra.Length
                    For i = (n * MAX_GENES_PER_TABLE) To Math.Min(nGenes, (n + 1) * MAX_GENES_PER_TABLE) - 1
                        thisRule.Genes(i) = CInt(adtDataExtra(n - 1).Rows(k)("Gene" & (i + 1)))
                    Next i
                Next
            End If
            ' Reset is called after the genes are filled and before the rule is matched and
            ' scored.
            thisRule.Reset()

            ' FindHits produces the hit list that CalculateFitnessByIndividual scores over
            ' dStartDate to dEndDate. The rule's ConstraintsOK value after this scoring decides
            ' whether it survives.
            alHits = FindHits(thisRule, Nothing, mbFilterInTrade, True, oDataSet, nGenes,
                              mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization)

            CalculateFitnessByIndividual(thisRule,
                                         Nothing,
                                         False,
                                         True,
                                         False,
                                         alHits,
                                         oDataSet,
                                         nGenes,
                                         mnECMaxPositions,
                                         False,
                                         dStartDate,
                                         dEndDate)

            If thisRule.ConstraintsOK Then
                'This is a good rule!
                'Note: Make sure it’s unique compared to currently surviving rules
                bSuccess = False
                'Check for duplicates
                If Not atNewGoodRules Is Nothing Then
                    ' Each candidate is compared with every survivor kept so far. CompareTo
                    ' returns a Boolean used as a match test, so bSuccess True means the rule
                    ' duplicates a survivor and is skipped.
                    For n = 0 To atNewGoodRules.Count - 1
                        If thisRule.CompareTo(atNewGoodRules(n)) Then
                            bSuccess = True
                            Exit For
                        End If
                    Next n
                End If
                If Not bSuccess Then
                    ' x counts the survivors and is also the next free index; the array grows by
                    ' one per unique rule.
                    ReDim Preserve atNewGoodRules(x)
                    atNewGoodRules(x) = thisRule
                    x += 1
                End If
            End If
        Next k

        dtRules.Dispose()
        dtRules = Nothing

        If Not adtDataExtra Is Nothing AndAlso adtDataExtra.Length > 0 Then
            For n = 1 To adtDataExtra.Length
                adtDataExtra(n - 1).Dispose()
            Next
        End If

        'Write the set of surviving rules to the database
        If Not atNewGoodRules Is Nothing AndAlso atNewGoodRules.Count > 0 Then
            ' SaveRules receives mnRulesFound before it is overwritten below, so it gets the count
            ' from the previous good-rule set.
            SaveRules(bLong, atNewGoodRules, mnRulesFound, nGenes, dEndDate, dStartDate, True)
            'Replace all of the good rules with this set of new good rules
            matGoodRules = atNewGoodRules
            mnRulesFound = matGoodRules.Count
        End If
    End Sub

    ''' <summary>
    ''' Opens the Jet database at msPath and reads the direction's main rules table. It then reads
    ''' overflow tables named with suffixes 2, 3 and so on into adtDataExtra. Returns Nothing when
    ''' the main table does not exist, leaving adtDataExtra as passed. The connection is closed and
    ''' disposed before returning on either path.
    ''' </summary>
    Private Function LoadRulesFromDB(ByVal bLong As Boolean,
                          ByVal dDate As Date, ByVal bAllDates As Boolean, ByRef adtDataExtra() As DataTable) As DataTable

        Dim sRulesTable As String
        Dim dtRules As DataTable = Nothing
        Dim s As String
        Dim mdb As CADOConnection
        Dim nTable As Integer

        mdb = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & Me.msPath)
        ' The table name is the msName prefix followed by the long or short rules-table constant.
        sRulesTable = msName & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)

        mdb.Open()

        If mdb.TableExists(sRulesTable) Then
            s = "SELECT * FROM [" & sRulesTable & "] "
            ' With bAllDates the query takes every row dated before the day after dDate. Otherwise
            ' AddWhereStatement decides: only dDate's day in dynamic mode, and no restriction
            ' outside it.
            If bAllDates Then
                s &= " WHERE [Date] < #" & DateFormatToUS(dDate.Date.AddDays(1)) & "#"
            Else
                s &= AddWhereStatement(Nothing, dDate, False, bLong)
            End If
            ' Every table is sorted by ID so that row k of an overflow table lines up with row k
            ' of the main table.
            s &= " ORDER By ID ASC"
            dtRules = mdb.GetDataTable(s, sRulesTable)
            nTable = 2
            ' The loop stops at the first suffix with no table, so a table numbered after a gap is
            ' never read.
            Do While mdb.TableExists(sRulesTable & nTable.ToString)
                s = "SELECT * FROM [" & sRulesTable & nTable.ToString & "] "
                If bAllDates Then
                    s &= " WHERE [Date] < #" & DateFormatToUS(dDate.Date.AddDays(1)) & "#"
                Else
                    s &= AddWhereStatement(Nothing, dDate, False, bLong)
                End If
                s &= " ORDER By ID ASC"
                ' Suffix 2 goes to index 0 and suffix 3 to index 1, so adtDataExtra(n - 1) holds
                ' the table with suffix n + 1. The array grows as each table is found.
                ReDim Preserve adtDataExtra(nTable - 2)
                adtDataExtra(adtDataExtra.Length - 1) = mdb.GetDataTable(s, sRulesTable & nTable.ToString)
                nTable += 1
            Loop
        End If

        mdb.Close()
        mdb.Dispose()

        Return dtRules

    End Function

#End Region

End Class
