' Runs a trade-plan strategy block over a data series. Analyze reads the voted entry signals and
' merges any further child signals into an exclusion line through the vote object. It turns the
' entries into orders with ApplyPlan, then writes the edited signals and the orders back to the
' signal container. PlotEx later reads those stored orders and replays each finished one through
' ProcessPlan to draw it on a trade-plan plot. ApplyPlan walks the bars with a small state machine
' that turns entry bits into pending long or short orders, builds each one, and keeps only the
' orders that pass. The templates moBaseTemplate and moTemplate, the flag mbTemplateValid and the
' one-order flag mbOneOrderOnly are shared by all these paths.
Option Strict Off
Option Explicit On 

Imports System.IO
Imports CallaRo
Imports NorriVo

Imports PelviLix.modUtilityMain


Partial Public Class CBlockTradePlans
    Inherits CallaRo.CStrategyBlockBase
    Implements System.Runtime.Serialization.ISerializable

#Region "Public_Methods"
    ''' <summary>
    ''' Produces the block's vote line and order list for one periodicity and compression. When
    ''' there are several children, entry signals come from the first child; otherwise they come
    ''' from oSignals itself. The remaining children only supply the exclusion line. Every rejected
    ''' case still writes a vote line and hands the container a zero order count for this period.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CallaRo.CNSDPBase, ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                ByVal nCompression As Short, _
                                ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                ByVal bOptimize As Boolean, ByRef tSettings As CallaRo.TypeAnalyzeSettings, _
                                ByVal oSymbol As CallaRo.LandeBex, _
                                ByVal oResult As CallaRo.CVotingResultBase, _
                                ByRef oSignals As CallaRo.CVotingSignalsBase, _
                                ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)

        Dim oPeriod As New PelviLix.CPeriod(nPeriodicity, nCompression)
        Dim oVoteSignals As CVotingSignalsBase
        Dim oOTDP As COTDPBase = CType(oDP, COTDPBase)
        Dim nNumSigs As Integer
        Dim anSig() As Integer
        Dim aoOrders() As CallaRo.COrderStrategy
        Dim tInfo() As CallaRo.TypePatternSystemInfo
        Dim bError As Boolean
        Dim anExcludeSignals() As Integer
        Dim nNumExcl As Integer
        Dim anTemp() As Integer
        Dim nPlanOrders As Integer
        Dim i As Integer
        Dim nSig As Integer
        Dim j As Integer
        Dim afQuantity() As Short
        Dim afPartialClose() As Short
        Dim afExcludeQuantity() As Short
        Dim fTotalQuantity As Single
        ' Zero-length array (upper bound -1) passed to SetOrders on each early exit.
        Dim aoEmptyOrders(-1) As COrderStrategy

        Dim nStartTicks As Long

        nStartTicks = Now.Ticks

        ' Signals are read over the whole series, 0 to NumRec, before the checks below, even
        ' though ApplyPlan later only walks the requested window.
        If oSignals.NumChildSignals > 1 Then
            nNumSigs = oSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, _
                                                                  0, oDP.NumRec, anSig, tInfo, afQuantity, afPartialClose)
        Else
            nNumSigs = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, _
                                                                  0, oDP.NumRec, anSig, tInfo, afQuantity, afPartialClose)
        End If

        ' Any of these aborts the run: no bars in the data, an empty requested range, a missing or
        ' invalid template, or no voted signals.
        bError = oDP.NumRec <= 0 OrElse nNumRec <= 0
        bError = bError OrElse (moBaseTemplate Is Nothing OrElse moTemplate Is Nothing)
        bError = bError OrElse Not mbTemplateValid
        bError = bError OrElse nNumSigs <= 0

        If bError Then
            oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec)
            oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, 0, aoEmptyOrders)
            Exit Sub
        End If

        ' For option templates the option chain is loaded on demand and stored on the data object,
        ' so later runs reuse it. ApplyPlan reads OptionData for its history start date.
        If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.Options AndAlso CType(CType(oDP, COTDPBase), CNSDPBase).OptionData Is Nothing Then
            CType(CType(oDP, COTDPBase), CNSDPBase).OptionData = goGlobals.goOptionsDataManager.LoadOptionable(CType(CType(oDP, COTDPBase), CNSDPBase).Symbol, _
                                                                                             CType(CType(oDP, COTDPBase), CNSDPBase).Country, _
                                                                                             CType(CType(oDP, COTDPBase), CNSDPBase).Exchange, INITIAL_TPORDER_SIZE)
        End If
        ' A data series that cannot carry options yields no orders for an option template.
        If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.Options AndAlso Not oDP.SupportsOptions Then
            oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec)
            oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, 0, aoEmptyOrders)
            Exit Sub
        End If

        ' A spread or synthetic-future template only runs on a spread or synthetic-future symbol.
        If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.SpreadSyntheticFuture Then
            If oDP.SymbolType <> enuSymbolType.Spread AndAlso Not oDP.SymbolType = enuSymbolType.SyntheticFuture Then
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec)
                oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, 0, aoEmptyOrders)
                Exit Sub
            End If
        End If

        'Ignore child signals when going 2-leg option
        If oDP.SymbolType = enuSymbolType.Spread OrElse oDP.SymbolType = enuSymbolType.SyntheticFuture Then
            ' On spread and synthetic-future symbols the run continues only when pair-trader mode
            ' and a spread template occur together, or when neither does. The two mixed
            ' combinations end with empty orders.
            If oDP.IsPairTrader AndAlso moTemplate.Target <> ITradePlanTemplate.enuTemplateTarget.SpreadSyntheticFuture Then
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec)
                oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, 0, aoEmptyOrders)
                Exit Sub
            ElseIf (oDP.SymbolType = enuSymbolType.Spread OrElse oDP.SymbolType = enuSymbolType.SyntheticFuture) AndAlso oDP.IsPairTrader = False AndAlso moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.SpreadSyntheticFuture Then
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec)
                oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, 0, aoEmptyOrders)
                Exit Sub
            End If
        End If

        'check for child signals
        oVoteSignals = New CVotingSignals("", False, False, False, 0)
        ' Index 0 already supplied the entries, so the scan starts at 1. Children that already
        ' carry a vote are collected as they are. Children with only tracks are first run through
        ' moVote.Analyze so they get a vote line, then collected. Children with neither are
        ' skipped.
        For i = 1 To oSignals.NumChildSignals - 1
            If oSignals.ChildSignals(i).HasVote Then
                oVoteSignals.NumChildSignals += 1
                oVoteSignals.ChildSignals(oVoteSignals.NumChildSignals - 1) = oSignals.ChildSignals(i)
            ElseIf oSignals.ChildSignals(i).HasTracks Then
                moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals.ChildSignals(i), anScoreLong, anScoreShort)
                oVoteSignals.NumChildSignals += 1
                oVoteSignals.ChildSignals(oVoteSignals.NumChildSignals - 1) = oSignals.ChildSignals(i)
            End If
        Next i

        'apply vote to entry signals
        If oVoteSignals.NumChildSignals > 0 Then
            ' With two or more collected children, moVote combines them into one vote line on the
            ' temporary container; a single child's own vote line is used directly. Either way the
            ' result becomes the exclusion line passed to ApplyPlan as anExitSig.
            If oVoteSignals.NumChildSignals > 1 Then
                moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oVoteSignals, anScoreLong, anScoreShort)
                ' The exclusion quantities land in afExcludeQuantity for both quantity slots; only
                ' anExcludeSignals goes on to ApplyPlan.
                nNumExcl = oVoteSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, _
                                                          0, oDP.NumRec, anExcludeSignals, Nothing, _
                                                          afExcludeQuantity, afExcludeQuantity)
            Else
                nNumExcl = oVoteSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, _
                                                                           oPeriod.Compression, _
                                                                           0, oDP.NumRec, _
                                                                           anExcludeSignals, Nothing, _
                                                                           afExcludeQuantity, afExcludeQuantity)
            End If

            ' An empty exclusion line is passed as Nothing rather than as an array.
            If nNumExcl = 0 Then anExcludeSignals = Nothing
        End If

        'apply entry signals to order plan

        ReDim anTemp(CType(nNumSigs - 1, Integer))
        ' ApplyPlan takes the signal array by reference and clears entry bits it rejects, so it
        ' works on this copy. The edited copy, not anSig, is what SetVoteLineRange stores.
        anSig.CopyTo(anTemp, 0)
        ' The quantity and partial-close arrays fill ApplyPlan's long and short score parameters.
        ' The order range is the requested window: for example, nStartRec 200 and nNumRec 100
        ' cover bars 200 to 299.
        nPlanOrders = ApplyPlan(oDP, oOTDP, _
                                oOTDP.ArrTBO, _
                                CType(oOTDP, CNSDPBase).ArrClose, _
                                oOTDP.TradePeriodPC.NumBarsPerYear, _
                                tSettings.tCommissions, _
                                afQuantity, afPartialClose, _
                                anTemp, _
                                anExcludeSignals, _
                                nNumSigs, aoOrders, _
                                nStartRec, nStartRec + nNumRec - 1, MechanicalExits, mbOneOrderOnly, moTemplate, msUniqueID, msStrategyDisplayName, mnEntryType)

        If nPlanOrders > 0 Then
            For nSig = 0 To nPlanOrders - 1
                fTotalQuantity = 0

                If aoOrders(nSig).aoOrderTradePlan Is Nothing = False Then
                    If aoOrders(nSig).aoOrderTradePlan.Length > 1 Then
                        For j = 0 To aoOrders(nSig).aoOrderTradePlan.Length - 1
                            fTotalQuantity += aoOrders(nSig).aoOrderTradePlan(j).fQuantity
                            If j > 0 AndAlso fTotalQuantity <> 0 Then
                            End If
                        Next j
                    End If
                End If
            Next  nSig
        End If

        ' The advisor order calculation in CBlockStops runs only when the block is not an AI
        ' strategy.
        If mbAIStrategy = False Then
            CBlockStops.CalculateOrdersAdvisorV2(aoOrders, nPlanOrders, nNumSigs, afQuantity, afPartialClose)
        End If

        ' Writes back the signals with rejected entries cleared and the accepted orders, then
        ' bumps the tick count for this period.
        oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, 0, nNumSigs, anTemp, tInfo, afQuantity, afPartialClose)
        oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, nPlanOrders, aoOrders)
        oSignals.TickCount(oPeriod.Periodicity, oPeriod.Compression) += 1

    End Sub


    ''' <summary>
    ''' Base-class plotting entry; it delegates to PlotEx with no caller-held stops info.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, _
                     ByVal oDP As CallaRo.CNSDPBase, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, _
                     ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As CallaRo.LandeBex, _
                     ByVal oResult As CallaRo.CVotingResultBase, _
                     ByVal oSignals As CallaRo.CVotingSignalsBase, _
                     ByVal oPlot As CallaRo.CSystemPlotExBase, _
                     ByVal oDisplaySettings As CallaRo.INSDisplaySettings, ByRef tSettings As CallaRo.TypeAnalyzeSettings)

        Me.PlotEx(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, Nothing, tSettings)


    End Sub

    ''' <summary>
    ''' Replays stored orders to draw them. Only orders with both an entry and an exit execution,
    ''' and whose exit bar falls in the visible window, are drawn. With nStartRec 100 and nNumRec 50
    ''' that means exit bars 100 to 149.
    ''' </summary>
    Public Sub PlotEx(ByVal sUniqueID As String, ByVal sName As String, _
                     ByVal oDP As CallaRo.CNSDPBase, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, _
                     ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As CallaRo.LandeBex, _
                     ByVal oResult As CallaRo.CVotingResultBase, _
                     ByVal oSignals As CallaRo.CVotingSignalsBase, _
                     ByVal oPlot As CallaRo.CSystemPlotExBase, _
                     ByVal oDisplaySettings As CallaRo.INSDisplaySettings, _
                     ByRef oStopsPlotInfo As CallaRo.CStopsPlotInfo, _
                     ByRef tSettings As CallaRo.TypeAnalyzeSettings)

        Dim oSignal As CallaRo.CVotingSignalsBase
        Dim aoOrders() As CallaRo.COrderStrategy
        Dim oOrder As CallaRo.COrderStrategy
        Dim oOTDP As CallaRo.COTDPBase
        Dim tCommissions As CallaRo.TypeTradeCommissions
        Dim nNumSigs As Integer
        Dim anSig() As Integer
        Dim anExitSig() As Integer
        Dim anLongScore() As Short
        Dim anShortScore() As Short
        Dim oTP As CTradePlanData
        Dim sStrategyName As String
        Dim nNum As Integer
        Dim i As Integer

        ' Created before any early exit, so the caller always receives an object even when nothing
        ' is plotted.
        oStopsPlotInfo = New CallaRo.CStopsPlotInfo

        If Not mbTemplateValid Then Exit Sub

        'Only support TP plot
        If Not oPlot Is Nothing AndAlso CType(oPlot, CSystemPlotBase).PlotType <> enuPlotType.tradePlans Then
            Exit Sub
        End If

        ' The strategy file's base name is matched against child IDs to pick this block's signals.
        sStrategyName = Path.GetFileNameWithoutExtension(msStrategyPath)

        ' When several children match the name, the last match wins. When none matches, oSignal
        ' stays Nothing and the sub ends below.
        If oSignals.NumChildSignals > 1 Then
            nNum = oSignals.NumChildSignals - 1
            For i = 0 To nNum
                If oSignals.ChildSignals(i).UniqueID = sStrategyName Then
                    oSignal = oSignals.ChildSignals(i).GetSignals(sUniqueID)
                End If
            Next i
        Else
            oSignal = oSignals.GetSignals(sUniqueID)
        End If

        If oSignal Is Nothing Then Exit Sub  'no signal for selected strategy

        ' Reads the stored signals and the long and short score arrays for this period; the scores
        ' are handed to every replayed order.
        nNumSigs = CType(oSignal, CVoteLineBase).VotedSignals(nPeriodicity, nCompression, anSig, anExitSig, Nothing, anLongScore, anShortScore)
        ' Orders come from the container where Analyze stored them; if none are stored there is
        ' nothing to draw.
        CType(oSignal, CVoteLineBase).GetOrders(nPeriodicity, nCompression, aoOrders)
        If aoOrders Is Nothing Then Exit Sub

        oOTDP = CType(oDP, COTDPBase)
        tCommissions = tSettings.tCommissions
        For Each oOrder In aoOrders
            If (oOrder.nEntryExecution <> 0 AndAlso oOrder.nExitExecution <> 0) AndAlso _
                    (oOrder.nExitRec >= nStartRec And oOrder.nExitRec <= nStartRec + nNumRec - 1) Then
                oTP = New CTradePlanData
                ' The base plan is chosen by the order's direction. If it is missing, the whole
                ' plot stops, including orders not yet drawn.
                If oOrder.bLong Then
                    oTP.oBasePlan = moBaseTemplate.LongPlan
                Else
                    oTP.oBasePlan = moBaseTemplate.ShortPlan
                End If
                If oTP.oBasePlan Is Nothing Then Exit Sub

                ' Options plans that search the option space get a plan from moTradePlanMgr, built
                ' at the signal's entry bar. All other cases use the template's long or short
                ' plan.
                If oTP.oBasePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.Options AndAlso oTP.oBasePlan.OptionSearchSettings.SearchOptionSpace = True Then
                    oTP.oTradePlan = moTradePlanMgr.FindOptionPlan(moBaseTemplate, oOTDP, oOrder.nSigEntryRec, oOrder.bLong, 100, False, False)
                ElseIf oOrder.bLong Then
                    oTP.oTradePlan = moTemplate.LongPlan
                Else
                    oTP.oTradePlan = moTemplate.ShortPlan
                End If

                ' Spread templates convert the plan into a spread plan and scale it by the pair
                ' weight at the entry bar.
                If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.SpreadSyntheticFuture Then
                    moTradePlanMgr.CreateSpreadPlan(oTP.oTradePlan, False)
                    oTP.oTradePlan.ApplySpreadRatio(oDP.PairWeight2(oOrder.nSigEntryRec))
                End If

                ' Each replay starts from a quantity of one.
                oTP.oTradePlan.InitialQuantity = 1
                oTP.oStrategyOrder = New CallaRo.COrderStrategy
                oTP.colPositions = New SortedList(Of Integer, CTradePlanPosition)
                oTP.colOptionData = New SortedList(Of Integer, IOptionContract)
                oTP.oDP = oDP
                oTP.oOTDP = oOTDP
                ' The replay starts at the signal's entry bar and runs to the order's exit bar.
                oTP.nSigRec = oOrder.nSigEntryRec
                oTP.nStartRec = oOrder.nSigEntryRec
                oTP.nRec = oTP.nStartRec
                oTP.nEndRec = oOrder.nExitRec
                oTP.anLongScore = anLongScore
                oTP.anShortScore = anShortScore
                oTP.tCommissions = tCommissions
                oTP.nNumBarsPerYear = oOTDP.TradePeriodPC.NumBarsPerYear
                oTP.sStrategyName = sStrategyName
                oTP.sUniqueID = sUniqueID
                oTP.nUnderlyerLegID = oTP.oTradePlan.UnderlyerLegID
                ' ReDim with upper bound 10 gives the strategy order room for eleven trade-plan
                ' entries.
                ReDim oTP.oStrategyOrder.aoOrderTradePlan(10)

                ProcessPlan(oTP, True, oPlot, oStopsPlotInfo, oDisplaySettings)
                ' ResetPlan runs after each replay against the base plan, before the next order
                ' takes a plan from the same template.
                ResetPlan(oTP.oTradePlan, oTP.oBasePlan)
                oTP = Nothing
            End If
        Next oOrder

    End Sub


    Public Overrides Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByVal oResult As CallaRo.CVotingResultBase, ByRef tSettings As CallaRo.TypeAnalyzeSettings, ByVal oStopInfo As CallaRo.CStopInfoBase)
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CallaRo.CNSDPBase, ByVal oResult As CallaRo.CVotingResultBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As CallaRo.TypeAnalyzeSettings, ByVal sName As String, ByVal nType As CallaRo.enuTrackType)
    End Sub

    ''' <summary>
    ''' Button 1 with shift 0 opens the assistant dialog; button 1 with shift 1 goes to DoVoteProbe.
    ''' Other combinations do nothing.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CallaRo.CNSDPBase, ByVal oResult As CallaRo.CVotingResultBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByRef tSettings As CallaRo.TypeAnalyzeSettings, ByVal oSymbol As CallaRo.LandeBex, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        If nButton = 1 And nShift = 0 Then
            DoAssistant(oDP, oResult)
        ElseIf nButton = 1 And nShift = 1 Then
            DoVoteProbe(oDP, oSignals, lRec)
        End If
    End Sub


#End Region   'Public_Methods

    ''' <summary>
    ''' Returns False as soon as any condition in the base template's long or short steps uses a
    ''' next-pivot-point stop, and True otherwise, including when no base template is set. The
    ''' result is passed to ApplyPlan as bMechanicalExits.
    ''' </summary>
    Public Overrides Function MechanicalExits() As Boolean

        Dim oStep As CallaRo.ITradeStep
        Dim oCondition As ITradeCondition

        If Not moBaseTemplate Is Nothing Then
            For Each oStep In moBaseTemplate.LongPlan.Steps
                For Each oCondition In oStep.Conditions
                    If Not oCondition.Stop Is Nothing AndAlso TypeOf oCondition.Stop Is CStops_NextPivotPoint Then
                        Return False
                    End If
                Next oCondition
            Next oStep
            For Each oStep In moBaseTemplate.ShortPlan.Steps
                For Each oCondition In oStep.Conditions
                    If Not oCondition.Stop Is Nothing AndAlso TypeOf oCondition.Stop Is CStops_NextPivotPoint Then
                        Return False
                    End If
                Next oCondition
            Next oStep
        End If

        Return True

    End Function

    ''' <summary>
    ''' Shared, so callers can get the block name without an instance.
    ''' </summary>
    Friend Shared Function BlockName() As String
        Return BLOCK_NAME
    End Function

    ''' <summary>
    ''' When set, the ApplyPlan call in Analyze stops after the first accepted order.
    ''' </summary>
    Public Property OneOrderOnly() As Boolean
        Get
            Return mbOneOrderOnly
        End Get
        Set(ByVal value As Boolean)
            mbOneOrderOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the entry type as its integer value, along with the settings date and a fixed
    ''' strategy version string.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As PelviLix.CIni)
        oIni.SaveData("TradePlanExecution", "EnterTrades", CInt(mnEntryType))
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        oIni.SaveData("General", "StrategyVersion", "2018 PR2S2")
    End Sub

    ''' <summary>
    ''' moBaseTemplate supplies the base long and short plans used by MechanicalExits, PlotEx and
    ''' the template check in Analyze.
    ''' </summary>
    Friend Property BaseTemplate() As CallaRo.ITradePlanTemplate
        Get
            Return moBaseTemplate
        End Get
        Set(ByVal value As CallaRo.ITradePlanTemplate)
            moBaseTemplate = value
        End Set
    End Property

    ''' <summary>
    ''' Opens the assistant modally for this block's unique ID and disposes the form once it closes.
    ''' </summary>
    Public Sub DoAssistant(ByVal oDP As CallaRo.CNSDPBase, ByVal oResult As CallaRo.CVotingResultBase)
        Dim frmAssistant As FrmSystemAssistant
        Dim sUniqueID As String

        sUniqueID = msUniqueID
        frmAssistant = New FrmSystemAssistant("Assistant for " & msUniqueID, Nothing, sUniqueID, "", "", "", "", False, enuSystemClass.Strategy)
        frmAssistant.ShowDialog()
        frmAssistant.Dispose()
    End Sub

    Public Sub DoVoteProbe(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByVal nRec As Integer)
    End Sub

#Region " Private Methods "


    ''' <summary>
    ''' Builds the plan from nRec to the last bar with no scores and no exit line. An nNumSig of 1
    ''' gives aoOrders room for one order, which matches the one-order-only flag passed here.
    ''' </summary>
    Friend Sub GetStops(ByVal oDP As CallaRo.CNSDPBase, ByVal anSig() As Integer, ByVal nRec As Integer, _
                        ByVal oSymbol As CallaRo.LandeBex, ByVal tSettings As CallaRo.TypeAnalyzeSettings, _
                        ByVal sUniqueID As String, ByVal sStrategyName As String, _
                        ByVal nEntryType As CallaRo.ITradePlan.enuEntryType, ByRef aoOrders() As CallaRo.COrderStrategy)

        ' Empty data leaves aoOrders untouched.
        If oDP.NumRec = 0 Then Exit Sub

        Dim oOTDP As COTDPBase = CType(oDP, COTDPBase)

        ApplyPlan(oDP, oOTDP, oOTDP.ArrTBO, CType(oOTDP, CNSDPBase).ArrClose, oOTDP.TradePeriodPC.NumBarsPerYear, _
                  tSettings.tCommissions, Nothing, Nothing, anSig, Nothing, 1, aoOrders, _
                  nRec, oDP.NumRec - 1, MechanicalExits, True, moTemplate, sUniqueID, sStrategyName, nEntryType)

    End Sub

    ''' <summary>
    ''' Short overload that always uses one-order-only mode with the block's own template, unique
    ''' ID, display name and entry type.
    ''' </summary>
    Friend Function ApplyPlan(ByVal oDP As CallaRo.CNSDPBase, ByVal oOTDP As CallaRo.COTDPBase, _
                              ByVal anTBO() As Integer, ByVal afClose() As Single, _
                              ByVal nNumBarsPerYear As Integer, ByVal tCommissions As CallaRo.TypeTradeCommissions, _
                              ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                              ByRef anSig() As Integer, ByVal anExitSig() As Integer, ByVal nNumSig As Integer, _
                              ByRef aoOrders() As CallaRo.COrderStrategy, _
                              ByVal nBeg As Integer, ByVal nEnd As Integer, ByVal bMechanicalExits As Boolean) As Integer

        Return ApplyPlan(oDP, oOTDP, anTBO, afClose, nNumBarsPerYear, tCommissions, anLongScore, anShortScore, anSig, anExitSig, nNumSig, aoOrders, nBeg, nEnd, bMechanicalExits, True, moTemplate, msUniqueID, msStrategyDisplayName, mnEntryType)

    End Function

    ''' <summary>
    ''' Turns entry bits in anSig into orders between nBeg and nEnd. aoOrders gets nNumSig slots, is
    ''' filled in order, and is trimmed to the accepted count, which is returned. Bit 1 of a bar
    ''' marks a long entry and bit 2 a short entry; rejected bits are cleared in the caller's array.
    ''' </summary>
    Friend Function ApplyPlan(ByVal oDP As CallaRo.CNSDPBase, ByVal oOTDP As CallaRo.COTDPBase, _
                              ByVal anTBO() As Integer, ByVal afClose() As Single, _
                              ByVal nNumBarsPerYear As Integer, ByVal tCommissions As CallaRo.TypeTradeCommissions, _
                              ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                              ByRef anSig() As Integer, ByVal anExitSig() As Integer, ByVal nNumSig As Integer, _
                              ByRef aoOrders() As CallaRo.COrderStrategy, _
                              ByVal nBeg As Integer, ByVal nEnd As Integer, ByVal bMechanicalExits As Boolean, _
                              ByVal bOneOrderOnly As Boolean, ByVal oTemplate As CallaRo.ITradePlanTemplate, _
                              ByVal sUniqueID As String, ByVal sStrategyName As String, _
                              ByVal nEntryType As CallaRo.ITradePlan.enuEntryType) As Integer

        Dim nState As enuSignalState
        Dim oBaseDP As CallaRo.CNSDPBase
        Dim nRec As Integer
        Dim nNumOrders As Integer = 0
        ' Capacity is nNumSig orders; a slot only counts once its order is accepted.
        ReDim aoOrders(nNumSig - 1)
        ' Per-order quantity and partial-close values, filled by the single-order ApplyPlan and
        ' passed on to CalculateTradePlanOrders.
        Dim afQuantity(nNumSig - 1) As Single
        Dim afPartialClose(nNumSig - 1) As Single
        Dim bValid As Boolean

        ' For option templates, bars dated before the option history start lose their signals and
        ' nBeg moves past them; the scan stops at the first bar inside the history. If bars 0 to
        ' 29 are dated before the start and nBeg is 0, those bars are cleared and nBeg becomes 30.
        If oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.Options Then
            For nRec = nBeg To nEnd
                If oDP.Date(nRec) < oDP.OptionData.HistoryStartDate Then
                    anSig(nRec) = 0
                    nBeg = nRec + 1
                Else
                    Exit For
                End If
            Next nRec
        End If

        ' A calculated period is built from a base series, so bars dated before the base series'
        ' first bar are cleared the same way.
        If oDP.Period.Calculated Then
            oBaseDP = oDP.GetDP(enuDPConfirmation.None, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
            If Not oBaseDP Is Nothing AndAlso oBaseDP.NumRec > 0 Then
                For nRec = nBeg To nEnd
                    If oDP.Date(nRec) < oBaseDP.Date(0) Then
                        anSig(nRec) = 0
                        nBeg = nRec + 1
                    Else
                        Exit For
                    End If
                Next nRec
            End If
        End If

        ' Each entry takes two passes over the same bar. The None state detects the entry and
        ' steps nRec back by one, and the next iteration handles that bar in the pending state.
        ' For a long bit at bar 40, nRec becomes 39, Next returns it to 40, and PendingLong builds
        ' the order there.
        For nRec = nBeg To nEnd
            Select Case nState
                Case enuSignalState.None
                    ' The long bit is tested first, so a bar with both bits set is treated as a
                    ' long entry. If that long entry is rejected, the short bit on the bar is not
                    ' examined in this pass.
                    If (anSig(nRec) And 1) <> 0 Then
                        If IsValidEntry(True, anSig(nRec), nEntryType) Then
                            nState = enuSignalState.PendingLong
                            nRec -= 1
                            aoOrders(nNumOrders) = New CallaRo.COrderStrategy
                        Else
                            ' Rejected entry bits are removed from the caller's array, so the
                            ' stored vote line no longer shows them.
                            anSig(nRec) = anSig(nRec) And Not 1
                        End If
                    ElseIf (anSig(nRec) And 2) <> 0 Then
                        If IsValidEntry(False, anSig(nRec), nEntryType) Then
                            nState = enuSignalState.PendingShort
                            nRec -= 1
                            aoOrders(nNumOrders) = New CallaRo.COrderStrategy
                        Else
                            anSig(nRec) = anSig(nRec) And Not 2
                        End If
                    End If

                Case enuSignalState.PendingLong
                    ' The single-order overload builds the order in the current slot and fills its
                    ' quantity and partial close. When it reports failure, the slot is left for
                    ' the next entry to overwrite.
                    If ApplyPlan(True, oDP, oOTDP, anTBO, anLongScore, anShortScore, anSig, nRec, nEnd, nRec, sStrategyName, tCommissions, aoOrders(nNumOrders), nNumBarsPerYear, bMechanicalExits, oTemplate, sUniqueID, afQuantity(nNumOrders), afPartialClose(nNumOrders)) Then
                        bValid = True
                        ' On calculated periods, an order with more than one trade-plan entry and
                        ' a nonzero entry value is dropped in two cases: when its first entry is
                        ' dated after its last, or when it does not start strictly after the
                        ' previous order's last entry. This keeps such orders in time order
                        ' without overlap.
                        If oDP.Period.Calculated AndAlso nNumOrders >= 0 AndAlso Not aoOrders(nNumOrders).aoOrderTradePlan Is Nothing AndAlso aoOrders(nNumOrders).aoOrderTradePlan.Length > 1 AndAlso aoOrders(nNumOrders).fEntryValue <> 0 Then
                            If aoOrders(nNumOrders).aoOrderTradePlan(0).dDate > aoOrders(nNumOrders).aoOrderTradePlan(aoOrders(nNumOrders).aoOrderTradePlan.Length - 1).dDate Then
                                bValid = False
                            ElseIf nNumOrders > 0 AndAlso Not aoOrders(nNumOrders - 1).aoOrderTradePlan Is Nothing AndAlso aoOrders(nNumOrders - 1).aoOrderTradePlan.Length > 1 Then
                                If Not (aoOrders(nNumOrders).aoOrderTradePlan(0).dDate > aoOrders(nNumOrders - 1).aoOrderTradePlan(aoOrders(nNumOrders - 1).aoOrderTradePlan.Length - 1).dDate) Then
                                    bValid = False
                                End If
                            End If
                        End If
                        ' Only an accepted order advances the count; in one-order-only mode the
                        ' scan ends right after it.
                        If bValid Then
                            nNumOrders += 1
                            If bOneOrderOnly Then Exit For
                        End If
                    End If
                    ' The state returns to None whether or not the order was accepted.
                    nState = enuSignalState.None

                Case enuSignalState.PendingShort
                    ' Short entries follow the same steps as long entries, with the direction flag
                    ' set to False.
                    If ApplyPlan(False, oDP, oOTDP, anTBO, anLongScore, anShortScore, anSig, nRec, nEnd, nRec, sStrategyName, tCommissions, aoOrders(nNumOrders), nNumBarsPerYear, bMechanicalExits, oTemplate, sUniqueID, afQuantity(nNumOrders), afPartialClose(nNumOrders)) Then
                        bValid = True
                        If oDP.Period.Calculated AndAlso nNumOrders >= 0 AndAlso Not aoOrders(nNumOrders).aoOrderTradePlan Is Nothing AndAlso aoOrders(nNumOrders).aoOrderTradePlan.Length > 1 AndAlso aoOrders(nNumOrders).fEntryValue <> 0 Then
                            If aoOrders(nNumOrders).aoOrderTradePlan(0).dDate > aoOrders(nNumOrders).aoOrderTradePlan(aoOrders(nNumOrders).aoOrderTradePlan.Length - 1).dDate Then
                                bValid = False
                            ElseIf nNumOrders > 0 AndAlso Not aoOrders(nNumOrders - 1).aoOrderTradePlan Is Nothing AndAlso aoOrders(nNumOrders - 1).aoOrderTradePlan.Length > 1 Then
                                If Not (aoOrders(nNumOrders).aoOrderTradePlan(0).dDate > aoOrders(nNumOrders - 1).aoOrderTradePlan(aoOrders(nNumOrders - 1).aoOrderTradePlan.Length - 1).dDate) Then
                                    bValid = False
                                End If
                            End If
                        End If
                        If bValid Then
                            nNumOrders += 1
                            If bOneOrderOnly Then Exit For
                        End If
                    End If
                    nState = enuSignalState.None
            End Select
        Next nRec

        ' Trims the arrays to the accepted count; with no accepted order, the upper bound of -1
        ' leaves them empty.
        If nNumOrders <> nNumSig Then
            ReDim Preserve aoOrders(nNumOrders - 1)
            ReDim Preserve afQuantity(nNumOrders - 1)
            ReDim Preserve afPartialClose(nNumOrders - 1)
        End If

        ' Final order values are calculated only when at least one order was accepted.
        If nNumOrders > 0 Then CalculateTradePlanOrders(oDP, anTBO, nNumBarsPerYear, oDP.ProfitData, aoOrders, afQuantity, afPartialClose, nNumOrders)

        Return nNumOrders

    End Function


#End Region   'Private_Methods

End Class
