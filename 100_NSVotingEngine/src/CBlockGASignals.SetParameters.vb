' Applies a keyed list of settings to this genetic-algorithm signal block in a single
' SetParameters call. Auto-disable options are written straight onto the genetic algorithm object.
' Once any of them changes, its statistics are saved again from a snapshot of the current genes.
' The canned level picks a starting lookup record from matCannedSettings, and the filter keys then
' rebuild that record one field at a time in a fixed order, so later keys see earlier changes.
' Gene keys rebuild the gene collection with new disable flags, and the settings date is stamped
' last.
Imports CallaRo
Imports PelviLix.modGlobal
Imports System.IO
Imports PelviLix.modAITypes
Imports System.Runtime.CompilerServices
Imports DaldeVex
Imports BraveLor.modDefaultInputs
Imports BraveLor.modIndicators
Imports BraveLor.modTechnicalIndicators
Imports NSVotingEngine.modGAExtensions
Imports NSNeuralNetworkSolver
Imports NSConsensusMatrixSolver
Imports BraveLor.modConsensusMatrix
Imports NSEditor
Imports CALMEVIA
Imports System.Runtime.Serialization
Imports NorriVo
Imports NSIndicators.modLoadXML
Imports PelviLix
Imports VelsaNor
Imports EvmeRen

Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase
    Implements ISerializable

    ''' <summary>
    ''' Every key is tested with Contains before it is read, so callers may send any subset of keys,
    ''' and an absent key leaves its setting as it was. Values are converted with CBool, CSng or
    ''' CInt. A value that cannot convert raises InvalidCastException partway through, after the
    ''' keys checked earlier have already been applied to the genetic algorithm.
    ''' </summary>
    Public Overrides Sub SetParameters(colList As SortedList, bResetTraining As Boolean)
        Dim bSaveEmTraining As Boolean

        ' This guard runs before any key is read. Without a Path nothing is applied, not even the
        ' settings timestamp at the end.
        If moGeneticAlgorithm.Path Is Nothing Then Exit Sub
        Dim nCount As Integer
        Dim sSetGenes As Collection = Nothing
        Dim bSetting As Boolean
        Dim bGeneEnabled As Boolean
        Dim nEnabledGenes() As Integer
        Dim typinp As TypeInput
        Dim trainedDates() As Date
        ' bHasBeenTrained starts True, so a non-dynamic algorithm always passes the training
        ' check. Only in dynamic mode does GetTrainedDates decide, and its trainedDates argument
        ' is the array the stats loop below walks.
        Dim bHasBeenTrained = True
        If moGeneticAlgorithm.Dynamic Then
            bHasBeenTrained = moGeneticAlgorithm.GetTrainedDates(msUniqueID, trainedDates)
        End If
        ' A dynamic algorithm with no trained dates for msUniqueID leaves every setting untouched,
        ' including mdSettingsDate.
        If bHasBeenTrained = False Then Exit Sub
        Dim bSetValues = False
        ' Each of the four auto-disable keys writes directly to the genetic algorithm and raises
        ' bSetValues. This leads to one round of stats saves after all four are checked, rather
        ' than one round per key.
        If colList.Contains("AutoDisable") = True Then
            moGeneticAlgorithm.AutoDisableGenes = (CBool(colList("AutoDisable")))
            bSetValues = True
            bSaveEmTraining = True
        End If
        If colList.Contains("PercentDisabled") = True Then
            ' CSng keeps fractions, so a PercentDisabled of 12.5 is stored as 12.5, not rounded.
            moGeneticAlgorithm.AutoDisablePercent = (CSng(colList("PercentDisabled")))
            bSetValues = True
            bSaveEmTraining = True
        End If
        If colList.Contains("AutoDisableLowest") = True Then
            ' The incoming flag is inverted before it is stored: AutoDisableLowest = True stores
            ' AutoDisableHighest = False, and False stores True.
            moGeneticAlgorithm.AutoDisableHighest = (Not CBool(colList("AutoDisableLowest")))
            bSetValues = True
            bSaveEmTraining = True
        End If
        If colList.Contains("AutoDisableMetric") = True Then
            ' CInt rounds to the nearest integer with ties going to the even number, so 2.5
            ' becomes 2 and 3.5 becomes 4.
            moGeneticAlgorithm.AutoDisableMetric = (CInt(colList("AutoDisableMetric")))
            bSetValues = True
            bSaveEmTraining = True
        End If
        ' Stats are rewritten only when an auto-disable key arrived; the canned-level, filter and
        ' gene keys below never trigger this save. The snapshot is taken from the gene collection
        ' as it stands before any gene keys in this call are applied.
        If bSetValues = True Then
            ' The upper bound is mcolGenes.Count, which matches the 1-based Collection indexes.
            ' With three genes the array has four slots: slots 1 to 3 hold the genes and slot 0
            ' keeps its default value.
            Dim typNewGenes(mcolGenes.Count) As TypeInput
            ' The genes are read by position, so the snapshot keeps the collection's order.
            For n = 1 To mcolGenes.Count
                typNewGenes(n) = mcolGenes.Item(n)
            Next
            ' In dynamic mode SaveStats is called twice for every trained date, once with True and
            ' once with False as the second argument, each time with the same gene snapshot. Two
            ' trained dates give four calls.
            If moGeneticAlgorithm.Dynamic = True Then
                For n = 0 To trainedDates.Length - 1
                    moGeneticAlgorithm.SaveStats(typNewGenes, True, trainedDates(n), False)
                    moGeneticAlgorithm.SaveStats(typNewGenes, False, trainedDates(n), False)
                Next
            Else
                ' A non-dynamic algorithm gets the same True/False pair of calls once, with
                ' Date.MinValue passed as the date.
                moGeneticAlgorithm.SaveStats(typNewGenes, True, Date.MinValue, False)
                moGeneticAlgorithm.SaveStats(typNewGenes, False, Date.MinValue, False)
            End If
        End If

        ' mnCannedSetting indexes matCannedSettings. A new level takes effect within this same
        ' call, because the lookup record on the next line is read after this assignment.
        If colList.Contains("CannedLevel") Then
            mnCannedSetting = CInt(colList("CannedLevel"))
            bSetting = True
            bSaveEmTraining = True
        End If

        ' EnMetric starts from the canned record for the current level on every call, not from the
        ' filters of the previous call, so only keys present in this colList change it. The
        ' TypeGALookup constructor takes thirteen enable/threshold pairs followed by
        ' AutomaticAdjustment, AutomaticMetric and DesiredSignals. Each block below passes every
        ' argument back unchanged except the ones its key governs, so adding a field means editing
        ' every one of these calls in the same position.
        Dim EnMetric = matCannedSettings(mnCannedSetting)
        ' Only the 27th argument, AutomaticAdjustment, changes here, taking the value just stored
        ' on the genetic algorithm.
        If colList.Contains("FilterAutoAdjust") Then
            moGeneticAlgorithm.AutomaticAdjustment = CBool(colList("FilterAutoAdjust"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, moGeneticAlgorithm.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If

        ' The integer is cast to enuGALookupType and stored on the genetic algorithm first. A
        ' value that matches none of the Case labels still sets AutomaticMetric there, but it
        ' leaves EnMetric, including EnMetric's own AutomaticMetric field, as it was.
        If colList.Contains("FilterMetric") Then
            moGeneticAlgorithm.AutomaticMetric = CType(CInt(colList("FilterMetric")), CGeneticAlgorithm.enuGALookupType)
            ' Most cases narrow the lookup to a single active test. They pass True for one enable
            ' flag and False for the rest, while keeping every threshold value, so the metric
            ' changes which limit is checked, not the limit itself. For example, PPT yields
            ' EnableMinPPT = True with MinPPT unchanged and the other twelve flags False. The
            ' pairing is by position: Accuracy turns on the APR flag, ProfitFactor the
            ' minimum-active-genes flag, SumPL the maximum-active-genes flag and NoSignals the
            ' uniqueness flag.
            Select Case moGeneticAlgorithm.AutomaticMetric
                Case CGeneticAlgorithm.enuGALookupType.Accuracy
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(True, EnMetric.MinAPR, False, EnMetric.MinPPT, False, EnMetric.MinHitRate, False, EnMetric.MinHits, False, EnMetric.MaxDeviation, False, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.PPT
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(False, EnMetric.MinAPR, True, EnMetric.MinPPT, False, EnMetric.MinHitRate, False, EnMetric.MinHits, False, EnMetric.MaxDeviation, False, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.HitRate
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(False, EnMetric.MinAPR, False, EnMetric.MinPPT, True, EnMetric.MinHitRate, False, EnMetric.MinHits, False, EnMetric.MaxDeviation, False, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.Hits
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(False, EnMetric.MinAPR, False, EnMetric.MinPPT, False, EnMetric.MinHitRate, True, EnMetric.MinHits, False, EnMetric.MaxDeviation, False, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.Deviation
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(False, EnMetric.MinAPR, False, EnMetric.MinPPT, False, EnMetric.MinHitRate, False, EnMetric.MinHits, True, EnMetric.MaxDeviation, False, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.SNR
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(False, EnMetric.MinAPR, False, EnMetric.MinPPT, False, EnMetric.MinHitRate, False, EnMetric.MinHits, False, EnMetric.MaxDeviation, True, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.WildersRisk
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(False, EnMetric.MinAPR, False, EnMetric.MinPPT, False, EnMetric.MinHitRate, False, EnMetric.MinHits, False, EnMetric.MaxDeviation, False, EnMetric.MinSNR, True, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, False, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.Excursion
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(False, EnMetric.MinAPR, False, EnMetric.MinPPT, False, EnMetric.MinHitRate, False, EnMetric.MinHits, False, EnMetric.MaxDeviation, False, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, True, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.BarsInTrade
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(False, EnMetric.MinAPR, False, EnMetric.MinPPT, False, EnMetric.MinHitRate, False, EnMetric.MinHits, False, EnMetric.MaxDeviation, False, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, True, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.APR
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, False, EnMetric.MinPPT, False, EnMetric.MinHitRate, False, EnMetric.MinHits, False, EnMetric.MaxDeviation, False, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, True, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.ProfitFactor
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(False, EnMetric.MinAPR, False, EnMetric.MinPPT, False, EnMetric.MinHitRate, False, EnMetric.MinHits, False, EnMetric.MaxDeviation, False, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, True, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.SumPL
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(False, EnMetric.MinAPR, False, EnMetric.MinPPT, False, EnMetric.MinHitRate, False, EnMetric.MinHits, False, EnMetric.MaxDeviation, False, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, True, EnMetric.MaxNumActiveGenes, False, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)
                Case CGeneticAlgorithm.enuGALookupType.NoSignals
                    EnMetric = New CGeneticAlgorithm.TypeGALookup(False, EnMetric.MinAPR, False, EnMetric.MinPPT, False, EnMetric.MinHitRate, False, EnMetric.MinHits, False, EnMetric.MaxDeviation, False, EnMetric.MinSNR, False, EnMetric.MinWildersRisk, False, EnMetric.MinExcursion, False, EnMetric.MinBarsInTrade, False, EnMetric.MaxBarsInTrade, False, EnMetric.MinNumActiveGenes, False, EnMetric.MaxNumActiveGenes, True, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, EnMetric.DesiredSignals)

            End Select
            bSetting = True
            bSaveEmTraining = True
        End If
        ' DesiredSignals is the last constructor argument. Everything else passes through,
        ' including the enable flags just chosen by FilterMetric.
        If colList.Contains("FilterDesiredSignals") = True Then
            moGeneticAlgorithm.DesiredSignals = CSng(colList("FilterDesiredSignals"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, moGeneticAlgorithm.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If

        ' This block runs after FilterMetric, so a threshold key turns its own test back on even
        ' if FilterMetric just cleared it. For example, FilterMetric = HitRate and FilterPPT = 2
        ' in the same list leave both EnableMinHitRate and EnableMinPPT True, with MinPPT = 2.
        If colList.Contains("FilterPPT") = True Then
            moGeneticAlgorithm.FilterProfit = CSng(colList("FilterPPT"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, True, moGeneticAlgorithm.FilterProfit, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If
        ' Sending a threshold key always turns its test on. None of the threshold blocks clears an
        ' enable flag; within this method only FilterMetric or a different canned level can do
        ' that.
        If colList.Contains("FilterHitRate") = True Then
            moGeneticAlgorithm.FilterHitRate = CSng(colList("FilterHitRate"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, True, moGeneticAlgorithm.FilterHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If
        ' FilterAPR fills the first pair, which is the same enable flag that the Accuracy metric
        ' turns on.
        If colList.Contains("FilterAPR") = True Then
            moGeneticAlgorithm.FilterAPR = CSng(colList("FilterAPR"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(True, moGeneticAlgorithm.FilterAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If
        ' FilterHits goes through CInt, so 12.5 stores 12 and 13.5 stores 14 before the value
        ' enters the hits pair.
        If colList.Contains("FilterHits") = True Then
            moGeneticAlgorithm.FilterHits = CInt(colList("FilterHits"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, True, moGeneticAlgorithm.FilterHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True

        End If
        ' The FilterStDeviation key is stored as FilterStdDev and fills the fifth pair,
        ' MaxDeviation.
        If colList.Contains("FilterStDeviation") = True Then
            moGeneticAlgorithm.FilterStdDev = CSng(colList("FilterStDeviation"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, True, moGeneticAlgorithm.FilterStdDev, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If
        ' The block order differs from the argument order, for example uniqueness is the last pair
        ' and SNR the sixth. This does not matter, because each threshold block touches only its
        ' own pair.
        If colList.Contains("FilterUniqueness") = True Then
            moGeneticAlgorithm.FilterMinUniqueness = CSng(colList("FilterUniqueness"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, True, moGeneticAlgorithm.FilterMinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If
        If colList.Contains("FilterSNR") = True Then
            moGeneticAlgorithm.FilterMinSNR = CSng(colList("FilterSNR"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, True, moGeneticAlgorithm.FilterMinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If

        If colList.Contains("FilterExcursion") = True Then
            moGeneticAlgorithm.FilterMinExcursion = CSng(colList("FilterExcursion"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, True, moGeneticAlgorithm.FilterMinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If

        ' FilterWildersRisk fills the seventh pair and leaves AutomaticAdjustment as the record
        ' currently holds it.
        If colList.Contains("FilterWildersRisk") = True Then
            moGeneticAlgorithm.FilterMinWildersRisk = CSng(colList("FilterWildersRisk"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, True, moGeneticAlgorithm.FilterMinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If

        ' Both active-gene bounds are converted with CInt, so fractional counts are rounded before
        ' they reach the eleventh and twelfth pairs.
        If colList.Contains("FilterMinActiveGenes") = True Then
            moGeneticAlgorithm.FilterMinNumActiveGenes = CInt(colList("FilterMinActiveGenes"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, True, moGeneticAlgorithm.FilterMinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If
        If colList.Contains("FilterMaxActiveGenes") = True Then
            moGeneticAlgorithm.FilterMaxNumActiveGenes = CInt(colList("FilterMaxActiveGenes"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, True, moGeneticAlgorithm.FilterMaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If
        ' FilterMinBarsInTrade is converted with CSng, while FilterMaxBarsInTrade uses CInt. A
        ' fractional minimum is therefore kept as sent, and a fractional maximum is rounded.
        If colList.Contains("FilterMinBarsInTrade") = True Then
            moGeneticAlgorithm.FilterMinBarsInTrade = CSng(colList("FilterMinBarsInTrade"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, True, moGeneticAlgorithm.FilterMinBarsInTrade, EnMetric.EnableMaxBarsInTrade, EnMetric.MaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If
        If colList.Contains("FilterMaxBarsInTrade") = True Then
            moGeneticAlgorithm.FilterMaxBarsInTrade = CInt(colList("FilterMaxBarsInTrade"))
            EnMetric = New CGeneticAlgorithm.TypeGALookup(EnMetric.EnableMinAPR, EnMetric.MinAPR, EnMetric.EnableMinPPT, EnMetric.MinPPT, EnMetric.EnableMinHitRate, EnMetric.MinHitRate, EnMetric.EnableMinHits, EnMetric.MinHits, EnMetric.EnableMaxDeviation, EnMetric.MaxDeviation, EnMetric.EnableMinSNR, EnMetric.MinSNR, EnMetric.EnableMinWildersRisk, EnMetric.MinWildersRisk, EnMetric.EnableMinExcursion, EnMetric.MinExcursion, EnMetric.EnableMinBarsInTrade, EnMetric.MinBarsInTrade, True, moGeneticAlgorithm.FilterMaxBarsInTrade, EnMetric.EnableMinNumActiveGenes, EnMetric.MinNumActiveGenes, EnMetric.EnableMaxNumActiveGenes, EnMetric.MaxNumActiveGenes, EnMetric.EnableMinUniqueness, EnMetric.MinUniqueness, EnMetric.AutomaticAdjustment, EnMetric.AutomaticMetric, EnMetric.DesiredSignals)
            bSetting = True
            bSaveEmTraining = True
        End If

        ' Gene keys are the text "Gene " followed by the 1-based index, so "Gene 3" refers to
        ' mcolGenes.Item(3). The loop runs over the collection as it was on entry, because
        ' mcolGenes is not replaced until after the loop.
        For n = 1 To mcolGenes.Count
            If colList.Contains("Gene " & n) Then
                ' sSetGenes is created only when the first gene key is found. If it is still
                ' Nothing after the loop, no gene key was sent.
                If sSetGenes Is Nothing Then sSetGenes = New Collection
                ' CBool accepts Boolean values, numbers and strings such as "True"; zero converts
                ' to False and any other number to True.
                bGeneEnabled = CBool(colList("Gene " & n))
                typinp = DirectCast(mcolGenes.Item(n), TypeInput)
                ' Both disable flags are set to the inverse of the sent value, so True clears both
                ' flags and False sets both.
                typinp.bDisabledLong = Not bGeneEnabled
                typinp.bDisabledShort = Not bGeneEnabled
                ' nEnabledGenes grows by one for each keyed gene and records its index whether the
                ' gene was switched on or off. Keys for genes 2 and 5 give {2, 5} with nCount = 2.
                ReDim Preserve nEnabledGenes(nCount)
                nEnabledGenes(nCount) = n
                ' The updated gene is added in index order, so sSetGenes holds only the keyed
                ' genes, in their original relative order.
                sSetGenes.Add(typinp)
                nCount += 1
            End If
        Next
        ' mcolGenes is replaced as a whole. With five genes and only "Gene 2" and "Gene 5" sent,
        ' the collection afterwards has two items, now at indexes 1 and 2. Any later call must
        ' therefore use "Gene 1" and "Gene 2" to reach them. When no gene key arrives, mcolGenes
        ' is left as it was.
        If sSetGenes Is Nothing = False Then
            mcolGenes = sSetGenes
            bSaveEmTraining = True
        End If
        ' The settings date is stamped on every call that passes the two early exits, even when
        ' colList held no recognised key.
        mdSettingsDate = Now
    End Sub
End Class
