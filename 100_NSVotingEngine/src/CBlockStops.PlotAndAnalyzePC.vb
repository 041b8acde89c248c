' Draws the block's stops on a chart, hands the currently active stops to a caller, and answers
' the engine's questions and script-change notifications for a stop block. It also runs the
' per-period analysis that turns voted signals into orders and scores those orders with an
' INI-driven advisor. Enabled stops live in mcolStops, keyed by stop name. Plot, GetCurrentStops
' and AnalyzePC each walk mcolStops the same way. Each call first loads optimization results at
' most once, then gives every enabled stop either its default parameters or its optimized ones
' before the stop is used. The vote line and orders that AnalyzePC writes into oSignals are what
' Plot and GetCurrentStops later read back through VotedSignals and GetOrders.
Option Explicit On
Option Strict On
Imports System.Drawing
Imports CallaRo
Imports PelviLix
Imports PelviLix.CIni
Imports NorriVo


Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements IDisposable
    Implements Runtime.Serialization.ISerializable

#Region " Objects "

#End Region

#Region " Interface Implementation "
    ''' <summary>
    ''' Plots each enabled stop against the signals that fall in the visible window
    ''' nStartRec..nStartRec+nNumRec-1, and does nothing unless the plot's type is enum value 4. The
    ''' stop objects are reconfigured in place here, so their parameters and line styles stay set
    ''' after the call.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        If oPlot.PlotType <> CType(4, enuPlotType) Then Exit Sub
        Dim oStopInfo As TypeStopInfo
        Dim oSignalsTmp As CVotingSignalsBase = oSignals
        Dim nPer As enuPeriodicity = nPeriodicity
        Dim nComp As Short = nCompression
        Dim oSignalsEx As CSignalsExBase
        Dim ptrArr() As CallaRo.COrderStrategy = Nothing
        Dim nNumOrders As Integer
        Dim nSigNum As Integer
        Dim lRec As Integer
        Dim eSig As enuSignals
        Dim afParam() As Single
        Dim colOptResults As SortedList = Nothing

        Dim nSigCount As Integer
        Dim oOrder As COrderStrategy

        Dim oSignalsArr() As Integer = Nothing
        Dim oRecordsArr() As Integer = Nothing
        Dim pnLongSig() As Short = Nothing
        Dim pnShortSig() As Short = Nothing

        ' Get the signals for the needed periodicity
        Dim tPatternSystems() As TypePatternSystemInfo = Nothing
        ' At this point nSigNum holds the count of voted signals. Later it is reused to hold each
        ' signal's value, so the fallback for lEnd further down must run before the loop
        ' overwrites it.
        nSigNum = oSignalsTmp.VotedSignals(nPer, nComp, oSignalsArr, oRecordsArr, tPatternSystems, pnLongSig, pnShortSig)
        If nSigNum = 0 Then Exit Sub

        oSignalsEx = New CSignals
        ' Extract all orders that exists.
        nNumOrders = oSignals.GetOrders(nPeriodicity, nCompression, ptrArr)
        If nNumOrders = 0 Then Exit Sub

        ' The two binary searches map the record window onto positions in oRecordsArr. If the
        ' start record is not found, the scan begins at the first signal. If the end record is not
        ' found, the scan runs to the last signal.
        Dim lPos As Integer = modSignals.BinarySearchShort(oRecordsArr, nStartRec, 0, oRecordsArr.Length - 1, False)
        If lPos < 0 Then lPos = 0
        Dim lEnd As Integer = modSignals.BinarySearchShort(oRecordsArr, nStartRec + nNumRec - 1, 0, oRecordsArr.Length - 1, False)
        If lEnd < 0 Then lEnd = nSigNum - 1
        Dim xx As Integer
        For nSigCount = lPos To lEnd
            nSigNum = CInt(oSignalsArr.GetValue(nSigCount))
            lRec = CInt(oRecordsArr.GetValue(nSigCount))
            ' A signal becomes an entry only when the 1048576 bit is clear, OrderSignal maps it to
            ' a nonzero signal, and an order exists at that record. The entry is added at that
            ' order's entry value. Masks are tested independently, so one record can add both an
            ' entry and the separate enum-4 signal below.
            If (nSigNum And 1048576) = 0 Then
                eSig = modSignals.OrderSignal(nSigNum)
                If eSig <> 0 Then
                    oOrder = FindOrder(ptrArr, lRec)
                    If Not oOrder Is Nothing Then
                        oSignalsEx.AddSignal(eSig, oOrder.fEntryValue, lRec)
                        xx += 1
                    End If
                End If
            End If
            If (nSigNum And 496) <> 0 Then
                oSignalsEx.AddSignal(CType(4, enuSignals), lRec)
            End If
        Next

        ' Returns early when no signal in the window produced anything to plot, so stops are never
        ' drawn on an empty signal set.
        If oSignalsEx.NumberOfSignals = 0 Then Exit Sub

        ' See if we need to optimize
        For Each oStopInfo In mcolStops.Values
            If oStopInfo.bEnabled And oStopInfo.bOptimize Then
                Dim dParamDate As Date
                dParamDate = goProfile.CalculateBTEndDate(oDP.TradePeriod(goProfile.MinPeriodicity, goProfile.MinCompression), oDP.[Date](oSignalsEx.ArrRecordNumbers(0)), tSettings.nUpdatePeriodicity, tSettings.nUpdateCompression, 0)
                CStrategyBlockUtils.LoadResults(oResult, oDP.Periodicity, oDP.Compression, dParamDate, "Stops", tSettings, colOptResults)
                Exit For
            End If
        Next

        For Each oStopInfo In mcolStops.Values
            If oStopInfo.bEnabled Then

                ' Parameters start from the stop's defaults. They are overridden only when the
                ' stop is optimizing and the loaded results contain an entry under the stop's
                ' name.
                If oStopInfo.oStop.NumParameters > 0 Then
                    afParam = oStopInfo.afDefParam
                    If oStopInfo.bOptimize Then
                        If colOptResults.Contains(oStopInfo.oStop.Name) Then afParam = CType(colOptResults(oStopInfo.oStop.Name), Single())
                    End If

                    SetStopParams(oStopInfo.oStop, afParam)
                End If

                ' Line colour, style and width come from the display settings section
                ' "Stop_<name>_0", one key per line index. Colours round-trip through Win32
                ' integers so the stop's own default colour can serve as the fallback. Width falls
                ' back to 1.
                For lIdx As Integer = 0 To oStopInfo.oStop.NumLines - 1
                    oStopInfo.oStop.LineColor(lIdx) = ColorTranslator.FromWin32(oDisplaySettings.LineColor("Stop_" & oStopInfo.oStop.Name & "_0", "LineColor_" & CStr(lIdx), ColorTranslator.ToWin32(oStopInfo.oStop.LineColorDefault(lIdx))))
                    oStopInfo.oStop.LineStyle(lIdx) = oDisplaySettings.LineStyle("Stop_" & oStopInfo.oStop.Name & "_0", "LineStyle_" & CStr(lIdx), oStopInfo.oStop.LineStyleDefault(lIdx))
                    oStopInfo.oStop.LineWidth(lIdx) = oDisplaySettings.LineWidth("Stop_" & oStopInfo.oStop.Name & "_0", "LineWidth_" & CStr(lIdx), 1)
                Next
                ' The same oPlot is renamed for every stop, e.g. "Name(params)", just before that
                ' stop draws into it.
                oPlot.Name = oStopInfo.oStop.Name & "(" & Parameters2String(oStopInfo.oStop) & ")"
                oStopInfo.oStop.Plot(oDP, oSignalsEx, goIndiLib, oPlot, pnLongSig, pnShortSig)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds every enabled, parameterised stop to oStopInfo, but only when the strategy's last order
    ''' has its exit record on the final bar of oDP. A strategy with no signals copy or no orders
    ''' returns without adding anything.
    ''' </summary>
    Public Overrides Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
        Dim oOrder As COrderStrategy
        Dim nNumOrders As Integer
        Dim oStopInfo1 As TypeStopInfo
        Dim oSignalsCopy As CVotingSignalsBase
        Dim ptrArr() As COrderStrategy = Nothing
        Dim colOptSettings As SortedList = Nothing
        Dim afParam() As Single

        oSignalsCopy = oSignals.GetSignals(sUniqueId)
        If oSignalsCopy Is Nothing Then Exit Sub
        nNumOrders = oSignalsCopy.GetOrders(oDP.Periodicity, oDP.Compression, ptrArr)
        If nNumOrders <= 0 Then Exit Sub

        ' Only the last order is checked, so earlier orders never decide whether stops are
        ' reported.
        oOrder = ptrArr(ptrArr.Length - 1)

        If oOrder.nExitRec <> oDP.NumRec - 1 Then
            Exit Sub
        End If

        For Each oStopInfo1 In mcolStops.Values
            If oStopInfo1.bEnabled And oStopInfo1.bOptimize Then
                ' Optimized parameters are looked up at tSettings.dBTEndDate, not at a
                ' signal-derived date as in Plot. As in Plot, the load happens once and is shared
                ' by all stops.
                CStrategyBlockUtils.LoadResults(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Stops", tSettings, colOptSettings)
                Exit For
            End If
        Next

        For Each oStopInfo1 In mcolStops.Values
            If oStopInfo1.bEnabled Then
                If oStopInfo1.oStop.NumParameters > 0 Then
                    afParam = oStopInfo1.afDefParam

                    If oStopInfo1.bOptimize Then
                        If colOptSettings.Contains(oStopInfo1.oStop.Name) Then afParam = CType(colOptSettings(oStopInfo1.oStop.Name), Single())
                    End If

                    SetStopParams(oStopInfo1.oStop, afParam)
                End If
                oStopInfo.AddStop(oStopInfo1.oStop)
            End If
        Next

    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

    End Sub

    ''' <summary>
    ''' Only button 1 reacts. With no shift it opens the assistant; with shift value 1 it probes the
    ''' vote at lRec. Every other combination is ignored.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        If nButton = 1 And nShift = 0 Then
            DoAssistant(oDP, oResult, tSettings)
        ElseIf nButton = 1 And nShift = 1 Then
            DoVoteProbe(oDP, oSignals, lRec)
        End If
    End Sub
#End Region

#Region " Properties "

    ''' <summary>
    ''' Returns False when there is no stops table, when exit execution is market reversal, or when
    ''' any enabled, non-deleted stop row resolves to a CStops_NextPivotPoint. Otherwise it returns
    ''' True. This mirrors AddStop, which clears mbMechanicalExits for the same stop type.
    ''' </summary>
    Public Overrides Function MechanicalExits() As Boolean

        MechanicalExits = False
        If mdtStops Is Nothing Then Exit Function

        If mtExitExecution.mnExecution = CBlockStops.enumExitExecution.enuMarketReversal Then Exit Function

        Dim oStopRow As System.Data.DataRow
        Dim sStopName As String
        Dim oStop As CStopBase

        For Each oStopRow In mdtStops.Rows
            ' Deleted rows are skipped through the empty Then branch, because reading fields of a
            ' deleted DataRow raises an exception.
            If oStopRow.RowState = DataRowState.Deleted Then
            Else
                If CBool(oStopRow("Enabled")) Then
                    sStopName = CStr(oStopRow("Stop"))
                    oStop = CType(gcolAllStopObjects(sStopName), CStopBase)
                    If TypeOf oStop Is CStops_NextPivotPoint Then
                        Exit Function
                    End If
                End If
            End If
        Next

        MechanicalExits = True
    End Function

    ''' <summary>
    ''' Returns False as soon as an enabled stop row marked for optimization has a non-deleted
    ''' parameter row, matched by exact stop name, that is itself marked Optimize. Note that a
    ''' missing stops table also yields False, not True.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
        Dim sStopName As String

        NoOptimization = False
        If mdtStops Is Nothing Then Exit Function

        Dim oStopRow As System.Data.DataRow
        Dim oParamRow As System.Data.DataRow

        For Each oStopRow In mdtStops.Rows
            If oStopRow.RowState = DataRowState.Deleted Then
            Else
                If CBool(oStopRow("Enabled")) Then
                    If CBool(oStopRow("Optimize")) Then
                        sStopName = CStr(oStopRow("Stop"))
                        For Each oParamRow In mdtParameters.Rows
                            If oParamRow.RowState <> DataRowState.Deleted AndAlso String.Compare(sStopName, oParamRow("Stop").ToString) = 0 Then
                                If CBool(oParamRow("Optimize")) Then Exit Function
                            End If
                        Next
                    End If
                End If
            End If
        Next

        NoOptimization = True
    End Function

    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Return [Name]()
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Return CType(1, enumNotifyPriority)
        End Get
    End Property

    ''' <summary>
    ''' Only script type 3 triggers a reload. Reloading needs msStrategyPath, and the cached stops
    ''' are reset afterwards so they are rebuilt from the reloaded settings.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
        If nType <> CType(3, enumVBAScriptType) Then Exit Sub

        If msStrategyPath Is Nothing Then Exit Sub

        LoadSettings(msStrategyPath, "", "", msStrategyPassWord)
        ResetCachedStops()
    End Sub

    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)

        If msStrategyPath Is Nothing Then Exit Sub

        Dim bReloadSettings As Boolean
        Dim lPos As Integer

        ' One matching type-3 entry is enough. The scan stops there, so settings reload once no
        ' matter how many scripts changed.
        For lPos = 0 To anType.Length - 1
            If CInt(anType.GetValue(lPos)) = 3 Then
                bReloadSettings = True
                Exit For
            End If
        Next

        If bReloadSettings Then
            LoadSettings(msStrategyPath, "", "", msStrategyPassWord)
            ResetCachedStops()
        End If
    End Sub

    Public Overrides Sub VBAScriptChangedFinalCall()

    End Sub

    ''' <summary>
    ''' Turning caching off clears the cache immediately, so exits computed earlier cannot be reused
    ''' later.
    ''' </summary>
    Public Property CacheExits() As Boolean
        Get
            Return mbCacheExits
        End Get
        Set(ByVal Value As Boolean)
            mbCacheExits = Value
            If Not mbCacheExits Then
                ResetCache()
            End If
        End Set
    End Property

    Public Property UseEntries() As Boolean
        Get
            Return mbUseEntries
        End Get
        Set(ByVal Value As Boolean)
            mbUseEntries = Value
        End Set
    End Property

    Friend Property ReversingSignals() As Boolean
        Get
            Return mbReversingSignals
        End Get

        Set(ByVal Value As Boolean)
            mbReversingSignals = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Takes ownership of oStop. When a stop with the same name is already registered, the passed
    ''' object is disposed and the caller must not use it again.
    ''' </summary>
    Friend Sub AddStop(ByVal oStop As CStopBase)
        If mcolStops.Contains(oStop.Name) = True Then
            oStop.Dispose()
            Exit Sub
        End If

        If TypeOf oStop Is CStops_NextPivotPoint Then
            mbMechanicalExits = False
        End If

        Dim oStopInfo As New TypeStopInfo(oStop)
        oStopInfo.bEnabled = True
        oStopInfo.bOptimize = False

        Dim lPos As Integer
        Dim nParamNum As Integer = oStopInfo.oStop.NumParameters

        ' Every per-parameter array has length NumParameters. With zero parameters, ReDim (0 To
        ' -1) leaves the arrays empty and the loop is skipped.
        ReDim oStopInfo.abOptimize(0 To nParamNum - 1)
        ReDim oStopInfo.afDefParam(0 To nParamNum - 1)
        ReDim oStopInfo.afOptParam(0 To nParamNum - 1)
        ReDim oStopInfo.afMinParam(0 To nParamNum - 1)
        ReDim oStopInfo.afMaxParam(0 To nParamNum - 1)
        ReDim oStopInfo.afIncParam(0 To nParamNum - 1)
        For lPos = 0 To nParamNum - 1
            oStopInfo.abOptimize(lPos) = False
            ' Parameters of types 3 and 6 keep zero in every array. Other parameters get default,
            ' min and max all equal to the current value with step 1, so a parameter spans a
            ' single value until it is edited.
            If oStop.ParameterType(lPos) <> CType(3, enuParamType) And oStop.ParameterType(lPos) <> CType(6, enuParamType) Then
                oStopInfo.afDefParam(lPos) = oStop.ParameterValue(lPos)
                oStopInfo.afMinParam(lPos) = oStop.ParameterValue(lPos)
                oStopInfo.afMaxParam(lPos) = oStop.ParameterValue(lPos)
                oStopInfo.afIncParam(lPos) = 1
            End If
        Next
        mcolStops.Add(oStop.Name, oStopInfo)
    End Sub

    ''' <summary>
    ''' Unknown names and names already registered are silently ignored. Otherwise the stop is
    ''' created from the full name stored in gcolAllStops and passed to the object overload.
    ''' </summary>
    Friend Sub AddStop(ByVal sStopName As String)
        If mcolStops.Contains(sStopName) Then
            Exit Sub
        End If

        If Not gcolAllStops.Contains(sStopName) Then Exit Sub

        Dim sStopFullName As String
        Dim oStop As CStopBase

        sStopFullName = CStr(gcolAllStops.Item(sStopName))
        oStop = CType(CVotingEngineLib.CreateStopObject(sStopFullName), CStopBase)
        AddStop(oStop)
    End Sub

    ''' <summary>
    ''' Produces the vote line and orders for one period. The steps run in order: collect voted
    ''' signals, build the vote signals from child strategies, prepare stops and entry and re-entry
    ''' execution (optimizing if needed), apply stops to get orders, optionally score them, and then
    ''' write everything back to oSignals.
    ''' </summary>
    Private Sub AnalyzePC(ByVal oPeriod As CPeriod, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oProfitData As IProfitData, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSignals As CVotingSignalsBase)
        ' When exit caching is on, the cached stops belong to one symbol, so they are reset
        ' whenever the data's symbol differs from msLastSymbol.
        If mbCacheExits AndAlso String.Compare(oDP.Symbol, msLastSymbol) <> 0 Then
            ResetCachedStops()
            msLastSymbol = oDP.Symbol
        End If

        If oDP.NumRec = 0 Or nNumRec <= 0 Then Exit Sub

        Dim bNeedOptimize As Boolean
        Dim oVoteSignals As CVotingSignalsBase
        Dim nNumVoteSig As Integer
        Dim anVoteSignals() As Integer = Nothing
        Dim anVoteScores() As Short = Nothing
        Dim bOptimized As Boolean
        Dim anSignals() As Integer = Nothing
        Dim anLongScore() As Short = Nothing
        Dim anShortScore() As Short = Nothing
        Dim anSignalsCopy() As Integer
        Dim nNumSig As Integer
        Dim aoOrders() As COrderStrategy = Nothing
        Dim nNumOrders As Integer
        Dim nOptStartRec As Integer
        Dim nOptEndRec As Integer
        Dim nTestStartRec As Integer
        Dim nTestEndRec As Integer
        Dim lChild As Integer
        Dim oOTDP As COTDPBase
        Dim bNoVote As Boolean

        ' With more than one child, the entry signals come from child 0 and the remaining children
        ' act as voters. Otherwise the block's own voted signals are used.
        If oSignals.NumChildSignals > 1 Then
            nNumSig = oSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anSignals, Nothing, anLongScore, anShortScore)
        Else
            nNumSig = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anSignals, Nothing, anLongScore, anShortScore)
        End If

        If Not nNumSig > 0 Then Exit Sub

        oVoteSignals = New CVotingSignals("", False, False, False, 0)

        ' Children that already have a vote are added as they are. Children with only tracks are
        ' analyzed first so they produce a vote, then added. Children with neither are left out.
        For lChild = 1 To oSignals.NumChildSignals - 1
            If oSignals.ChildSignals(lChild).HasVote Then
                oVoteSignals.NumChildSignals += 1
                oVoteSignals.ChildSignals(oVoteSignals.NumChildSignals - 1) = oSignals.ChildSignals(lChild)
            ElseIf oSignals.ChildSignals(lChild).HasTracks Then
                moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals.ChildSignals(lChild), Nothing, Nothing)
                oVoteSignals.NumChildSignals += 1
                oVoteSignals.ChildSignals(oVoteSignals.NumChildSignals - 1) = oSignals.ChildSignals(lChild)
            End If
        Next

        ' Several voters are combined by analyzing them together, while a single voter's signals
        ' are read directly. The same anVoteScores array receives both long and short scores.
        If oVoteSignals.NumChildSignals > 0 Then
            If oVoteSignals.NumChildSignals > 1 Then
                moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oVoteSignals, Nothing, Nothing)
                nNumVoteSig = oVoteSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVoteSignals, Nothing, anVoteScores, anVoteScores)
            Else
                nNumVoteSig = oVoteSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVoteSignals, Nothing, anVoteScores, anVoteScores)
            End If
        End If

        If nNumVoteSig = 0 Then anVoteSignals = Nothing

        bNeedOptimize = CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)
        CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nOptStartRec, nOptEndRec, nTestStartRec, nTestEndRec)

        ' Preparation and stop application work on a copy of the signals, leaving anSignals as
        ' returned by the voting call.
        ReDim anSignalsCopy(nNumSig - 1)
        anSignals.CopyTo(anSignalsCopy, 0)

        ' Each later Prepare step is told to optimize when any earlier step optimized, so a
        ' re-optimized stop set also re-optimizes entry and re-entry execution.
        bOptimized = PrepareStops(oDP, oSymbol, oResult, tSettings, bOptimize Or bNeedOptimize, tSettings.nPass, anSignalsCopy, anLongScore, anShortScore, nNumSig, nOptStartRec, nOptEndRec, nTestStartRec, nTestEndRec, bNoVote, oSignals)
        bOptimized = bOptimized Or PrepareEntryExecution(oDP, oSymbol, oResult, tSettings, oProfitData, bOptimized Or bOptimize Or bNeedOptimize, tSettings.nPass, anSignalsCopy, anLongScore, anShortScore, nNumSig, nOptStartRec, nOptEndRec, nTestStartRec, nTestEndRec, oSignals)
        bOptimized = bOptimized Or PrepareReEntryExecution(oDP, oSymbol, oResult, tSettings, oProfitData, bOptimized Or bOptimize Or bNeedOptimize, tSettings.nPass, anSignalsCopy, anLongScore, anShortScore, nNumSig, nOptStartRec, nOptEndRec, nTestStartRec, nTestEndRec, oSignals)

        ' When bNoVote is set, the vote line is cleared to zero signals and no orders are written.
        ' TickCount is also not advanced.
        If bNoVote Then
            oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
        Else
            oOTDP = CType(oDP, COTDPBase)
            ' Stops are applied only across nStartRec..nStartRec+nNumRec-1. The mechanical-exit
            ' flag passed in comes from mbMechanicalExits, which AddStop clears for pivot-point
            ' stops.
            nNumOrders = ApplyStops(oDP, oOTDP.ArrTBO, oOTDP.ArrClose(), oOTDP.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anLongScore, anShortScore, anSignalsCopy, anVoteSignals, nNumSig, aoOrders, nStartRec, nStartRec + nNumRec - 1, True, False, mbMechanicalExits, False, True)

            If Not mbAIStrategy Then CalculateOrdersAdvisorV2(aoOrders, nNumOrders, nNumSig, anLongScore, anShortScore)

            oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, 0, nNumSig, anSignalsCopy, Nothing, anLongScore, anShortScore)
            oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, nNumOrders, aoOrders)
            ' tSettings.bOptimized only accumulates, so an optimization flagged by an earlier call
            ' is never cleared here.
            tSettings.bOptimized = tSettings.bOptimized Or bOptimized Or bNeedOptimize
            oSignals.TickCount(oPeriod.Periodicity, oPeriod.Compression) += 1
        End If
    End Sub

    ''' <summary>
    ''' Replaces the long and short scores with advisor scores when Advisor.INI exists and its
    ''' Advisor setting is nonzero. If the file is missing or the setting is 0, the scores are left
    ''' untouched. Once enabled, all nNumSig scores are zeroed even when there are no orders.
    ''' </summary>
    Friend Shared Sub CalculateOrdersAdvisorV2(ByVal aoOrders() As COrderStrategy, ByVal nNumOrders As Integer, ByVal nNumSig As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
        Dim nPenalty As Integer
        Dim nLookBack As Integer
        Dim nNumerator As Integer
        Dim sIniFile As String = modAppUtils.AppPath & "\Database\Advisor.INI"

        If Not System.IO.File.Exists(sIniFile) Then Exit Sub
        If Integer.Parse(CIni.LoadStringFromIni(sIniFile, "Settings", "Advisor", "0")) = 0 Then Exit Sub

        Dim lPos As Integer
        For lPos = 0 To nNumSig - 1
            anLongScore(lPos) = 0
            anShortScore(lPos) = 0
        Next

        If nNumOrders = 0 Then Exit Sub

        ' Defaults are penalty 5, lookback 250 and numerator 5. Integer.Parse throws if the INI
        ' holds a non-integer value.
        nPenalty = Integer.Parse(CIni.LoadStringFromIni(sIniFile, "Settings", "Penalty", "5"))
        nLookBack = Integer.Parse(CIni.LoadStringFromIni(sIniFile, "Settings", "Lookback", "250"))
        nNumerator = Integer.Parse(CIni.LoadStringFromIni(sIniFile, "Settings", "Numerator", "5"))

        ' The first order has no history and gets 0. Each later order writes its score at its
        ' signal entry record, and also at its entry record when that record is positive.
        aoOrders(0).nADV = 0
        For lOrder As Integer = 1 To nNumOrders - 1
            aoOrders(lOrder).nADV = CalculateAdvisorV2(aoOrders, lOrder, nLookBack, nPenalty, nNumerator)
            anLongScore(aoOrders(lOrder).nSigEntryRec) = aoOrders(lOrder).nADV
            anShortScore(aoOrders(lOrder).nSigEntryRec) = aoOrders(lOrder).nADV
            If aoOrders(lOrder).nEntryRec > 0 Then
                anLongScore(aoOrders(lOrder).nEntryRec) = aoOrders(lOrder).nADV
                anShortScore(aoOrders(lOrder).nEntryRec) = aoOrders(lOrder).nADV
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scores an order from the earlier orders whose signal entry record lies within nLookBack
    ''' records before its own. For example, an order at record 300 with lookback 250 counts orders
    ''' from record 50 on. With no such orders, or for index 0, the score is 0.
    ''' </summary>
    Friend Shared Function CalculateAdvisorV2(ByVal aoOrders() As COrderStrategy, ByVal nOrderIndex As Integer, ByVal nLookBack As Integer, ByVal nPenalty As Integer, ByVal nNumerator As Integer) As Short
        Dim nWins As Integer
        Dim nCount As Integer
        Dim fWinPct As Double
        Dim fAvgProfit As Double
        Dim fSumProfit As Double

        If nOrderIndex = 0 Then Return 0

        Dim nFirstRec As Integer = aoOrders(nOrderIndex).nSigEntryRec - nLookBack
        If nFirstRec < 0 Then nFirstRec = 0

        Dim fScore As Double
        For lPos As Integer = 0 To nOrderIndex - 1
            If aoOrders(lPos).nSigEntryRec < nFirstRec Then
                Continue For
            End If
            If aoOrders(lPos).fProfitPctNet > 0 Then nWins += 1
            fSumProfit += aoOrders(lPos).fProfitPctNet
            nCount += 1
        Next

        If nCount = 0 Then Return 0

        fWinPct = nWins / nCount * 100
        fAvgProfit = fSumProfit / 100 / nCount
        ' Worked example: 10 earlier orders, 6 winners, net profits summing to 50. That gives win%
        ' 60 and average 50/100/10 = 0.05. Penalty 5 and numerator 5 give 60-5-(5/10)^2 = 54.75.
        ' Multiplying by 1+0.05/10 = 1.005 gives 55.02375, which Math.Ceiling raises to 56.
        fScore = Math.Ceiling((fWinPct - nPenalty - (nNumerator / nCount) ^ 2) * (1 + fAvgProfit / nCount))
        ' Results at or above 32767 are clamped to Short's maximum before conversion.
        If fScore >= 32767 Then Return 32767

        Return CShort(fScore)
    End Function

    ''' <summary>
    ''' Exit execution's OptimizeBy and the settings date are written under "General", while the
    ''' other execution values are written under "Execution".
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)
        oIni.SaveData("Execution", "EntryExecution", CInt(mtEntryExecution.mnExecution))
        oIni.SaveData("Execution", "EnterTrades", CInt(mtEntryExecution.mnEnterTrades))
        oIni.SaveData("Execution", "OptimizeEntryBy", CInt(mtEntryExecution.mnOptimizeBy))
        oIni.SaveData("Execution", "ExitExecution", CInt(mtExitExecution.mnExecution))
        oIni.SaveData("General", "OptimizeBy", CInt(mtExitExecution.mnOptimizeBy))
        oIni.SaveData("Execution", "ReEntryExecution", CInt(mtReEntryExecution.mnExecution))
        oIni.SaveData("Execution", "OptimizeReEntryBy", CInt(mtReEntryExecution.mnOptimizeBy))
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

End Class
