' Scores genetic-algorithm rules against trade data, ranks the population and admits new good
' rules. CalculateFitnessByIndividual turns a rule's hit indices into averaged per-trade metrics,
' a Fitness with an optional deviation penalty and a ConstraintsOK flag, optionally reusing or
' filling a cache keyed by GenesID, and GetECStatsNew supplies its equity-curve score.
' OrderByFitness and CompareByFitness rank matPopulation from these results. SelectNewGoodRules
' rescores promising rules on validation and full data sets before appending them to matGoodRules,
' and EvaluateGARules scores a union of rules as one.
Imports PelviLix.Tools
Imports CallaRo.CTradeBase
Imports CallaRo.CBaseClass
Imports CallaRo.CSharedMethods
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

    'Added for now to eliminate DontCare rules

#Region "Thread Methods"
    ''' <summary>
    ''' Stores on tRule the statistics of the trades it takes from oHits in oDataSet. Unless
    ''' bCalculateAllStats is set, a rule that already has hits is left alone, and a cached rule
    ''' with the same GenesID is copied instead of recomputed; with it set, every statistic is
    ''' computed. bCalculateAllGeneReductionStats adds only the profit and hit-rate totals.
    ''' </summary>
    Private Sub CalculateFitnessByIndividual(ByRef tRule As CChromosome, _
        ByVal oCachedStats As SortedList(Of String, CChromosome), _
        ByVal bAllowCacheUpdate As Boolean, _
        ByVal bCalculateAllStats As Boolean, _
        ByVal bCalculateAllGeneReductionStats As Boolean, _
        ByVal oHits As List(Of Int32), _
        ByVal oDataSet As CGADataSet, _
        ByVal nGenes As Int32, _
        ByVal nECMaxPositions As Int32, _
        ByVal bForceUniqueTradesOnly As Boolean, _
        ByVal dStartDate As Date, ByVal dEndDate As Date)
        Dim fMaxFitness As Single
        Dim nHRHits As Int32
        Dim nHit As Int32
        Dim fECTotalGain As Single
        Dim fECMaxDD As Single
        Dim fECAvgGain As Single
        Dim nNumTrades As Int32
        ' -2 marks that no hit has been accepted yet; the nPreviousHit >= 0 guards stop it being
        ' used as an index.
        Dim nPreviousHit As Int32 = -2
        Dim fOLScalingSum As Single = 0.0F
        Dim fOLScalingRisk As Single = 0.0F
        Dim bCombineHits As Boolean
        Dim dDate As Date
        Dim oSymbolHitDates As SortedList(Of DateTime, DateTime)
        Dim fRecencyWeight As Single = 1.0
        Dim strGenesID As String

        If (Not bCalculateAllStats AndAlso tRule.Hits > 0) Then
            Return
        End If

        strGenesID = tRule.GenesID()

        ' Alpha testing
        If (Not bCalculateAllStats AndAlso oCachedStats IsNot Nothing) Then

            If (oCachedStats.ContainsKey(strGenesID)) Then
                tRule.CopyStats(oCachedStats(strGenesID))
                Return
            End If

        End If

        With tRule
            .Reset()
            oSymbolHitDates = New SortedList(Of DateTime, DateTime)(oHits.Count)
            Dim afEquity(0 To oHits.Count - 1) As Single
            ' nPreviousHit always names the last accepted hit, so both overlap tests measure
            ' against it, not against the previous index. With mbCombineHits, a same-symbol hit
            ' within mnConsecutiveBars - 1 records of it is dropped: with 3 bars and the last
            ' trade at record 100, record 102 is dropped and 103 is kept.
            For Each nHit In oHits
                ' begin taken from AssignTrades()
                If mbCombineHits Then
                    ' If the breakout strategy is used, disable this combination strategy.
                    bCombineHits = Not ((nPreviousHit >= 0) AndAlso oDataSet.asSymbols(nHit) = oDataSet.asSymbols(nPreviousHit) AndAlso (oDataSet.anRecord(nHit) - oDataSet.anRecord(nPreviousHit) <= mnConsecutiveBars - 1))
                Else
                    bCombineHits = True
                End If

                ' Unique-trade or combine-up-to-exit mode also drops a same-symbol hit that starts
                ' before the last accepted trade has run its bars: a trade at record 100 lasting 5
                ' bars blocks records up to 104, and 105 is taken.
                If bCombineHits AndAlso (bForceUniqueTradesOnly Or (mbCombineHits AndAlso mbCombineUpToExit)) AndAlso nPreviousHit >= 0 AndAlso oDataSet.asSymbols(nHit) = oDataSet.asSymbols(nPreviousHit) AndAlso (oDataSet.anRecord(nPreviousHit) + oDataSet.anBarsInTrade(nPreviousHit)) > oDataSet.anRecord(nHit) Then
                    bCombineHits = False
                End If

                If bCombineHits Then
                    ' This algorithm only allows one trade from this symbol to be entered if it meets combineup
                    ' criterion.
                    fRecencyWeight = 1.0
                    dDate = oDataSet.adDates(nHit)
                    ' Weight falls linearly from 1 at dEndDate to 1 - mfWeightingCoefficient at
                    ' dStartDate: over a 100-day span, a trade 25 days before the end with
                    ' coefficient 0.5 gets 1 - 0.25 * 0.5 = 0.875. The span check keeps the
                    ' divisor above zero.
                    If (mbRecencyWeighting AndAlso dEndDate.Subtract(dStartDate).Days > 0) Then
                        fRecencyWeight = 1 - dEndDate.Subtract(dDate).Days / dEndDate.Subtract(dStartDate).Days * mfWeightingCoefficient
                    End If
                    ' optimized fitness calcs
                    If bCalculateAllStats OrElse bCalculateAllGeneReductionStats OrElse mnFitnessType = enuFitnessType.enuProfit OrElse mbConstraintMinProfitEnabled Then
                        ' Each metric is summed only when the fitness type, a matching constraint
                        ' or a full-stats request needs it; weighted sums become the averages, and
                        ' unweighted ones become the deviation centre.
                        .Profit += oDataSet.afProfit(nHit) * fRecencyWeight
                        .ProfitUnweighted += oDataSet.afProfit(nHit)
                        If mnFitnessType = enuFitnessType.enuProfit Then
                            ' afEquity keeps one value per accepted trade of the metric being
                            ' optimised, at the slot given by the current trade count; the
                            ' accepted count cannot exceed oHits.Count, which is the array length.
                            afEquity(.Hits) = oDataSet.afProfit(nHit)
                        End If
                    End If

                    If bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuAPR OrElse mbConstraintMinAPREnabled Then
                        .APR += oDataSet.afAPR(nHit) * fRecencyWeight
                        .APRUnweighted += oDataSet.afAPR(nHit)
                        If mnFitnessType = enuFitnessType.enuAPR Then
                            afEquity(.Hits) = oDataSet.afAPR(nHit)
                        End If
                    End If

                    If bCalculateAllStats OrElse bCalculateAllGeneReductionStats OrElse mnFitnessType = enuFitnessType.enuHitRate OrElse mbConstraintMinHitRateEnabled Then
                        ' A winner must reach mfConstraintMinHRProfit when the hit-rate constraint
                        ' is on, and otherwise only be non-negative. It is stored as 100 or 0 so
                        ' the deviation is on HitRate's percent scale.
                        If oDataSet.afProfit(nHit) >= If(mbConstraintMinHitRateEnabled, mfConstraintMinHRProfit, 0.0F) Then
                            nHRHits += 1
                            If mnFitnessType = enuFitnessType.enuHitRate Then
                                afEquity(.Hits) = 100.0F
                            End If
                        Else
                            If mnFitnessType = enuFitnessType.enuHitRate Then
                                afEquity(.Hits) = 0.0F
                            End If
                        End If
                    End If

                    If bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuSignalToNoise Then
                        .SignalToNoiseRatio += oDataSet.afSNR(nHit) * fRecencyWeight
                        .SignalToNoiseRatioUnweighted += oDataSet.afSNR(nHit)
                        If mnFitnessType = enuFitnessType.enuSignalToNoise Then
                            afEquity(.Hits) = oDataSet.afSNR(nHit)
                        End If
                    End If

                    If bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuExcursion OrElse mbConstraintMaxExcursionEnabled Then
                        .Excursion += oDataSet.afExcursion(nHit) * fRecencyWeight
                        .ExcursionUnweighted += oDataSet.afExcursion(nHit)
                        If mnFitnessType = enuFitnessType.enuExcursion Then
                            afEquity(.Hits) = oDataSet.afExcursion(nHit)
                        End If
                    End If
                    If bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuWildersRisk Then
                        .WildersRisk += oDataSet.afWildersRisk(nHit) * fRecencyWeight
                        .WildersRiskUnweighted += oDataSet.afWildersRisk(nHit)
                        If mnFitnessType = enuFitnessType.enuWildersRisk Then
                            afEquity(.Hits) = oDataSet.afWildersRisk(nHit)
                        End If
                    End If
                    ' New fitness formula
                    If bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuOmniLanguageFormula Then
                        ' The OmniLanguage sums live in locals, not on the rule; after averaging,
                        ' the weighted one becomes Fitness and the plain one the deviation centre.
                        fOLScalingSum += oDataSet.afVBATarget(nHit) * fRecencyWeight
                        fOLScalingRisk += oDataSet.afVBATarget(nHit)
                        If mnFitnessType = enuFitnessType.enuOmniLanguageFormula Then
                            afEquity(.Hits) = oDataSet.afVBATarget(nHit)
                        End If
                    End If
                    ' Added for Equity Curve
                    If bCalculateAllStats OrElse mbConstraintMinUniquenessEnabled Then
                        ' Distinct entry dates of all accepted trades, across symbols, feed
                        ' Uniqueness; the key check avoids SortedList.Add throwing on a repeated
                        ' date.
                        If Not oSymbolHitDates.ContainsKey(dDate) Then
                            oSymbolHitDates.Add(dDate, dDate)
                        End If
                    End If
                    ' end taken from AssignTrades()

                    If bCalculateAllStats Then
                        .AvgBarsInTrade += oDataSet.anBarsInTrade(nHit)
                    End If
                    ' Incrementing only after the metric blocks lets afEquity(.Hits) address the
                    ' current trade.
                    .Hits += 1
                    nPreviousHit = nHit
                End If
            Next nHit
            ' With no accepted trades nothing is averaged or assigned to Fitness, but constraints
            ' are still checked below.
            If (.Hits > 0) Then
                .APR /= .Hits
                .Profit /= .Hits
                .AvgBarsInTrade /= .Hits
                .HitRate = CSng(nHRHits / CDbl(.Hits) * 100)
                .SignalToNoiseRatio /= .Hits
                .Excursion /= .Hits
                .WildersRisk /= .Hits
                fOLScalingSum /= .Hits
                fOLScalingRisk /= .Hits
                ' Added for Equity Curve
                .Uniqueness = oSymbolHitDates.Count / .Hits * 100
                ' Uniqueness is distinct dates per trade in percent, so 8 dates over 10 trades
                ' gives 80; it stays 0 when the dates were not collected. The equity curve uses
                ' the whole oHits list, since GetECStatsNew applies its own overlap filter; EC is
                ' its scaled average gain times 100.
                If (bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuEquityCurve OrElse mbConstraintMinECEnabled) Then
                    GetECStatsNew(oHits, nECMaxPositions, dStartDate, dEndDate, oDataSet, fECTotalGain, fECMaxDD, fECAvgGain, nNumTrades)
                    .EC = fECAvgGain * 100.0
                End If

                ' fMaxFitness is the unweighted per-trade mean used as the deviation centre. For
                ' hit rate it equals Fitness. For the equity curve afEquity is never filled, so
                ' with centre 0 the deviation is 0.
                Select Case mnFitnessType
                    Case enuFitnessType.enuProfit
                        .Fitness = .Profit
                        fMaxFitness = .ProfitUnweighted / .Hits
                    Case enuFitnessType.enuAPR
                        .Fitness = .APR
                        fMaxFitness = .APRUnweighted / .Hits
                    Case enuFitnessType.enuHitRate
                        .Fitness = .HitRate
                        fMaxFitness = .HitRate
                    Case enuFitnessType.enuSignalToNoise
                        .Fitness = .SignalToNoiseRatio
                        fMaxFitness = .SignalToNoiseRatioUnweighted / .Hits
                    Case enuFitnessType.enuExcursion
                        .Fitness = .Excursion
                        fMaxFitness = .ExcursionUnweighted / .Hits
                    Case enuFitnessType.enuWildersRisk
                        .Fitness = .WildersRisk
                        fMaxFitness = .WildersRiskUnweighted / .Hits
                    Case enuFitnessType.enuOmniLanguageFormula
                        .Fitness = fOLScalingSum
                        fMaxFitness = fOLScalingRisk
                    Case enuFitnessType.enuEquityCurve
                        .Fitness = .EC
                        fMaxFitness = 0.0F
                End Select
                ' Population standard deviation of the stored per-trade values: values 2 and 4
                ' around 3 give sqrt((1 + 1) / 2) = 1.
                If bCalculateAllStats Or mbPenaltyFunction Then
                    .StandardDeviation = 0#
                    For nHit = 0 To .Hits - 1
                        .StandardDeviation += Math.Pow(afEquity(nHit) - fMaxFitness, 2.0)
                    Next nHit
                    .StandardDeviation = Math.Pow(.StandardDeviation / .Hits, 0.5)
                End If
                If mbPenaltyFunction Then
                    ' mfPenaltyMultiplier is a percentage of one deviation: 50 with a deviation of
                    ' 4 lowers Fitness by 2.
                    .Fitness -= mfPenaltyMultiplier / 100.0F * .StandardDeviation
                End If
            End If
            ' ConstraintsOK is set on every call, even with no accepted trades.
            .ConstraintsOK = CheckContraints(tRule, oDataSet.mfDataSampleRatio)
        End With

        ' Alpha testing
        If oCachedStats IsNot Nothing AndAlso bAllowCacheUpdate Then
            ' SortedList.Add throws on an existing key, and the early lookup excludes that only
            ' when bCalculateAllStats is False, so full-stats callers that allow updates must pass
            ' an uncached rule.
            oCachedStats.Add(strGenesID, tRule)
        End If
    End Sub

    ''' <summary>
    ''' Replaces matPopulation with a copy sorted best first and returns the leading Fitness, which
    ''' belongs to a constraint-passing rule whenever one exists. List.Sort is unstable, so equally
    ''' ranked rules may swap.
    ''' </summary>
    Public Function OrderByFitness() As Single
        Dim aoPop As List(Of CChromosome)
        Dim fMaxFitness As Single

        aoPop = New List(Of CChromosome)(matPopulation)
        aoPop.Sort(AddressOf CompareByFitness)
        matPopulation = aoPop.ToArray()

        fMaxFitness = matPopulation(0).Fitness
        Return fMaxFitness
    End Function

#End Region

    ''' <summary>
    ''' Descending order: a rule passing its constraints always precedes one failing them. Passing
    ''' rules rank by Fitness and failing ones by CalculateMinRequirementsScore, highest first.
    ''' </summary>
    Public Function CompareByFitness(ByVal oChromosomeX As CChromosome, ByVal oChromosomeY As CChromosome) As Int32
        If oChromosomeX.ConstraintsOK Then
            If oChromosomeY.ConstraintsOK Then
                Return -1 * oChromosomeX.Fitness.CompareTo(oChromosomeY.Fitness)
            Else
                Return -1
            End If
        Else
            If oChromosomeY.ConstraintsOK Then
                Return 1
            Else
                Return -1 * CalculateMinRequirementsScore(oChromosomeX).CompareTo(CalculateMinRequirementsScore(oChromosomeY))
            End If
        End If

    End Function

    ''' <summary>
    ''' Under 10 hits the score is just Hits / 10, so 6 hits gives 0.6, while 10 or more hits starts
    ''' at 1. Each enabled limit then adds its ratio capped at 1. Ratios are not clamped below, so a
    ''' negative Profit or APR lowers the score.
    ''' </summary>
    Private Function CalculateMinRequirementsScore(ByVal oChromosome As CChromosome) As Single
        Dim fScore As Single
        Dim fTemp As Single

        If oChromosome.Hits < 10 Then
            Return oChromosome.Hits / 10.0F
        Else
            fScore += 1
        End If

        ' simplify constraint logic and add other constraints:
        If mbConstraintMinHitsEnabled AndAlso mnConstraintMinHitsAdjusted > 0 Then
            ' / gives a fractional ratio even for integer counts. Falling short of the adjusted
            ' minimum returns at once: 30 hits against 60 yields 1 + 0.5 = 1.5, with no later
            ' limits credited.
            fTemp = oChromosome.Hits / mnConstraintMinHitsAdjusted
            fScore += If(fTemp > 1, 1, fTemp)
            If fTemp < 1 Then Return fScore
        End If

        If mbConstraintMinProfitEnabled AndAlso mfConstraintMinProfit > 0 Then
            fTemp = oChromosome.Profit / mfConstraintMinProfit
            fScore += If(fTemp > 1, 1, fTemp)
        End If

        If mbConstraintMinAPREnabled AndAlso mfConstraintMinAPR > 0 Then
            fTemp = oChromosome.APR / mfConstraintMinAPR
            fScore += If(fTemp > 1, 1, fTemp)
        End If

        If mbConstraintMinHitRateEnabled AndAlso mfConstraintMinHitRate > 0 Then
            fTemp = oChromosome.HitRate / mfConstraintMinHitRate
            fScore += If(fTemp > 1, 1, fTemp)
        End If

        If mbConstraintMinECEnabled AndAlso mfConstraintMinEC > 0 Then
            fTemp = oChromosome.EC / mfConstraintMinEC
            fScore += If(fTemp > 1, 1, fTemp)
        End If

        If mbConstraintMinHitsEnabled AndAlso mnConstraintMinHits > 0 Then
            fTemp = oChromosome.Hits / mnConstraintMinHits
            fScore += If(fTemp > 1, 1, fTemp)
        End If

        If mbDontCare AndAlso mnConstraintMinNumActiveGenes > 0 Then
            fTemp = oChromosome.NumActiveGenes / mnConstraintMinNumActiveGenes
            fScore += If(fTemp > 1, 1, fTemp)
        End If

        If mbConstraintMaxExcursionEnabled AndAlso mfConstraintMaxExcursion > 0 Then
            fTemp = oChromosome.Excursion / mfConstraintMaxExcursion
            fScore += If(fTemp > 1, 1, fTemp)
        End If

        If mbConstraintMinUniquenessEnabled AndAlso mfConstraintMinUniqueness > 0 Then
            fTemp = oChromosome.Uniqueness / mfConstraintMinUniqueness
            fScore += If(fTemp > 1, 1, fTemp)
        End If

        Return fScore

    End Function

    ''' <summary>
    ''' Hit-weighted mean Fitness of the good rules: fitness 2 with 10 hits and fitness 5 with 30
    ''' hits gives (20 + 150) / 40 = 4.25. No rules or no hits give 0.
    ''' </summary>
    Public Function CalculateAverageFitness() As Single
        Dim nNumHits As Int32
        Dim fFitness As Single
        Dim nIndex As Int32

        If (matGoodRules Is Nothing OrElse matGoodRules.Length <= 0) Then
            Return 0.0F
        End If

        For nIndex = 0 To matGoodRules.Length - 1
            fFitness += CSng(matGoodRules(nIndex).Fitness * matGoodRules(nIndex).Hits)
            nNumHits += matGoodRules(nIndex).Hits
        Next nIndex
        Return If(nNumHits > 0, fFitness / nNumHits, 0.0F)
    End Function

    ''' <summary>
    ''' Each candidate is a copy, optionally gene-reduced on the training set, rejected if an
    ''' existing good rule's CompareTo returns True, and required to pass its constraints on every
    ''' validation set. Survivors are rescored on oDataSetAll with all statistics and appended
    ''' unless NewUniqueRule finds an identical entry. matGoodRules must already exist, possibly
    ''' empty; note that dEndDate precedes dStartDate here.
    ''' </summary>
    Public Sub SelectNewGoodRules(ByVal oCachedStats As SortedList(Of String, CChromosome), _
        ByVal nNumGenes As Int32, _
        ByVal dEndDate As Date, ByVal dStartDate As Date, _
        ByVal oDataSetTrain As CGADataSet, _
        ByVal aoDataSetValidation() As CGADataSet, _
        ByVal oDataSetAll As CGADataSet, _
        ByVal abRequired() As Boolean)
        Dim nIndex As Int32
        Dim bMoreFit As Boolean
        Dim tCandidate As CChromosome
        Dim tCandidateValid As CChromosome
        Dim nNewHits As List(Of Int32)
        Dim bValidRule As Boolean
        Dim bPassIndividualValidation As Boolean
        Dim bGeneReductionOK As Boolean

        Dim abGeneCanBeRemoved() As Boolean = Nothing
        Dim abGeneWasRemoved() As Boolean = Nothing
        Dim aoDeleteEffect() As CDeleteEffect = Nothing

        ' Covers mnPopulationSize + mnNoOfRules entries, so matPopulation must hold that many. A
        ' handled rule is flagged so later calls skip it, whatever the outcome.
        For nIndex = 0 To mnPopulationSize + mnNoOfRules - 1
            bValidRule = matPopulation(nIndex).ConstraintsOK
            ' Fixed bug where if constraints were not validated in optimization set for new
            ' good rules and during the random draw GR count would be treated as validated.
            If bValidRule AndAlso matPopulation(nIndex).Hits > 0 AndAlso Not matPopulation(nIndex).PerformedGoodRuleSelection Then
                tCandidate = New CChromosome(matPopulation(nIndex))
                If mbGeneReduction_Analyze Then
                    ' Per-gene arrays are re-created for each candidate and read back only if it
                    ' is admitted.
                    ReDim abGeneCanBeRemoved(0 To nNumGenes - 1)
                    ReDim abGeneWasRemoved(0 To nNumGenes - 1)
                    ReDim aoDeleteEffect(0 To nNumGenes - 1)


                    bGeneReductionOK = GeneReduction(tCandidate, oCachedStats, False, nNumGenes, dEndDate, dStartDate, oDataSetTrain, abRequired, mbGeneReduction_Remove, abGeneCanBeRemoved, abGeneWasRemoved, aoDeleteEffect)
                    ' These get written to the rules table in the RulesDat screen.
                    tCandidate.StartDate = dStartDate
                    tCandidate.EndDate = dEndDate
                    If mbGeneReduction_Remove Then
                        ' After genes are removed, validity comes from the reduced copy, not from
                        ' the population member.
                        bValidRule = tCandidate.ConstraintsOK
                    End If
                Else
                    bGeneReductionOK = True
                End If
                ' need to revalidate that constraints are met for tCandidate because
                ' genes were possibly deleted.
                If bValidRule AndAlso bGeneReductionOK Then
                    ' Check validation set; candidate must beat good rule in all validate sets

                    ' check for uniqueness
                    bMoreFit = False
                    ' The scan stops at the first good rule whose CompareTo returns True; with no
                    ' good rules, bMoreFit stays False.
                    For nValidationSet As Int32 = 0 To matGoodRules.Length - 1
                        bMoreFit = matGoodRules(nValidationSet).CompareTo(tCandidate)
                        If bMoreFit = True Then
                            'No more checking is needed, this rule does not qualify to be added to
                            '   matGoodRules. 
                            Exit For
                        End If
                    Next nValidationSet


                    If Not bMoreFit Then
                        tCandidateValid = New CChromosome(tCandidate)
                        bPassIndividualValidation = True
                        ' Added code to run good rules valid test. This is enabled in the dll 
                        ' defines and could not run good rules in combined format. However, good rules did not pass
                        ' the combined format validation test. This function could still be disabled in the dll defines,
                        ' as the consistency function still does the same job. It should be looked into if this validation
                        ' test should weed out bad rules before they are evaluated in the combined validation tests.
                        ' If a good rule failed consistency in any validation set (consisted of tCandidate passing the individual validation
                        ' set tests), the new good rule is rejected. This rule is too valuable to fail the consistency just because of 
                        ' randomness.
                        ' =============================================================
                        For nValidationSet As Int32 = 0 To aoDataSetValidation.Length - 1
                            ' A separate copy is reset and rescored for each validation set,
                            ' without cache or full stats, so tCandidate keeps its own state; one
                            ' failing set ends the checks.
                            tCandidateValid.Reset()
                            nNewHits = FindHits(tCandidateValid, Nothing, mbFilterInTrade, False, _
                              aoDataSetValidation(nValidationSet), nNumGenes, mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization)
                            CalculateFitnessByIndividual(tCandidateValid, Nothing, False, False, False, nNewHits, aoDataSetValidation(nValidationSet), nNumGenes, mnECMaxPositions, False, dStartDate, dEndDate)
                            If Not tCandidateValid.ConstraintsOK Then
                                bPassIndividualValidation = False
                                Exit For
                            End If
                        Next nValidationSet
                        If bPassIndividualValidation Then
                            nNewHits = FindHits(tCandidate, Nothing, mbFilterInTrade, True, _
                                oDataSetAll, nNumGenes, mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization)
                            ' These full-data statistics are the ones stored with the admitted
                            ' good rule.
                            CalculateFitnessByIndividual(tCandidate, Nothing, False, True, False, nNewHits, oDataSetAll, nNumGenes, mnECMaxPositions, False, dStartDate, dEndDate)
                            ' save new unique rules in list
                            If NewUniqueRule(tCandidate, matGoodRules) Then
                                ReDim Preserve matGoodRules(matGoodRules.Length)
                                matGoodRules(matGoodRules.Length - 1) = tCandidate
                                ' calculated gene deletion count
                                If mbGeneReduction_Analyze Then
                                    ' Deletion counts grow only for admitted rules, and only for
                                    ' genes that were both removable and removed.
                                    For nGeneIndex As Int32 = 0 To nNumGenes - 1
                                        If abGeneCanBeRemoved(nGeneIndex) Then
                                            If abGeneWasRemoved(nGeneIndex) Then
                                                manGeneDeleteCount(nGeneIndex) += 1
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
                ' used to avoid computing things more than once:
                matPopulation(nIndex).PerformedGoodRuleSelection = True
            End If
        Next nIndex
    End Sub

    ''' <summary>
    ''' Any good rule equal on all ten listed statistics makes the candidate a duplicate. Genes are
    ''' not compared, and floating values use exact equality. The parameter shadows the field of the
    ''' same name.
    ''' </summary>
    Private Function NewUniqueRule(ByVal oCandidate As CChromosome, ByVal matGoodRules() As CChromosome) As Boolean
        Dim nIndex As Int32

        For nIndex = 0 To matGoodRules.Length - 1
            If matGoodRules(nIndex).Hits = oCandidate.Hits AndAlso _
                matGoodRules(nIndex).HitRate = oCandidate.HitRate AndAlso _
                matGoodRules(nIndex).Fitness = oCandidate.Fitness AndAlso _
                matGoodRules(nIndex).StandardDeviation = oCandidate.StandardDeviation AndAlso _
                matGoodRules(nIndex).Profit = oCandidate.Profit AndAlso _
                matGoodRules(nIndex).APR = oCandidate.APR AndAlso _
                matGoodRules(nIndex).EC = oCandidate.EC AndAlso _
                matGoodRules(nIndex).Excursion = oCandidate.Excursion AndAlso _
                matGoodRules(nIndex).Uniqueness = oCandidate.Uniqueness AndAlso _
                matGoodRules(nIndex).WildersRisk = oCandidate.WildersRisk Then
                Return False
            End If
        Next nIndex
        Return True
    End Function

#Region "GeneReduction code to evaluate set of genes"
    ''' <summary>
    ''' The union of all rules' hits, deduplicated and kept in ascending index order by the
    ''' SortedList, goes through FilterInTrade and is scored with all statistics into a new
    ''' chromosome of direction bLong. An empty or missing list returns that chromosome unscored.
    ''' </summary>
    Private Function EvaluateGARules(ByVal oRules As List(Of CChromosome), _
        ByVal oDataSet As CGADataSet, _
        ByVal bLong As Boolean, _
        ByVal nNumGenes As Int32, _
        ByVal dStartDate As Date, _
        ByVal dEndDate As Date) As CChromosome
        Dim aoNewHits() As List(Of Int32)
        Dim oSymbols As New SortedList(Of String, String)
        Dim oHits As SortedList(Of Int32, Int32) = New SortedList(Of Int32, Int32)
        Dim anHits As List(Of Int32) = New List(Of Int32)
        Dim oCombinedRule As CChromosome = New CChromosome(bLong)
        oCombinedRule.Genes = New Int32(nNumGenes) {}
        If oRules Is Nothing OrElse oRules.Count = 0 Then Return oCombinedRule
        ' FindHits returns one hit list per rule, in rule order, indexed below by nRuleIndex.
        aoNewHits = FindHits(oRules.ToArray, Nothing, True, True, oDataSet, nNumGenes, mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization)
        For nRuleIndex As Int32 = 0 To oRules.Count - 1
            For Each nHit As Int32 In aoNewHits(nRuleIndex)
                If Not oHits.ContainsKey(nHit) Then
                    oHits.Add(nHit, nHit)
                End If
            Next
        Next
        anHits = FilterInTrade(New List(Of Int32)(oHits.Values), oDataSet)
        CalculateFitnessByIndividual(oCombinedRule, Nothing, False, True, False, _
            anHits, oDataSet, nNumGenes, mnECMaxPositions, False, dStartDate, dEndDate)

        Return oCombinedRule
    End Function

    ''' <summary>
    ''' Trades entering on one date are averaged into a single compounding step on 100,000. Outputs
    ''' are the fractional gain, the deepest fractional drawdown, the fraction of dates whose summed
    ''' profit was not negative, the number of dates, and the summed per-date average bars.
    ''' </summary>
    Private Sub GetECStats(ByVal oHits As List(Of Int32), _
        ByVal asSymbols() As String, _
        ByVal adDates() As DateTime, _
        ByVal afProfit() As Single, _
        ByVal anBarsInTrade() As Int32, _
        ByRef fGain As Single, _
        ByRef fMaxDD As Single, _
        ByRef fHR As Single, _
        ByRef nNumTrades As Int32, _
        ByRef fNumBarsInTrade As Single)
        Dim oSymbolToHitsByDate As SortedList(Of DateTime, SortedList(Of Int32, String)) = New SortedList(Of DateTime, SortedList(Of Int32, String))
        Dim anHitsECFiltered As List(Of Int32) = New List(Of Int32)
        Dim fECHighWaterMark As Single = 100000
        Dim fECEquity As Single = 100000
        Dim nECLastHitEndDate As Int32
        Dim sECLastSymbol As String = ""
        Dim fECGainForDate As Single
        Dim nECNumBarsInTrade As Int32

        'Instantiate out params.
        fGain = 0
        fMaxDD = 0
        fHR = 0
        nNumTrades = 0
        fNumBarsInTrade = 0

        For Each nHit As Int32 In oHits
            ' A hit is kept when its index passes the last kept trade's end or its symbol differs:
            ' hit 100 lasting 5 bars ends at 105, so the same symbol's hit 105 is dropped and 106
            ' is kept. Only the last kept hit is remembered, so overlap is caught only between
            ' adjacent same-symbol hits.
            If (nHit > nECLastHitEndDate OrElse asSymbols(nHit) <> sECLastSymbol) Then
                anHitsECFiltered.Add(nHit)
                nECLastHitEndDate = nHit + anBarsInTrade(nHit)
                sECLastSymbol = asSymbols(nHit)
            End If
        Next

        For Each nHit As Int32 In anHitsECFiltered
            If Not oSymbolToHitsByDate.ContainsKey(adDates(nHit)) Then
                oSymbolToHitsByDate.Add(adDates(nHit), New SortedList(Of Int32, String))
            End If
            oSymbolToHitsByDate(adDates(nHit)).Add(nHit, asSymbols(nHit))
        Next

        For Each dDate As DateTime In oSymbolToHitsByDate.Keys
            fECGainForDate = 0
            nECNumBarsInTrade = 0
            For Each nHit As Int32 In oSymbolToHitsByDate(dDate).Keys
                'Accumulate total gain for all symbols:
                fECGainForDate += afProfit(nHit)
                nECNumBarsInTrade += anBarsInTrade(nHit)
            Next

            ' Profits are percentages: trades of +2 and +4 on one date average 3 and multiply
            ' equity by 1.03.
            fECEquity *= (fECGainForDate / oSymbolToHitsByDate(dDate).Count / 100.0F + 1)

            'Calculate drawdown:
            If fECEquity >= fECHighWaterMark Then
                fECHighWaterMark = fECEquity
            Else
                ' A peak of 110,000 and equity of 99,000 give a drawdown of 0.1.
                If ((fECHighWaterMark - fECEquity) / fECHighWaterMark > fMaxDD) Then
                    fMaxDD = (fECHighWaterMark - fECEquity) / fECHighWaterMark
                End If
            End If

            fHR += If(fECGainForDate >= 0, 1, 0)
            nNumTrades += 1
            fNumBarsInTrade += CSng(nECNumBarsInTrade / oSymbolToHitsByDate(dDate).Count)
        Next

        fGain = (fECEquity - 100000.0F) / 100000.0F
        fHR = fHR / nNumTrades

    End Sub

    ''' <summary>
    ''' Splits an account of 100,000 into nMaxPositions equal slots and spreads each non-overlapping
    ''' trade's per-bar return over the dates it is held. It then compounds day by day from
    ''' dStartDate, skipping weekends and tracking drawdown. nECNumBarsInTrade receives the count of
    ''' dates with any position, and fECAvgGain receives a compounded gain scaled by
    ''' CalculateConsistency.
    ''' </summary>
    Private Shared Sub GetECStatsNew(ByVal oHits As List(Of Int32), _
    ByVal nMaxPositions As Int32, _
    ByVal dStartDate As Date, ByVal dEndDate As Date, _
    ByVal oDataSet As CGADataSet, _
    ByRef fECTotalGain As Single, _
    ByRef ECfMaxDD As Single, _
    ByRef fECAvgGain As Single, _
    ByRef nECNumBarsInTrade As Int32)

        ' HitsByDateBySymbol stores a date keyed sorted list of trades (stored as a symbol keyed sorted list)
        ' HitsByDateByBarsInTrade stores a date keyed sorted list of trades (stored as a bars in trade keyed sorted list)
        ' HitsByDateByAPY stores a date keyed sorted list of trades (stored as a daily return keyed sorted list)
        Dim HitsByDateBySymbol As New SortedList(Of Date, SortedList(Of Int32, String))
        Dim HitsByDateByBarsInTrade As New SortedList(Of Date, SortedList(Of Int32, Int32))
        Dim HitsByDateByAPY As New SortedList(Of Date, SortedList(Of Int32, Single))

        ' SumOfPositionSizes(dDate) contains number of open positions stored by trade date
        ' TotalProfits(dDate) contains total profit on stored by trade date
        Dim SumOfPositionSizes As New SortedList(Of Date, Integer)
        Dim TotalProfits As New SortedList(Of Date, Single)

        Dim anHitsECFiltered As New List(Of Int32)

        'Equity(i) represents account equity at end of day of ith trading day.
        Dim afEquity() As Single

        ' <<<<<<<<<<<<<<<<<<<< InstantiateOutParams >>>>>>>>>>>>>>>>>>>>

        Dim fECHighWaterMark As Single = 100000
        Dim fECEquity As Single = 100000
        Dim nECLastHitEndDate As Int32
        Dim sECLastSymbol As String = ""

        'Instantiate out params.
        fECTotalGain = 0
        ECfMaxDD = 0
        nECNumBarsInTrade = 0

        ' <<<<<<<<<<<<<<<<<<<< CalculateNumDaysInEC >>>>>>>>>>>>>>>>>>>>

        Dim nECEquityDate As Date
        Dim nBarsInTrade As Int32
        Dim dDate As Date
        Dim fDailyReturn As Single = 0

        For Each nHit As Int32 In oHits
            If (nHit > nECLastHitEndDate OrElse oDataSet.asSymbols(nHit) <> sECLastSymbol) Then
                ' Same filter as GetECStats, except that trades with no positive length are
                ' skipped, since their per-bar return divides by anBarsInTrade.
                If (oDataSet.anBarsInTrade(nHit) <= 0) Then
                    Continue For
                End If
                anHitsECFiltered.Add(nHit)
                nECLastHitEndDate = nHit + oDataSet.anBarsInTrade(nHit)
                sECLastSymbol = oDataSet.asSymbols(nHit)
            End If
        Next

        For Each nHit As Int32 In anHitsECFiltered
            nBarsInTrade = oDataSet.anBarsInTrade(nHit)
            dDate = oDataSet.adDates(nHit)
            If (1 + oDataSet.afProfit(nHit) / 100.0F >= 0) Then
                ' This is the per-bar return that compounds to the trade's profit: +10% over 2
                ' bars gives sqrt(1.1) - 1, about 0.0488. Below -100% the root of a negative base
                ' would be NaN, so -1 is used.
                fDailyReturn = CSng(Math.Pow(1 + oDataSet.afProfit(nHit) / 100.0F, 1.0 / oDataSet.anBarsInTrade(nHit)) - 1.0)
            Else
                fDailyReturn = -1
            End If
            If Not HitsByDateBySymbol.ContainsKey(dDate) Then
                HitsByDateBySymbol.Add(dDate, New SortedList(Of Int32, String))
            End If
            HitsByDateBySymbol(dDate).Add(nHit, oDataSet.asSymbols(nHit))
            If Not HitsByDateByBarsInTrade.ContainsKey(dDate) Then
                HitsByDateByBarsInTrade.Add(dDate, New SortedList(Of Int32, Int32))
            End If
            HitsByDateByBarsInTrade(dDate).Add(nHit, oDataSet.anBarsInTrade(nHit))
            If (Not HitsByDateByAPY.ContainsKey(oDataSet.adDates(nHit))) Then
                HitsByDateByAPY.Add(oDataSet.adDates(nHit), New SortedList(Of Int32, Single))
            End If
            HitsByDateByAPY(oDataSet.adDates(nHit)).Add(nHit, fDailyReturn)
        Next

        Dim nDayNumber As Int32 = 0
        For Each dDate In HitsByDateBySymbol.Keys
            nDayNumber += 1
            If (Not SumOfPositionSizes.ContainsKey(dDate)) Then
                SumOfPositionSizes.Add(dDate, 0)
                TotalProfits.Add(dDate, 0)
            End If
            For Each nHit As Int32 In HitsByDateBySymbol(dDate).Keys
                ' Dates are visited in ascending order, and each date's trades by hit index. A
                ' trade is taken only while its entry date counts fewer than nMaxPositions
                ' positions, including ones carried from earlier trades; its later held dates are
                ' not checked.
                If SumOfPositionSizes(dDate) < nMaxPositions Then
                    For nBarIndex As Int32 = 0 To HitsByDateByBarsInTrade(dDate).Item(nHit) - 1
                        ' The held date is the data row nBarIndex after entry when that row exists
                        ' and is not earlier than the entry date; otherwise ECCalcTradeDate steps
                        ' nBarIndex weekdays.
                        If nHit + nBarIndex >= oDataSet.adDates.Length OrElse _
                                (oDataSet.adDates(nHit + nBarIndex) < dDate) Then
                            nECEquityDate = ECCalcTradeDate(dDate, nBarIndex)
                        Else
                            nECEquityDate = oDataSet.adDates(nHit + nBarIndex)
                        End If
                        If Not SumOfPositionSizes.ContainsKey(nECEquityDate) Then
                            SumOfPositionSizes.Add(nECEquityDate, 0)
                            TotalProfits.Add(nECEquityDate, 0)
                        End If
                        SumOfPositionSizes(nECEquityDate) += 1
                        ' Each held date gets one slot's share: with 4 slots, a 0.01 per-bar
                        ' return adds 0.0025.
                        TotalProfits(nECEquityDate) += HitsByDateByAPY(oDataSet.adDates(nHit))(nHit) / nMaxPositions
                    Next
                End If
            Next
        Next

        ReDim afEquity(0 To CInt(dEndDate.Subtract(dStartDate).TotalDays))
        nDayNumber = 0
        afEquity(nDayNumber) = fECEquity

        dDate = dStartDate

        ' Account equity start out at 100,000
        Do
            ' Dates without recorded returns leave equity unchanged.
            nDayNumber += 1

            If TotalProfits.ContainsKey(dDate) Then
                fECEquity *= (1 + TotalProfits(dDate))
            End If

            afEquity(nDayNumber) = fECEquity

            'Calculate drawdown:
            If fECEquity >= fECHighWaterMark Then
                fECHighWaterMark = fECEquity
            Else
                If ((fECHighWaterMark - fECEquity) / fECHighWaterMark > ECfMaxDD) Then
                    ECfMaxDD = (fECHighWaterMark - fECEquity) / fECHighWaterMark
                End If
            End If

            dDate = dDate.AddDays(1)
            ' Saturday jumps to Monday, so weekends are skipped once the walk is on a weekday, and
            ' dEndDate itself is never applied. afEquity ends with the opening balance plus one
            ' entry per visited date.
            If dDate.DayOfWeek = DayOfWeek.Saturday Then dDate = dDate.AddDays(2)
        Loop While dDate.Date < dEndDate.Date

        ReDim Preserve afEquity(0 To nDayNumber)

        ' A count of distinct dates entering or holding a position, not a sum of bars.
        nECNumBarsInTrade = TotalProfits.Count

        fECTotalGain = (fECEquity - 100000.0F) / 100000.0F

        If afEquity.Length > 0 Then
            Dim fConsistency As Single = CalculateConsistency(afEquity)
            ' Gain 0.10 over 520 entries gives 1.1^(260 / 520) - 1, about 0.0488. A consistency of
            ' 0.5 halves it to 0.0244, which the caller reports as EC 2.44.
            fECAvgGain = CSng(Math.Pow(1 + fECTotalGain, 260 / afEquity.Length) - 1)
            fECAvgGain = fECAvgGain * fConsistency
        Else
            fECAvgGain = Single.MinValue

        End If

    End Sub

    ''' <summary>
    ''' Every 5 weekdays become a 7-day jump, then each remaining day is stepped singly, skipping
    ''' two more days when a step lands on a weekend; negative counts go backwards. From a Friday, 3
    ''' days forward visits Saturday (moved to Monday), then Tuesday and Wednesday.
    ''' </summary>
    Private Shared Function ECCalcTradeDate(ByVal dDate As Date, ByVal nNumDays As Int32) As Date
        Dim nNumWeeks As Int32
        Dim nAbsNumDays As Int32 = Math.Abs(nNumDays)
        Dim nNumRemainder As Int32

        nNumWeeks = nAbsNumDays \ 5
        nNumRemainder = nAbsNumDays Mod 5

        dDate = dDate.AddDays(If(nNumDays < 0, -1, 1) * nNumWeeks * 7)

        For i As Int32 = 0 To nNumRemainder - 1
            dDate = dDate.AddDays(If(nNumDays < 0, -1, 1))
            If dDate.DayOfWeek = DayOfWeek.Sunday OrElse dDate.DayOfWeek = DayOfWeek.Saturday Then
                dDate = dDate.AddDays(If(nNumDays < 0, -1, 1) * 2)
            End If
        Next

        Return dDate
    End Function

    ''' <summary>
    ''' Fraction of complete 21-entry blocks whose last equity exceeds their first. A trailing
    ''' partial block is ignored, and fewer than 21 entries give 0. With 50 entries, blocks 0-20 and
    ''' 21-41 are checked and 42-49 are ignored; one rising block gives 0.5.
    ''' </summary>
    Private Shared Function CalculateConsistency(ByVal afEquity() As Single) As Single
        Dim nConsecutivelyDays As Int32 = 20
        Dim fStartEquity As Single
        Dim nIterations As Int32
        Dim nPeriods As Int32
        Dim nWinningPeriods As Int32

        If afEquity Is Nothing OrElse afEquity.Count = 0 Then Return 0

        For nDay As Int32 = 0 To afEquity.Length - 1
            If nIterations = 0 Then fStartEquity = afEquity(nDay)
            nIterations += 1
            If nIterations > nConsecutivelyDays Then
                nIterations = 0
                nPeriods += 1
                If afEquity(nDay) > fStartEquity Then nWinningPeriods += 1
            End If
        Next
        If nPeriods > 0 Then
            Return 1.0F * nWinningPeriods / nPeriods
        Else
            Return 0
        End If
    End Function

#End Region

End Class
