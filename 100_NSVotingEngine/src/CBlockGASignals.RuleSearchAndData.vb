' Applies trained genetic-algorithm rule sets to bar data to produce long or short voting signals,
' and prepares and stores the training samples those rules come from. GetRules fills matGA with
' one CDynamicGA per trained date, each loaded by GetDynamicRules with long and short rules sorted
' by fitness. The instance SearchMatches must run after that: it picks a rule set per record
' through anDynamicIndex and hands each record to the shared SearchMatches, which tests rules
' against discretised gene values and fills probes and rule statistics through SetVoteProbe and
' CalculateAIIndicator. CollectData uploads gene and filter columns, stamps symbol and group IDs,
' computes targets, compacts the samples with FormatData and saves them.
Imports CallaRo
Imports DaldeVex
Imports PelviLix

Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase

#Region " Private Data "


#End Region
#Region " Base Overrides "

#End Region
#Region " Voting "
    ''' <summary>
    ''' Returns True when at least one record from nStartRec to nStartRec+nNumRec-1 got a signal.
    ''' anSig and anRec then hold the signal values and record numbers in ascending record order,
    ''' and atPatternInfo is aligned with them. anScore, aoGAProbe and anGARules are replaced by
    ''' arrays indexed by absolute record number. With oSignals Nothing every filtered record is
    ''' searched; otherwise only records the vote flagged, unless the voting block has no child
    ''' signals.
    ''' </summary>
    Private Function SearchMatches(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSignals As INSVotingSignals, ByVal afData(,) As Single, ByVal abDataFilter() As Boolean, ByVal anDiscreteData(,) As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bLong As Boolean, ByVal nGenes As Integer, ByVal anDynamicIndex() As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anScore() As Short, ByRef aoGAProbe() As CAIProbe, ByRef anGARules() As Integer) As Boolean
        ' Static keeps this flag across calls; it chooses between the sequential loop and
        ' Parallel.For below.
        Static bSingleThreaded As Boolean = True
        Dim colGeneMapping As New SortedList(Of Integer, Integer)
        Dim colDCVotedRecs As New SortedList(Of Integer, Integer)
        Dim anVotedSig() As Integer
        Dim anVotedRec() As Integer
        Dim aInfoPatterns() As TypePatternSystemInfo
        Dim anSignal() As Integer
        Dim nVoteIndex As Integer
        Dim colInfo As New List(Of TypePatternSystemInfo)
        Dim nInfoIndex As Integer
        Dim aGenes() As enuAISignalType
        Dim aHitRates() As Short
        Dim aoProbes() As CAIProbe
        Dim anRules() As Integer
        Dim bGADone As Boolean
        anSig = Nothing
        anRec = Nothing

        If afData Is Nothing Then Return False

        ' Work arrays are sized to the last record of the range so they can be indexed by absolute
        ' record number. For example, nStartRec 100 and nNumRec 50 give 150 slots, of which 100 to
        ' 149 are written.
        ReDim anSignal(nStartRec + nNumRec - 1)
        ReDim anScore(nStartRec + nNumRec - 1)
        ReDim aHitRates(nStartRec + nNumRec - 1)
        ReDim aoProbes(nStartRec + nNumRec - 1)
        ReDim anRules(nStartRec + nNumRec - 1)
        ' Carries the existing probes into the new array so that records without a match keep
        ' their previous probe. aoGAProbe must be non-Nothing and no longer than
        ' nStartRec+nNumRec, or Array.Copy throws. Only references are copied, so SetVoteProbe
        ' updates the caller's probe objects in place.
        Array.Copy(aoGAProbe, aoProbes, aoGAProbe.Length)

        ' Without voting signals the rules act as a standalone indicator: bDynamic is later passed
        ' as bAIIndicator, so every matching rule feeds the statistic in anGARules instead of the
        ' search stopping at the first match.
        Dim bDynamic As Boolean = (oSignals Is Nothing)
        If bDynamic Then
            bGADone = True
            ReDim anGARules(nStartRec + nNumRec - 1)
        Else
            ' When the voting block has no child signals there is nothing to filter by, so every
            ' filtered record is searched, just as in the dynamic case.
            bGADone = (oSignals.NumChildSignals <= 0)
            ' anVotedRec must be in ascending order because it is searched with Array.BinarySearch
            ' after the matching loop; aInfoPatterns runs parallel to it.
            oSignals.VotedSignals(nPeriodicity, nCompression, anVotedSig, anVotedRec, aInfoPatterns, Nothing, Nothing)
        End If

        aGenes = modMiningUtils.GetSignalTypes(mcolGenes)

        nVoteIndex = 0
        ' Maps each 1-based gene number to a compact 0-based index, covering only neutral genes
        ' and genes of the requested direction. For genes 1 to 4 typed Neutral, Long, Short,
        ' Neutral with bLong True, the map is {1:0, 2:1, 4:2}, and the shared SearchMatches
        ' iterates its values 0, 1 and 2.
        For nGene = 1 To moGeneticAlgorithm.Genes
            If aGenes(nGene) = enuAISignalType.asNeutral OrElse aGenes(nGene) = If(bLong, enuAISignalType.asLongSignals, enuAISignalType.asShortSignals) Then
                Call colGeneMapping.Add(nGene, nVoteIndex)
                nVoteIndex += 1
            End If
        Next

        If bSingleThreaded Then         'do genetic algorithm sequentially

            For nLoopRec = nStartRec To nStartRec + nNumRec - 1
                ' A record is searched only when its filter flag is set and, unless bGADone, the
                ' vote produced a signal on it in this direction.
                If abDataFilter(nLoopRec) AndAlso (bGADone OrElse IsVotedRec(nLoopRec, anVotedSig, anVotedRec, bLong)) Then
                    ' anDynamicIndex selects which trained rule set in matGA applies to the
                    ' record. A negative index or an empty slot leaves the record with signal 0,
                    ' score 0 and its old probe.
                    If anDynamicIndex(nLoopRec) >= 0 AndAlso Not matGA(anDynamicIndex(nLoopRec)) Is Nothing Then
                        Call SearchMatches(bLong, If(bLong, matGA(anDynamicIndex(nLoopRec)).LongRules, matGA(anDynamicIndex(nLoopRec)).ShortRules), nLoopRec, bDynamic, moGeneticAlgorithm.Dynamic, afData, anDiscreteData, aGenes, colGeneMapping, nGenes, mnStatistic, mnCalculation, anSignal(nLoopRec), aHitRates(nLoopRec), aoProbes(nLoopRec), anRules(nLoopRec))
                    End If
                End If
            Next

        Else        'do in parallel

            ' The upper bound of Parallel.For is exclusive, so this covers the same records as the
            ' sequential loop; each iteration writes only to the array slots of its own record.
            Call Parallel.For(nStartRec, nStartRec + nNumRec, _
                Sub(nLoopRec)
                    If abDataFilter(nLoopRec) AndAlso (bGADone OrElse IsVotedRec(nLoopRec, anVotedSig, anVotedRec, bLong)) Then
                        If anDynamicIndex(nLoopRec) >= 0 AndAlso Not matGA(anDynamicIndex(nLoopRec)) Is Nothing Then
                            Call SearchMatches(bLong, If(bLong, matGA(anDynamicIndex(nLoopRec)).LongRules, matGA(anDynamicIndex(nLoopRec)).ShortRules), nLoopRec, bDynamic, moGeneticAlgorithm.Dynamic, afData, anDiscreteData, aGenes, colGeneMapping, nGenes, mnStatistic, mnCalculation, anSignal(nLoopRec), aHitRates(nLoopRec), aoProbes(nLoopRec), anRules(nLoopRec))
                        End If
                    End If
                End Sub)

        End If

        ' The ByRef outputs are swapped for the freshly sized arrays, so callers see results at
        ' absolute record positions.
        anScore = aHitRates
        aoGAProbe = aoProbes
        anGARules = anRules

        ' Records with a non-zero signal are collected in ascending order, which keeps the sorted
        ' list keys and the colInfo entries aligned index for index.
        For nLoopRec = nStartRec To nStartRec + nNumRec - 1
            If anSignal(nLoopRec) <> 0 Then
                Call colDCVotedRecs.Add(nLoopRec, anSignal(nLoopRec))
                ' Pattern info is looked up only when voting signals exist. A record absent from
                ' anVotedRec (a negative BinarySearch result) still gets a Nothing entry, to keep
                ' the alignment.
                nInfoIndex = If(bGADone, -1, Array.BinarySearch(anVotedRec, nLoopRec))
                If nInfoIndex >= 0 Then
                    Call colInfo.Add(aInfoPatterns(nInfoIndex))
                Else
                    Call colInfo.Add(Nothing)
                End If
            End If
        Next

        ' When no record matched, all three outputs are Nothing and the function returns False.
        If colDCVotedRecs.Count > 0 Then
            anSig = colDCVotedRecs.Values.ToArray
            anRec = colDCVotedRecs.Keys.ToArray
            atPatternInfo = colInfo.ToArray
        Else
            anSig = Nothing
            anRec = Nothing
            atPatternInfo = Nothing
        End If

        Return Not anSig Is Nothing AndAlso anSig.Length > 0

    End Function

    ''' <summary>
    ''' Tests the rules for one record in array order. A rule matches when every mapped gene is
    ''' either -1 (any value) or equal to the record's discretised value, and the raw value is not a
    ''' Single.MinValue or MaxValue sentinel. The two data layouts differ: anDiscreteData is
    ''' (record, gene) while afData is (gene, record).
    ''' </summary>
    Private Shared Sub SearchMatches(ByVal bLong As Boolean, ByVal atRules() As CChromosome, ByVal nRec As Integer, ByVal bAIIndicator As Boolean, ByVal bDynamic As Boolean, ByVal afData(,) As Single, ByVal anDiscreteData(,) As Integer, ByVal anSigTypes() As enuAISignalType, ByVal colGeneMapping As SortedList(Of Integer, Integer), ByVal nGenes As Integer, ByVal nStatisticMethod As Integer, ByVal nCalculationMethod As Integer, ByRef nSignal As Integer, ByRef nScore As Short, ByRef oGAProbe As CAIProbe, ByRef nGARules As Integer)
        Dim oRule As CChromosome
        Dim bOK As Boolean
        Dim nMax As Integer, nLoopGene As Integer
        Dim nRuleIndex As Integer
        Dim anStatistic() As Integer

        ' Outputs are cleared first, so a record with no matching rule reports signal 0, score 0
        ' and statistic 0; oGAProbe is left as it was.
        nSignal = 0
        nScore = 0
        nGARules = 0
        If atRules Is Nothing OrElse atRules.Length = 0 Then Return

        nRuleIndex = 0
        nMax = atRules.Length
        For nRule = 0 To nMax - 1
            oRule = atRules(nRule)
            bOK = True

            For Each nLoopGene In colGeneMapping.Values
                If oRule.Genes(nLoopGene) <> -1 Then
                    If anDiscreteData(nRec, nLoopGene) <> oRule.Genes(nLoopGene) OrElse
                        (afData(nLoopGene, nRec) <= Single.MinValue) OrElse (afData(nLoopGene, nRec) >= Single.MaxValue) Then

                        bOK = False
                        Exit For
                    End If
                End If
            Next nLoopGene

            ' On a match the signal becomes the direction's enum value, and the score and probe
            ' describe this rule. In indicator mode later matches overwrite them, so they end up
            ' describing the last matching rule. Otherwise the loop stops at the first match,
            ' which is the earliest rule in the order set by GetDynamicRules.
            If bOK Then     'Allow more than 1 signal
                nSignal = If(bLong, enuAISignalType.asLongSignals, enuAISignalType.asShortSignals)
                nScore = oRule.HitRate
                Call SetVoteProbe(oGAProbe, nRec, bLong, oRule, bDynamic)
                If bAIIndicator Then
                    Call CalculateAIIndicator(oRule, nStatisticMethod, nCalculationMethod, nRuleIndex, anStatistic, nGARules)
                Else
                    Exit For
                End If
            End If
        Next nRule

        ' Mean and Median need a final step over all matches, while Max and Min are already final.
        ' With a negative statistic method, nGARules already holds the match count and is left as
        ' is.
        If bAIIndicator AndAlso nRuleIndex > 0 AndAlso nStatisticMethod >= 0 Then
            If nCalculationMethod = 0 Then    ' Mean
                ' Integer /= converts the Double quotient back with rounding to even: a sum of 250
                ' over 4 rules gives 62.5, stored as 62.
                nGARules /= nRuleIndex
            ElseIf nCalculationMethod = 1 Then  ' Median
                Array.Sort(anStatistic)
                ' (nRuleIndex - 1) / 2 is a Double that is rounded to even when used as an index.
                ' Three rules give index 1, the middle one; four rules give 1.5, rounded to 2; two
                ' rules give 0.5, rounded to 0.
                nGARules = anStatistic((nRuleIndex - 1) / 2)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates the probe for record nRec or updates an existing one in place to describe the
    ''' matched rule. When bDynamic is False, DynamicDate and DynamicStartDate keep whatever values
    ''' they held before.
    ''' </summary>
    Private Shared Sub SetVoteProbe(ByRef oProbe As CAIProbe, ByVal nRec As Integer, ByVal bLong As Boolean, ByVal oRule As CChromosome, ByVal bDynamic As Boolean)
        Dim nLoopGene As Integer

        If oProbe Is Nothing Then
            oProbe = New CAIProbe
        End If

        oProbe.Rule = oRule.RuleNumber
        oProbe.HitRate = oRule.HitRate
        oProbe.Fitness = oRule.Fitness
        oProbe.StdDev = oRule.StandardDeviation
        oProbe.ProfitPerTrade = oRule.Profit
        oProbe.Hits = oRule.Hits
        oProbe.APR = oRule.APR
        oProbe.LongSig = bLong
        oProbe.Dynamic = bDynamic
        oProbe.Rec = nRec
        If bDynamic Then
            oProbe.DynamicDate = oRule.EndDate
            oProbe.DynamicStartDate = oRule.StartDate
        End If

        ' RuleReqBin receives every gene of the rule, including -1 wildcards and genes outside the
        ' direction's mapping, not only the genes that were tested.
        ReDim oProbe.RuleReqBin(oRule.Genes.Length - 1)
        For nLoopGene = 0 To oRule.Genes.Length - 1
            oProbe.RuleReqBin(nLoopGene) = oRule.Genes(nLoopGene)
        Next nLoopGene

    End Sub

    ''' <summary>
    ''' Adds one matching rule to the running statistic. nRuleIndex counts the matches, and the
    ''' chosen metric is scaled to an integer before being summed, collected or compared, depending
    ''' on nCalculationMethod.
    ''' </summary>
    Private Shared Sub CalculateAIIndicator(ByVal oRule As CChromosome, ByVal nStatisticMethod As Integer, ByVal nCalculationMethod As Integer, ByRef nRuleIndex As Integer, ByRef anStatistic() As Integer, ByRef nGARules As Integer)
        Dim nStat As Integer = 0

        nRuleIndex += 1
        ' A negative statistic method skips the metric and makes nGARules the number of matching
        ' rules so far.
        If nStatisticMethod < 0 Then        'for None stat method; return number of rules exist
            nGARules = nRuleIndex
            Exit Sub
        End If

        'select statistic
        Select Case nStatisticMethod
            ' Scaling keeps fractional metrics meaningful as integers, and the conversion to
            ' Integer rounds, so a fitness of 0.734 becomes 73. An unlisted method leaves nStat at
            ' 0.
            Case 0      ' Rule Accuracy
                nStat = oRule.Fitness * 100.0
            Case 1      ' Profit/Rule
                nStat = oRule.Profit * 100.0
            Case 2      ' Average Percentage Return rate
                nStat = oRule.APR * 100.0
            Case 3      ' Rule Certainty (How often does it show up)
                nStat = oRule.HitRate * 100.0
            Case 4      ' Signal To Noise Ratio
                ' Signal-to-noise and Wilder's risk use a factor of 100000, so a value of 0.00123
                ' becomes 123.
                nStat = oRule.SignalToNoiseRatio * 100000.0
            Case 5      ' Wilder's Risk Factor
                nStat = oRule.WildersRisk * 100000.0
            Case 6      ' Average Percentage of Excursion
                nStat = oRule.Excursion * 100.0
            Case 7      ' Days Per Trade
                nStat = oRule.AvgBarsInTrade * 100.0
            Case 8      'number of active genes in the rule
                nStat = oRule.NumActiveGenes
            Case 9      ' Historical number of Matches
                nStat = oRule.Hits
            Case 10     ' Standard Deviation
                nStat = oRule.StandardDeviation * 1000.0
            Case 11     'rule number
                nStat = oRule.RuleNumber
        End Select

        'calculate statistic
        Select Case nCalculationMethod
            Case 0      ' Mean      
                nGARules += nStat
            Case 1      'Median
                ' Median keeps every metric value, growing the array by one per match; the shared
                ' SearchMatches sorts it and picks the middle after the last rule.
                ReDim Preserve anStatistic(0 To nRuleIndex - 1)
                anStatistic(nRuleIndex - 1) = nStat
            Case 2      ' Max
                ' The first match seeds Max and Min, and later matches compare against the running
                ' value. An unlisted calculation method leaves nGARules unchanged.
                nGARules = IIf(nRuleIndex > 1, Math.Max(nStat, nGARules), nStat)
            Case 3      ' Min
                nGARules = IIf(nRuleIndex > 1, Math.Min(nStat, nGARules), nStat)
        End Select

    End Sub

#End Region
#Region " Simulation/Training "

#End Region
#Region " MultiGA "
    ''' <summary>
    ''' Compacts the usable records into consecutive sample rows. With voting signals it walks
    ''' anVotedRec and keeps only long or short votes whose trade exit falls inside the range;
    ''' without them it walks nStartRec to nStartRec+nNumRec-1. Gene data, filters, filter indexes
    ''' and constraints are rewritten so that row k holds the k-th kept record, and asInfo and
    ''' anSignalType are built alongside. Returns False when nothing was kept, without trimming the
    ''' arrays.
    ''' </summary>
    Private Function FormatData(ByVal oDP As INSDP, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal anVotedSig() As Integer, ByVal anVotedRec() As Integer, ByVal anBarsInTradeLong() As Integer, ByVal anBarsInTradeShort() As Integer, ByRef afData(,) As Single, ByRef abLongFilter() As Boolean, ByRef abShortFilter() As Boolean, ByRef anLongFilterIndex() As Integer, ByRef anShortFilterIndex() As Integer, ByRef asInfo(,) As String, ByRef afConstraintsLong(,) As Single, ByRef afConstraintsShort(,) As Single, ByRef anSignalType() As Integer) As Boolean
        Dim nCol As Integer, nRec As Integer
        Dim nNumInputs As Integer = mcolGenes.Count
        ' VB array bounds are inclusive, so the temp array has Count+1 columns (0 through the gene
        ' count, matching the 1-based gene columns) and room for every record up to the end of the
        ' range.
        Dim afTempData(nNumInputs, nStartRec + nNumRec) As Single

        Dim nRecCount As Integer
        Dim bOk As Boolean
        Dim bAnyErrors As Boolean
        Dim nStart As Integer, nEnd As Integer, nOrigRec As Integer

        Dim abTempLongFilt(nStartRec + nNumRec) As Boolean
        Dim abTempShortFilt(nStartRec + nNumRec) As Boolean
        Dim anTempLongFilterIndex(nStartRec + nNumRec) As Integer
        Dim anTempShortFilterIndex(nStartRec + nNumRec) As Integer

        Dim bVoted As Boolean = anVotedSig IsNot Nothing

        ReDim asInfo(3, nStartRec + nNumRec)
        ReDim anSignalType(nStartRec + nNumRec)

        'get starting/ending recs of data for analysis
        nStart = IIf(bVoted, 0, nStartRec)

        ' In voted mode the loop bounds index anVotedRec rather than records, and the loop starts
        ' at 0.
        If bVoted Then
            nEnd = anVotedRec.Length - 1
        Else
            nEnd = nStartRec + nNumRec - 1
        End If

        nRecCount = 0

        For nRec = nStart To nEnd

            If bVoted Then
                nOrigRec = anVotedRec.GetValue(nRec)
            Else
                nOrigRec = nRec
            End If

            ' Records before nStartRec are dropped. A long vote at record 120 lasting 10 bars is
            ' kept only if 130 is below nStartRec+nNumRec, so that its exit lies inside the range;
            ' a vote that is neither long nor short is dropped.
            bOK = (nOrigRec >= nStartRec)
            If bVoted Then
                Select Case anVotedSig(nRec)
                    Case enuAISignalType.asLongSignals
                        bOK = bOK And (nOrigRec + anBarsInTradeLong(nOrigRec) < nStartRec + nNumRec)
                    Case enuAISignalType.asShortSignals
                        bOK = bOK And (nOrigRec + anBarsInTradeShort(nOrigRec) < nStartRec + nNumRec)
                    Case Else
                        bOK = False
                End Select
            End If

            If bOK Then

                bAnyErrors = False

                For nCol = 0 To nNumInputs

                    'clean bad data
                    If (afData(nCol, nOrigRec) <= Single.MinValue) OrElse (afData(nCol, nOrigRec) >= Single.MaxValue) OrElse Single.IsNaN(afData(nCol, nOrigRec)) Then
                        ' A sentinel or NaN gene value is replaced with 0 in the caller's array as
                        ' well as in the sample, so the record is kept rather than rejected for
                        ' bad gene data.
                        afData(nCol, nOrigRec) = 0
                    End If

                    afTempData(nCol, nRecCount) = afData(nCol, nOrigRec)
                    bAnyErrors = bAnyErrors Or ((afData(nCol, nOrigRec) <= Single.MinValue) OrElse (afData(nCol, nOrigRec) >= Single.MaxValue) OrElse Single.IsNaN(afData(nCol, nOrigRec)))
                Next 'nCol


                'check constraints for errors
                bAnyErrors = bAnyErrors Or afConstraintsLong(0, nOrigRec) <= Single.MinValue Or _
                            afConstraintsLong(0, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsLong(1, nOrigRec) <= Single.MinValue Or _
                            afConstraintsLong(1, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsLong(2, nOrigRec) <= Single.MinValue Or _
                            afConstraintsLong(2, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsLong(3, nOrigRec) <= Single.MinValue Or _
                            afConstraintsLong(3, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsLong(4, nOrigRec) <= Single.MinValue Or _
                            afConstraintsLong(4, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsLong(5, nOrigRec) <= Single.MinValue Or _
                            afConstraintsLong(5, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsLong(6, nOrigRec) <= Single.MinValue Or _
                            afConstraintsLong(6, nOrigRec) >= Single.MaxValue

                ' A sample is rejected if any of constraint rows 0 to 6, long or short, holds a
                ' Single.MinValue or MaxValue sentinel; NaN is not tested for constraints.
                bAnyErrors = bAnyErrors Or afConstraintsShort(0, nOrigRec) <= Single.MinValue Or _
                            afConstraintsShort(0, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsShort(1, nOrigRec) <= Single.MinValue Or _
                            afConstraintsShort(1, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsShort(2, nOrigRec) <= Single.MinValue Or _
                            afConstraintsShort(2, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsShort(3, nOrigRec) <= Single.MinValue Or _
                            afConstraintsShort(3, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsShort(4, nOrigRec) <= Single.MinValue Or _
                            afConstraintsShort(4, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsShort(5, nOrigRec) <= Single.MinValue Or _
                            afConstraintsShort(5, nOrigRec) >= Single.MaxValue Or _
                            afConstraintsShort(6, nOrigRec) <= Single.MinValue Or _
                            afConstraintsShort(6, nOrigRec) >= Single.MaxValue

                If Not bAnyErrors Then

                    ' Row 1 is the entry date, and rows 2 and 3 are the exit dates for the long
                    ' and short holding periods. Both are taken whatever the vote's direction, so
                    ' both offsets must fall within oDP's dates.
                    asInfo(0, nRecCount) = oDP.Symbol
                    asInfo(1, nRecCount) = oDP.Date(nOrigRec).ToString
                    asInfo(2, nRecCount) = oDP.Date(nOrigRec + anBarsInTradeLong(nOrigRec)).ToString
                    asInfo(3, nRecCount) = oDP.Date(nOrigRec + anBarsInTradeShort(nOrigRec)).ToString

                    If bVoted Then
                        anSignalType(nRecCount) = anVotedSig.GetValue(nRec)
                    Else
                        anSignalType(nRecCount) = 0
                    End If

                    'constraints
                    afConstraintsLong(0, nRecCount) = afConstraintsLong(0, nOrigRec)
                    ' Constraints are compacted in place. This reads each source value before it
                    ' is overwritten only because nRecCount never exceeds nOrigRec, which holds
                    ' while records ascend from zero or above.
                    afConstraintsLong(1, nRecCount) = afConstraintsLong(1, nOrigRec)
                    afConstraintsLong(2, nRecCount) = afConstraintsLong(2, nOrigRec)
                    afConstraintsLong(3, nRecCount) = afConstraintsLong(3, nOrigRec)
                    afConstraintsLong(4, nRecCount) = afConstraintsLong(4, nOrigRec)
                    afConstraintsLong(5, nRecCount) = afConstraintsLong(5, nOrigRec)
                    afConstraintsLong(6, nRecCount) = afConstraintsLong(6, nOrigRec)

                    afConstraintsShort(0, nRecCount) = afConstraintsShort(0, nOrigRec)
                    afConstraintsShort(1, nRecCount) = afConstraintsShort(1, nOrigRec)
                    afConstraintsShort(2, nRecCount) = afConstraintsShort(2, nOrigRec)
                    afConstraintsShort(3, nRecCount) = afConstraintsShort(3, nOrigRec)
                    afConstraintsShort(4, nRecCount) = afConstraintsShort(4, nOrigRec)
                    afConstraintsShort(5, nRecCount) = afConstraintsShort(5, nOrigRec)
                    afConstraintsShort(6, nRecCount) = afConstraintsShort(6, nOrigRec)

                    'apply vote filter
                    abTempLongFilt(nRecCount) = abLongFilter(nOrigRec)
                    ' Filters and filter indexes go into temp arrays because the ByRef outputs are
                    ' replaced wholesale once the loop ends.
                    abTempShortFilt(nRecCount) = abShortFilter(nOrigRec)
                    anTempLongFilterIndex(nRecCount) = anLongFilterIndex(nOrigRec)
                    anTempShortFilterIndex(nRecCount) = anShortFilterIndex(nOrigRec)

                    nRecCount += 1

                End If
            End If
        Next nRec

        ' Every output is trimmed to nRecCount rows. ReDim Preserve can change only the last
        ' dimension, which is why gene data, asInfo and the constraints keep the record as their
        ' last index.
        If nRecCount > 0 Then

            'trim the temp data array and build the final data array
            ReDim Preserve afTempData(nNumInputs, nRecCount - 1)
            afData = afTempData

            ReDim Preserve abTempLongFilt(nRecCount - 1)
            ReDim Preserve abTempShortFilt(nRecCount - 1)
            ReDim Preserve anTempLongFilterIndex(nRecCount - 1)
            ReDim Preserve anTempShortFilterIndex(nRecCount - 1)

            abLongFilter = abTempLongFilt
            abShortFilter = abTempShortFilt
            anLongFilterIndex = anTempLongFilterIndex
            anShortFilterIndex = anTempShortFilterIndex
            ReDim Preserve afTempData(nNumInputs, nRecCount - 1)    'in case our vote filter removed any columns, redim it
            afData = afTempData

            ReDim Preserve asInfo(3, nRecCount - 1)
            ReDim Preserve anSignalType(nRecCount - 1)
            ReDim Preserve afConstraintsLong(6, nRecCount - 1)
            ReDim Preserve afConstraintsShort(6, nRecCount - 1)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds matGA, the rule sets that SearchMatches looks up through anDynamicIndex. There is one
    ''' CDynamicGA per trained date when the algorithm is dynamic and dates are found, and a single
    ''' entry otherwise.
    ''' </summary>
    Private Sub GetRules(ByVal anDisabled() As Integer)
        Dim nRule As Integer
        Dim bLongKB As Boolean, bShortKB As Boolean, bOtherKB As Boolean
        Dim nLongGenes As Integer, nShortGenes As Integer
        Dim adTrainedDates() As Date
        Dim dDate As Date
        Dim bTrainedDates As Boolean
        Dim colIni As CIni
        Dim bOK As Boolean
        Dim atRules() As CChromosome
        Dim nNumGA As Integer = 1

        ' V4.4
        nLongGenes = CountInputs(mcolGenes, True)
        nShortGenes = CountInputs(mcolGenes, False)

        moGeneticAlgorithm.CheckKBs(bLongKB, bShortKB, bOtherKB)
        ' A direction is loaded only when both its knowledge base and its grid table are present.
        bLongKB = bLongKB AndAlso moGeneticAlgorithm.CheckGridTable(True)
        bShortKB = bShortKB AndAlso moGeneticAlgorithm.CheckGridTable(False)

        ' When the algorithm is static, or GetTrainedDates finds no dates, one rule set is built
        ' with dDate at its default value, which equals Date.MinValue.
        If moGeneticAlgorithm.Dynamic Then
            bTrainedDates = moGeneticAlgorithm.GetTrainedDates(msUniqueID, adTrainedDates)
            If bTrainedDates Then nNumGA = adTrainedDates.Length
        Else
            dDate = Date.MinValue
        End If

        colIni = New CIni(msStrategyPath, msUniqueID)

        ReDim matGA(nNumGA - 1)
        For nRule = 0 To nNumGA - 1
            If bTrainedDates Then
                dDate = adTrainedDates(nRule)
            End If

            matGA(nRule) = New CDynamicGA

            ' RunFor limits loading to one side: Short skips the long rules and Long skips the
            ' short rules. When loading fails, no rules array is stored and the matching Trained
            ' flag is False.
            If bLongKB And moGeneticAlgorithm.RunFor <> CGeneticAlgorithm.enuRunFor.Short Then
                matGA(nRule).LongGA = GetDynamicRules(dDate, True, nLongGenes, colIni, anDisabled, bOK, atRules)
                matGA(nRule).TrainedLong = bOK
                If bOK Then matGA(nRule).LongRules = atRules
            End If

            If bShortKB And moGeneticAlgorithm.RunFor <> CGeneticAlgorithm.enuRunFor.Long Then
                matGA(nRule).ShortGA = GetDynamicRules(dDate, False, nShortGenes, colIni, anDisabled, bOK, atRules)
                matGA(nRule).TrainedShort = bOK
                If bOK Then matGA(nRule).ShortRules = atRules
            End If
            ' EndDataCollection records the training date each entry was built for.
            matGA(nRule).EndDataCollection = dDate
        Next nRule

        colIni.Dispose()
    End Sub

    ''' <summary>
    ''' Creates a fresh CGeneticAlgorithm for one direction and training date, optionally re-tunes
    ''' its filter, loads the grid and the rules, and returns it with atRules sorted by
    ''' CChromosome.CompareHighestFitness. bTrained reports the result of LoadRules. atRules must
    ''' not be Nothing after LoadRules, since the List constructor rejects Nothing.
    ''' </summary>
    Private Function GetDynamicRules(ByVal dDate As Date, ByVal bLong As Boolean, ByVal nGenes As Integer, ByVal oINI As CIni, ByVal anDisabled() As Integer, ByRef bTrained As Boolean, ByRef atRules() As CChromosome) As CGeneticAlgorithm
        Dim oGA As New CGeneticAlgorithm(msUniqueID, moGeneticAlgorithm.Genes, msStrategyPath)
        Dim colTmp As List(Of CChromosome)

        Call InitGA(oINI, oGA)

        ' When the canned setting asks for automatic adjustment, the filter is re-tuned toward the
        ' setting's desired signal count and metric before the rules are loaded.
        If matCannedSettings(mnCannedSetting).AutomaticAdjustment Then
            Dim sMaxDG As String, sMinDG As String
            Dim fOldMetric As Single
            Dim nOldDesired As Integer

            DisabledGenesStatement(mcolGenes, oGA, dDate, sMaxDG, sMinDG)
            oGA.CheckKBs(mcolGenes, matCannedSettings(mnCannedSetting), dDate, sMaxDG, sMinDG, nOldDesired, False, 0, 0, False, 0, 0, 0)
            oGA.AdjustFilter(mcolGenes, matCannedSettings(mnCannedSetting), dDate, matCannedSettings(mnCannedSetting).AutomaticMetric, sMaxDG, sMinDG, matCannedSettings(mnCannedSetting).DesiredSignals, nOldDesired, fOldMetric)
        End If

        'load the specific genetic algorithm information from the grid table into the object
        Call oGA.LoadGrid(msUniqueID, nGenes, bLong, dDate)
        'load the rules into the object
        bTrained = oGA.LoadRules(mcolGenes, bLong, msUniqueID, nGenes, dDate, False, Nothing, False, CGeneticAlgorithm.enuGALookupType.glNone, anDisabled, atRules)

        '20.3. Rule Type Sort - greatest to least values
        colTmp = New List(Of CChromosome)(atRules)
        ' This order decides which rule SearchMatches meets first, and therefore which rule wins
        ' outside indicator mode.
        Call colTmp.Sort(AddressOf CChromosome.CompareHighestFitness)
        atRules = colTmp.ToArray()

        Return oGA

    End Function

    ''' <summary>
    ''' Builds and saves the training samples for one symbol. It uploads gene and filter data,
    ''' stamps symbol and group IDs, combines the filters, computes targets and constraints,
    ''' compacts the samples with FormatData and writes them to the algorithm's table. A failing
    ''' step returns without saving, and oSignals must not be Nothing.
    ''' </summary>
    Private Sub CollectData(ByVal oDP As CNSDPBase, ByVal oSymbol As LandeBex, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal oResult As CVotingResultBase)
        Dim anVotedSig() As Integer, anVotedRec() As Integer
        Dim anVotedScore1() As Short, anVotedScore2() As Short
        Dim asDataDP(,) As Single, asDataFilt(,) As Single
        Dim anBarsInTradeLong() As Integer, anBarsInTradeShort() As Integer
        Dim afConstraintsLong(,) As Single, afConstraintsShort(,) As Single
        Dim asInfo(,) As String
        Dim anSignalType() As Integer
        Dim nLen As Integer, nStart As Integer
        Dim abLongFilter() As Boolean, abShortFilter() As Boolean
        Dim anLongFilterIndex() As Integer, anShortFilterIndex() As Integer
        Dim oPatterns() As TypePatternSystemInfo
        Dim sGroup As String = ""
        Dim colDataFilters As Collection

        Dim oFI As IO.FileInfo
        oFI = New IO.FileInfo(moGeneticAlgorithm.Path)
        ' Collection stops once the file at moGeneticAlgorithm.Path exceeds 1,610,612,736 bytes,
        ' which is 1.5 GiB.
        If oFI.Length > 1610612736 Then
            goProcess.ProcessMajor = oDP.Symbol & ": Ignoring samples. Reached database size limit"
            Exit Sub
        End If

        'This is used to clear the algorithms traning set that were
        'trained exactly on the training end date.
        Call GetTrainingPeriod(moGeneticAlgorithm.LastDate, moGeneticAlgorithm.BarsPriorTo, Not moGeneticAlgorithm.DataPeriod, oDP, nStartRec, nNumRec, tSettings, 0, nStart, nLen)
        ' The dynamic algorithm uses records 0 to nNumRec-1 in place of the training window
        ' computed by GetTrainingPeriod.
        If moGeneticAlgorithm.Dynamic Then
            nStart = 0
            nLen = nNumRec
        End If

        Call oSignals.VotedSignals(nPeriodicity, oDP.Compression, anVotedSig, anVotedRec, oPatterns, anVotedScore1, anVotedScore2)

        ' Only futures and continuous contracts get a commodity group; other symbols keep an empty
        ' group.
        If oDP.SymbolType = enuSymbolType.gnuFutures Or oDP.SymbolType = enuSymbolType.gnuContinuousContract Then
            If Not oSymbol Is Nothing Then
                sGroup = oSymbol.GetString("comgroup").Trim
            End If
        End If

        If Not UploadData(mcolGenes, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Gene", asDataDP, Nothing, enuAIType.atMultiGA, False, mcolTimeframes) Then Return

        'overwrite default filter with individual filter
        colDataFilters = GetUserGADataFilters(tSettings)
        ' Filters configured for this run replace the default filter collection only when there
        ' are any.
        If colDataFilters Is Nothing OrElse colDataFilters.Count = 0 Then
            colDataFilters = mcolDataFilters
        End If

        If Not UploadData(colDataFilters, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Filter", asDataFilt, Nothing, enuAIType.atMultiGA, False, mcolTimeframes) Then Return

        ' This runs after the gene upload so that the ID values overwrite the symbol and group
        ' columns of asDataDP.
        If Not UploadSymbolAndGroupIDs(mcolGenes, oDP, nStartRec, nNumRec, sGroup, asDataDP) Then Return

        'add vote filters outside of the vote filters
        Call CombineFilterData(colDataFilters, nStartRec, nNumRec, asDataFilt, abLongFilter, abShortFilter, anLongFilterIndex, anShortFilterIndex, Nothing, Nothing)

        Call CalculateTarget(oDP, oSymbol, nStartRec, nNumRec, nStart, nLen, anBarsInTradeLong, anBarsInTradeShort, afConstraintsLong, afConstraintsShort, tSettings, oResult, anVotedScore1, anVotedScore2)
        ' nStart and nLen become the range for FormatData, so voted records outside the training
        ' window are dropped there.
        If Not FormatData(oDP, nStart, nLen, anVotedSig, anVotedRec, anBarsInTradeLong, anBarsInTradeShort, asDataDP, abLongFilter, abShortFilter, anLongFilterIndex, anShortFilterIndex, asInfo, afConstraintsLong, afConstraintsShort, anSignalType) Then Return

        goProcess.ProcessMajor = String.Format("{0}: Saving Samples...", oDP.Symbol)
        'save the filtered data to the admin.mdb
        Call moGeneticAlgorithm.SaveDataToTable(asDataDP, abLongFilter, abShortFilter, anLongFilterIndex, anShortFilterIndex, asInfo, afConstraintsLong, afConstraintsShort, anSignalType, sGroup)
        goProcess.ProcessMajor = ""
    End Sub
    ''' <summary>
    ''' For each input of symbol or group type, writes the numeric symbol ID or group ID into every
    ''' record of the range; other inputs are left alone. The column is the input's 1-based position
    ''' in colInputs, matching the gene column layout. The function always returns True.
    ''' </summary>
    Private Function UploadSymbolAndGroupIDs(ByVal colInputs As Collection, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal sGroup As String, ByRef afData(,) As Single) As Boolean
        Dim oInput As TypeInput
        Dim nInput As Integer, nRec As Integer, nID As Integer
        Dim nNumRecsFiltered As Integer
        Dim nEnd As Integer

        nEnd = nStartRec + nNumRec - 1
        nNumRecsFiltered = colInputs.Count

        For nInput = 1 To nNumRecsFiltered

            oInput = colInputs.Item(nInput)

            If oInput.nType = enuAIMeasurementType.enuSymbol Then
                nID = moGeneticAlgorithm.SymbolID(oDP.Symbol)

                For nRec = nStartRec To nEnd
                    afData(nInput, nRec) = nID
                Next
            ElseIf oInput.nType = enuAIMeasurementType.enuGroup Then
                nID = moGeneticAlgorithm.GroupID(sGroup)

                For nRec = nStartRec To nEnd
                    afData(nInput, nRec) = nID
                Next
            End If
        Next
        Return True
    End Function
#End Region


#Region " Serialization "
#End Region
End Class
