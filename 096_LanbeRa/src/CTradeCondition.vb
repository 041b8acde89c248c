Imports System.IO

''' <summary>
''' One condition of a trade plan's step: what must happen (a stop plug-in reaching its level, or a
''' script rule becoming true on a bar; an order condition holds at once) and the orders placed
''' when it does, with the step the plan moves to next. The class was in no folder; it is written
''' for this project from its callers, from the binary layout that 079's database updates read
''' field by field (TradeConditionFromBinary2016PR3D, with the multi-leg fields that 2018 added),
''' from CVBAUtils (the script rules) and from 100's CBlockTradePlans (how a condition is tested).
''' </summary>
Public Class CTradeCondition
    Implements ITradeCondition

    Private mnConditionType As ITradeCondition.enuConditionType = ITradeCondition.enuConditionType.enuUndefined
    Private mnVirtualType As ITradeCondition.enuVirtualType = ITradeCondition.enuVirtualType.enuNone
    Private mbConditionMet As Boolean
    Private mbSatisfied As Boolean
    Private mdDateSatisfied As Date
    Private mdDateModified As Date
    Private mdPriorDateModified As Date
    Private mbAdjusting As Boolean
    Private mdAdjustedOffset As Double
    Private mdModifiedEntry As Double
    Private mdPriorModifiedEntry As Double
    Private moStop As CStopBase
    Private mtStopInfo As ITradeCondition.TypeStopInfo
    Private mnNextStep As Integer
    Private msVBARule As String = ""
    Private mbStopAlwaysActive As Boolean
    Private mbSimBasedTesting As Boolean
    Private mbTestStopDuringTradingSession As Boolean
    Private mbSaved As Boolean
    Private mlistOrders As New List(Of ITradePlanOrder)
    Private mbMultiLegOrder As Boolean
    Private mnMultiLegOrderType As IOrder.enuOrderType = IOrder.enuOrderType.NotSet
    Private mnMultiLegOrderTIF As IOrder.enuTimeInForce = IOrder.enuTimeInForce.None
    Private mdMultiLegOrderLevel As Double
    Private mnMultiLegOrderLevelUnit As IOrder.enuOffsetUnit = IOrder.enuOffsetUnit.Absolute
    Private mnMultiLegOffsetDirection As IOrder.enuOffsetDirection = IOrder.enuOffsetDirection.Any
    Private mnMultiLegTimeLimit As Integer

    ''' <summary>True where the condition tests a stop plug-in (a stop or an exit with its stop).</summary>
    Private ReadOnly Property HasStopPart() As Boolean
        Get
            Return (mnConditionType = ITradeCondition.enuConditionType.enuVirtual OrElse mnConditionType = ITradeCondition.enuConditionType.enuBoth) AndAlso mnVirtualType = ITradeCondition.enuVirtualType.enuNone
        End Get
    End Property

#Region " Binary form "

    ''' <summary>
    ''' The layout that TradeConditionFromBinary2016PR3D (079) reads: types, the orders of an order
    ''' condition, the stop's name and parameters, the state, the rule and flags; then the
    ''' multi-leg settings.
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter) Implements ITradeCondition.ToBinary
        Dim nIndex As Integer, sName As String
        oWriter.Write(CShort(mnConditionType))
        oWriter.Write(CShort(mnVirtualType))
        If mnConditionType = ITradeCondition.enuConditionType.enuOrder OrElse mnConditionType = ITradeCondition.enuConditionType.enuBoth Then
            oWriter.Write(mlistOrders.Count)
            For Each oOrder As ITradePlanOrder In mlistOrders
                oOrder.ToBinary(oWriter)
            Next
        End If
        If HasStopPart Then
            sName = If(moStop Is Nothing, If(mtStopInfo.sName, ""), moStop.Name)
            oWriter.Write(CByte(sName.Length))
            oWriter.Write(sName.ToCharArray)
            If moStop Is Nothing Then
                oWriter.Write(0)
                oWriter.Write(CInt(mtStopInfo.nEntryCalcOption))
                oWriter.Write(mtStopInfo.bUseClosePrice)
                oWriter.Write(CShort(mtStopInfo.nUnit))
            Else
                oWriter.Write(moStop.NumParameters)
                For nIndex = 0 To moStop.NumParameters - 1
                    oWriter.Write(CByte(moStop.ParameterName(nIndex).Length))
                    oWriter.Write(moStop.ParameterName(nIndex).ToCharArray)
                    oWriter.Write(moStop.ParameterValue(nIndex))
                Next
                oWriter.Write(CInt(moStop.EntryCalcOption))
                oWriter.Write(moStop.UseClosePrice)
                oWriter.Write(CShort(moStop.Unit))
            End If
        End If
        oWriter.Write(mdModifiedEntry)
        oWriter.Write(mdDateSatisfied.ToOADate)
        oWriter.Write(mdDateModified.ToOADate)
        oWriter.Write(mbConditionMet)
        oWriter.Write(mbSatisfied)
        oWriter.Write(mnNextStep)
        oWriter.Write(If(msVBARule, ""))
        oWriter.Write(mbStopAlwaysActive)
        oWriter.Write(mbSimBasedTesting)
        oWriter.Write(mbTestStopDuringTradingSession)
        oWriter.Write(mbMultiLegOrder)
        oWriter.Write(CShort(mnMultiLegOrderType))
        oWriter.Write(CShort(mnMultiLegOrderTIF))
        oWriter.Write(mdMultiLegOrderLevel)
        oWriter.Write(CShort(mnMultiLegOrderLevelUnit))
        oWriter.Write(CShort(mnMultiLegOffsetDirection))
        oWriter.Write(mnMultiLegTimeLimit)
    End Sub

    ''' <summary>
    ''' Reads what ToBinary writes. A stop is made again by its name through colStops (name to
    ''' ProgID) and the utility; a stop that cannot be made turns the condition into an order
    ''' condition (or none), as 079's updates do.
    ''' </summary>
    Public Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) Implements ITradeCondition.FromBinary
        Dim nCount As Integer, nIndex As Integer, sName As String, sParam As String, fValue As Single
        Dim oOrder As ITradePlanOrder

        mnConditionType = CType(oReader.ReadInt16, ITradeCondition.enuConditionType)
        mnVirtualType = CType(oReader.ReadInt16, ITradeCondition.enuVirtualType)
        mlistOrders.Clear()
        If mnConditionType = ITradeCondition.enuConditionType.enuOrder OrElse mnConditionType = ITradeCondition.enuConditionType.enuBoth Then
            nCount = oReader.ReadInt32
            For nIndex = 0 To nCount - 1
                oOrder = New CTradePlanOrder
                oOrder.FromBinary(oReader)
                mlistOrders.Add(oOrder)
            Next
        End If
        If HasStopPart Then
            sName = New String(oReader.ReadChars(oReader.ReadByte))
            nCount = oReader.ReadInt32
            moStop = Nothing
            If colStops IsNot Nothing AndAlso oOTUtility IsNot Nothing AndAlso colStops.ContainsKey(sName) Then
                moStop = oOTUtility.CreateStop(CStr(colStops(sName)))
            End If
            mtStopInfo.sName = sName
            For nIndex = 0 To nCount - 1
                sParam = New String(oReader.ReadChars(oReader.ReadByte))
                fValue = oReader.ReadSingle
                If moStop IsNot Nothing AndAlso nIndex < moStop.NumParameters AndAlso StrComp(sParam, moStop.ParameterName(nIndex), CompareMethod.Text) = 0 Then
                    moStop.ParameterValue(nIndex) = fValue
                End If
            Next
            mtStopInfo.nEntryCalcOption = CType(oReader.ReadInt32, INorriVo.enuEntryCalcOptions)
            mtStopInfo.bUseClosePrice = oReader.ReadBoolean
            mtStopInfo.nUnit = CType(oReader.ReadInt16, enuPriceUnit)
            If moStop IsNot Nothing Then
                moStop.EntryCalcOption = mtStopInfo.nEntryCalcOption
                moStop.UseClosePrice = mtStopInfo.bUseClosePrice
                moStop.Unit = mtStopInfo.nUnit
                RefreshStopInfo()
            ElseIf mnConditionType = ITradeCondition.enuConditionType.enuBoth Then
                mnConditionType = ITradeCondition.enuConditionType.enuOrder
            Else
                mnConditionType = ITradeCondition.enuConditionType.enuUndefined
            End If
        End If
        mdModifiedEntry = oReader.ReadDouble
        mdDateSatisfied = Date.FromOADate(oReader.ReadDouble)
        mdDateModified = Date.FromOADate(oReader.ReadDouble)
        mbConditionMet = oReader.ReadBoolean
        mbSatisfied = oReader.ReadBoolean
        mnNextStep = oReader.ReadInt32
        msVBARule = oReader.ReadString
        mbStopAlwaysActive = oReader.ReadBoolean
        mbSimBasedTesting = oReader.ReadBoolean
        mbTestStopDuringTradingSession = oReader.ReadBoolean
        mbMultiLegOrder = oReader.ReadBoolean
        mnMultiLegOrderType = CType(oReader.ReadInt16, IOrder.enuOrderType)
        mnMultiLegOrderTIF = CType(oReader.ReadInt16, IOrder.enuTimeInForce)
        mdMultiLegOrderLevel = oReader.ReadDouble
        mnMultiLegOrderLevelUnit = CType(oReader.ReadInt16, IOrder.enuOffsetUnit)
        mnMultiLegOffsetDirection = CType(oReader.ReadInt16, IOrder.enuOffsetDirection)
        mnMultiLegTimeLimit = oReader.ReadInt32
    End Sub

#End Region

    ''' <summary>
    ''' A copy with copies of the orders; the stop is made anew through colStops and the utility
    ''' where they can (its settings copied), else the copy shares it.
    ''' </summary>
    Public Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition Implements ITradeCondition.Clone
        Dim oClone As CTradeCondition = CType(MemberwiseClone(), CTradeCondition)
        Dim nIndex As Integer
        oClone.mlistOrders = New List(Of ITradePlanOrder)
        For Each oOrder As ITradePlanOrder In mlistOrders
            oClone.mlistOrders.Add(oOrder.Clone)
        Next
        If moStop IsNot Nothing AndAlso colStops IsNot Nothing AndAlso oOTUtility IsNot Nothing AndAlso colStops.ContainsKey(moStop.Name) Then
            Dim oStop As CStopBase = oOTUtility.CreateStop(CStr(colStops(moStop.Name)))
            If oStop IsNot Nothing Then
                For nIndex = 0 To Math.Min(oStop.NumParameters, moStop.NumParameters) - 1
                    oStop.ParameterValue(nIndex) = moStop.ParameterValue(nIndex)
                Next
                oStop.EntryCalcOption = moStop.EntryCalcOption
                oStop.UseClosePrice = moStop.UseClosePrice
                oStop.Unit = moStop.Unit
                oClone.moStop = oStop
            End If
        End If
        oClone.RefreshStopInfo()
        Return oClone
    End Function

    ''' <summary>
    ''' 0 when both conditions test the same thing and place the same orders. With
    ''' bInvertVBAFormulae the other's rule is compared with its comparisons turned round (a long
    ''' plan's rule against a short plan's).
    ''' </summary>
    Public Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer Implements ITradeCondition.CompareTo
        Dim nCompare As Integer, nIndex As Integer, sRule As String
        If oTradeCondition Is Nothing Then Return 1
        nCompare = mnConditionType.CompareTo(oTradeCondition.ConditionType)
        If nCompare = 0 Then nCompare = mnVirtualType.CompareTo(oTradeCondition.VirtualType)
        If nCompare = 0 Then nCompare = mnNextStep.CompareTo(oTradeCondition.NextStep)
        If nCompare = 0 Then
            sRule = If(oTradeCondition.VBARule, "")
            If bInvertVBAFormulae Then sRule = CVBAUtils.InvertVBAFormula(sRule)
            nCompare = String.Compare(If(msVBARule, ""), sRule, False)
        End If
        If nCompare = 0 Then nCompare = String.Compare(If(mtStopInfo.sName, ""), If(oTradeCondition.StopInfo.sName, ""), True)
        If nCompare = 0 AndAlso moStop IsNot Nothing AndAlso oTradeCondition.Stop IsNot Nothing Then
            For nIndex = 0 To Math.Min(moStop.NumParameters, oTradeCondition.Stop.NumParameters) - 1
                nCompare = moStop.ParameterValue(nIndex).CompareTo(oTradeCondition.Stop.ParameterValue(nIndex))
                If nCompare <> 0 Then Exit For
            Next
        End If
        If nCompare = 0 Then nCompare = mbStopAlwaysActive.CompareTo(oTradeCondition.StopAlwaysActive)
        If nCompare = 0 Then nCompare = mlistOrders.Count.CompareTo(oTradeCondition.Orders.Count)
        If nCompare = 0 Then
            For nIndex = 0 To mlistOrders.Count - 1
                nCompare = mlistOrders(nIndex).CompareTo(oTradeCondition.Orders(nIndex))
                If nCompare <> 0 Then Exit For
            Next
        End If
        Return nCompare
    End Function

#Region " Tests "

    ''' <summary>
    ''' The stop plug-in's exit on the bars after nEntryRec (its CalculateExit, scanning up to the
    ''' last bar): True where a bar reaches the level, with that bar in nExitRec; the current and
    ''' next levels, the threshold and whether the stop is active come back either way.
    ''' </summary>
    Public Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean Implements ITradeCondition.TestStop
        Dim tExitInfo As INorriVo.TypeExitInfo
        Dim fEntryValue As Single

        If moStop Is Nothing OrElse oDP Is Nothing OrElse oDP.NumRec <= 0 Then Return False
        If nEntryRec < 0 OrElse nEntryRec > oDP.NumRec - 1 Then Return False
        fEntryValue = CSng(If(dRecentOrderLevel > 0, dRecentOrderLevel, oDP.Close(nEntryRec)))
        tExitInfo.nExitBar = oDP.NumRec - 1
        tExitInfo.bActive = bActive
        moStop.CalculateExit(bLong, oDP, oIndicators, nEntryRec, fEntryValue, moStop.UseClosePrice, anLongAdvisor, anShortAdvisor, aoPositions, tExitInfo)
        If tExitInfo.fCurrentLossLevel <> 0 OrElse tExitInfo.fNextLossLevel <> 0 Then
            dCurrrentStopLevel = tExitInfo.fCurrentLossLevel
            dNextStopLevel = tExitInfo.fNextLossLevel
        Else
            dCurrrentStopLevel = tExitInfo.fCurrentProfitLevel
            dNextStopLevel = tExitInfo.fNextProfitLevel
        End If
        fThreshold = tExitInfo.fThreshold
        bActive = tExitInfo.bActive
        bDirection = tExitInfo.bDirection
        nExitCode = tExitInfo.nSigExit
        If tExitInfo.nSigExit <> 0 Then
            nExitRec = tExitInfo.nExitBar
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' As TestStop, with the last bar's close taken as dCurrentClose (a tick) before the test.
    ''' </summary>
    Public Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean Implements ITradeCondition.TestTickStop
        Dim nExitCode As Integer, bDirection As Boolean, bHit As Boolean
        bHit = TestStop(oDP, oIndicators, bLong, nEntryRec, dRecentOrderLevel, anLongAdvisor, anShortAdvisor, aoPositions, nExitRec, dCurrentStopLevel, dNextStopLevel, bActive, fThreshold, nExitCode, bDirection)
        If Not bHit AndAlso dCurrentClose > 0 AndAlso dNextStopLevel > 0 Then
            ' The tick crosses the level that holds for the bar being built
            bHit = If(bLong, dCurrentClose <= dNextStopLevel, dCurrentClose >= dNextStopLevel)
            If bHit Then nExitRec = oDP.NumRec - 1
        End If
        If bActive Then nActiveBar = nEntryRec
        Return bHit
    End Function

    ''' <summary>
    ''' The condition's compiled rule (CVBAUtils.CompilePlan keys it by mode, symbol, step and
    ''' condition) run on the bars from nEntryRec: True at the first bar where it holds, given in
    ''' nExitRec.
    ''' </summary>
    Public Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean Implements ITradeCondition.TestVBA
        Dim oFunction As CALMEVIA.CVBAFuncBool
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Return False
        oFunction = CVBAUtils.FunctionObject(nMode, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, nStep, nCondition)
        Try
            Return FirstTrue(oFunction, oDP, oIndicators, nEntryRec, anLongScore, anShortScore, nExitRec)
        Finally
            oFunction.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The rule as a strategy's trade-plan block compiled it (100's CBlockTradePlans: key
    ''' "_Strategy_Block"), first hit from nEntryRec.
    ''' </summary>
    Public Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean Implements ITradeCondition.TestVBA_Strategy
        Dim oFunction As CALMEVIA.CVBAFuncBool = StrategyFunction(sStrategyName, sBlockID, nStep, nCondition)
        Try
            Return FirstTrue(oFunction, oDP, oIndicators, nEntryRec, anLongScore, anShortScore, nExitRec)
        Finally
            oFunction.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The rule as a strategy's trade-plan block compiled it, one flag a bar (all False where it
    ''' does not run).
    ''' </summary>
    Public Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean() Implements ITradeCondition.TestVBA_Strategy
        Dim oFunction As CALMEVIA.CVBAFuncBool = StrategyFunction(sStrategyName, sBlockID, nStep, nCondition)
        Dim abData() As Boolean = Nothing
        Dim abResult(Math.Max(oDP.NumRec - 1, 0)) As Boolean
        Try
            If oFunction.GetBooleanData(oDP, 0, oDP.NumRec - 1, oIndicators, anLongScore, anShortScore, abData) Then
                Array.Copy(abData, abResult, Math.Min(abData.Length, abResult.Length))
            End If
        Finally
            oFunction.Dispose()
        End Try
        Return abResult
    End Function

    Private Shared Function StrategyFunction(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal nStep As Integer, ByVal nCondition As Integer) As CALMEVIA.CVBAFuncBool
        Dim sVBAKey As String = "_" & sStrategyName & "_" & sBlockID
        Dim sDirectory As String = UserAppPath & "\VBA" & CALMEVIA.CIDE.GetScriptDirectory(enumVBAScriptType.eTradePlanCondition, sVBAKey)
        Return New CALMEVIA.CVBAFuncBool(sDirectory & "\" & CVBAUtils.GetFunctionName(sVBAKey, nStep, nCondition))
    End Function

    Private Shared Function FirstTrue(ByVal oFunction As CALMEVIA.CVBAFuncBool, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
        Dim abData() As Boolean = Nothing
        Dim nRec As Integer
        If Not oFunction.Compiled Then Return False
        If Not oFunction.GetBooleanData(oDP, 0, oDP.NumRec - 1, oIndicators, anLongScore, anShortScore, abData) Then Return False
        For nRec = Math.Max(nEntryRec, 0) To Math.Min(oDP.NumRec, abData.Length) - 1
            If abData(nRec) Then
                nExitRec = nRec
                Return True
            End If
        Next
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Draws the condition's stop on the chart (the plug-in's own Plot); True where there is one.
    ''' </summary>
    Public Function Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef oStopPlotInfo As CStopPlotInfo) As Boolean Implements ITradeCondition.Plot
        If moStop Is Nothing OrElse oDP Is Nothing Then Return False
        moStop.Plot(oDP, oSignals, oIndicators, oSystemPlot, anLongScore, anShortScore)
        Return True
    End Function

    ''' <summary>
    ''' What the condition waits for: the stop with its parameters, the rule, or "Immediately" for an
    ''' order condition.
    ''' </summary>
    Public Function ConditionSummary() As String Implements ITradeCondition.ConditionSummary
        Dim sSummary As String = ""
        Dim nIndex As Integer
        If HasStopPart AndAlso moStop IsNot Nothing Then
            sSummary = moStop.Name
            If moStop.NumParameters > 0 Then
                sSummary &= " ("
                For nIndex = 0 To moStop.NumParameters - 1
                    If nIndex > 0 Then sSummary &= ", "
                    sSummary &= moStop.ParameterName(nIndex) & " " & CStr(moStop.ParameterValue(nIndex))
                Next
                sSummary &= ")"
            End If
        ElseIf mnVirtualType = ITradeCondition.enuVirtualType.enuVBA Then
            sSummary = msVBARule
        ElseIf mnConditionType = ITradeCondition.enuConditionType.enuOrder Then
            sSummary = TL("Immediately")
        End If
        Return sSummary
    End Function

    ''' <summary>The orders' summaries, one after the other ("; " between them).</summary>
    Public Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String Implements ITradeCondition.OrdersSummary
        Dim asOrders As New List(Of String)
        For Each oOrder As ITradePlanOrder In mlistOrders
            asOrders.Add(oOrder.OrderSummary(bInTrade, fInitialQuantity, oDP, nRec, bShortHand))
        Next
        Return String.Join("; ", asOrders)
    End Function

    ''' <summary>
    ''' A condition must lead to a step of the plan (or 0 to end it), a stop condition needs its
    ''' stop, a rule condition its rule, an order condition an order (unless the plan is custom);
    ''' each order must be valid.
    ''' </summary>
    Public Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean Implements ITradeCondition.ValidateCondition
        If mnNextStep < 0 OrElse mnNextStep >= nTotalSteps Then
            sError = TL("Step %1, condition %2: the next step %3 is not a step of the plan.", nCurrentStep + 1, nCurrentCondition + 1, mnNextStep + 1)
            Return False
        End If
        If HasStopPart AndAlso moStop Is Nothing Then
            sError = TL("Step %1, condition %2: the stop is missing.", nCurrentStep + 1, nCurrentCondition + 1)
            Return False
        End If
        If mnVirtualType = ITradeCondition.enuVirtualType.enuVBA AndAlso String.IsNullOrEmpty(If(msVBARule, "").Trim) Then
            sError = TL("Step %1, condition %2: the rule is empty.", nCurrentStep + 1, nCurrentCondition + 1)
            Return False
        End If
        If mnConditionType = ITradeCondition.enuConditionType.enuOrder AndAlso mlistOrders.Count = 0 AndAlso Not bCustom Then
            sError = TL("Step %1, condition %2: the condition has no order.", nCurrentStep + 1, nCurrentCondition + 1)
            Return False
        End If
        For Each oOrder As ITradePlanOrder In mlistOrders
            If Not oOrder.ValidateOrder(nCurrentStep, nCurrentCondition, nTotalSteps, sError) Then Return False
        Next
        Return True
    End Function

    ''' <summary>The stop's name, parameters and settings as the plan keeps them.</summary>
    Public Sub RefreshStopInfo() Implements ITradeCondition.RefreshStopInfo
        Dim nIndex As Integer
        If moStop Is Nothing Then Exit Sub
        mtStopInfo.sName = moStop.Name
        mtStopInfo.nNumParams = moStop.NumParameters
        ReDim mtStopInfo.asParamNames(Math.Max(moStop.NumParameters - 1, 0))
        ReDim mtStopInfo.afParamValues(Math.Max(moStop.NumParameters - 1, 0))
        For nIndex = 0 To moStop.NumParameters - 1
            mtStopInfo.asParamNames(nIndex) = moStop.ParameterName(nIndex)
            mtStopInfo.afParamValues(nIndex) = moStop.ParameterValue(nIndex)
        Next
        mtStopInfo.nEntryCalcOption = moStop.EntryCalcOption
        mtStopInfo.bUseClosePrice = moStop.UseClosePrice
        mtStopInfo.nUnit = moStop.Unit
    End Sub

    ''' <summary>A script rule or a stop that works on the bar being built needs current data.</summary>
    Public Function NeedsCurrentData() As Boolean Implements ITradeCondition.NeedsCurrentData
        Return mnVirtualType = ITradeCondition.enuVirtualType.enuVBA OrElse (HasStopPart AndAlso moStop IsNot Nothing)
    End Function

    ''' <summary>An order not yet filled whose type can be moved (a stop or limit).</summary>
    Public Function HasAdjustableOrders() As Boolean Implements ITradeCondition.HasAdjustableOrders
        For Each oOrder As ITradePlanOrder In mlistOrders
            If Not oOrder.OrderFilled AndAlso COrderUtils.IsAdjustable(oOrder.OrderType) Then Return True
        Next
        Return False
    End Function

    Public Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder Implements ITradeCondition.OrderByNumber
        Return mlistOrders.FirstOrDefault(Function(o) String.Compare(o.OrderNumber, sOrderNumber, True) = 0)
    End Function

    Public Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder Implements ITradeCondition.OrderByToken
        Return mlistOrders.FirstOrDefault(Function(o) String.Compare(o.OrderToken, sOrderNumber, True) = 0)
    End Function

    Public Sub RemoveOrderByNumber(ByVal sOrderNumber As String) Implements ITradeCondition.RemoveOrderByNumber
        mlistOrders.RemoveAll(Function(o) String.Compare(o.OrderNumber, sOrderNumber, True) = 0)
    End Sub

    Public Sub RemoveOrderByToken(ByVal sOrderToken As String) Implements ITradeCondition.RemoveOrderByToken
        mlistOrders.RemoveAll(Function(o) String.Compare(o.OrderToken, sOrderToken, True) = 0)
    End Sub

    Public Function SubmittedOrders() As List(Of ITradePlanOrder) Implements ITradeCondition.SubmittedOrders
        Return mlistOrders.Where(Function(o) o.OrderSubmitted).ToList
    End Function

    Public Function ExecutedOrders() As List(Of ITradePlanOrder) Implements ITradeCondition.ExecutedOrders
        Return mlistOrders.Where(Function(o) o.OrderFilled).ToList
    End Function

    Public Function LegOrders(nLegID As Integer) As List(Of ITradePlanOrder) Implements ITradeCondition.LegOrders
        Return mlistOrders.Where(Function(o) o.LegID = nLegID).ToList
    End Function

    ''' <summary>The condition's own list: adding to it adds an order.</summary>
    Public Function Orders() As List(Of ITradePlanOrder) Implements ITradeCondition.Orders
        Return mlistOrders
    End Function

    Public Function OrdersCopy() As List(Of ITradePlanOrder) Implements ITradeCondition.OrdersCopy
        Return New List(Of ITradePlanOrder)(mlistOrders)
    End Function

    ''' <summary>Orders that open a position before those that close one.</summary>
    Public Function OrdersCopyOpeningFirst() As List(Of ITradePlanOrder) Implements ITradeCondition.OrdersCopyOpeningFirst
        Return mlistOrders.OrderBy(Function(o) If(CTradePlanUtils.IsOpeningAction(o.OrderAction), 0, 1)).ToList
    End Function

    Public Function OrdersCopyClosingFirst() As List(Of ITradePlanOrder) Implements ITradeCondition.OrdersCopyClosingFirst
        Return mlistOrders.OrderBy(Function(o) If(CTradePlanUtils.IsOpeningAction(o.OrderAction), 1, 0)).ToList
    End Function

    ''' <summary>Buys (and covers) before sells.</summary>
    Public Function OrdersCopyLongFirst() As List(Of ITradePlanOrder) Implements ITradeCondition.OrdersCopyLongFirst
        Return mlistOrders.OrderBy(Function(o) If(CTradePlanUtils.IsBuyAction(o.OrderAction), 0, 1)).ToList
    End Function

    ''' <summary>Clears what became of the condition and its orders, so that the plan can run again.</summary>
    Public Sub Clean() Implements ITradeCondition.Clean
        mbConditionMet = False
        mbSatisfied = False
        mdDateSatisfied = Date.MinValue
        mbAdjusting = False
        For Each oOrder As ITradePlanOrder In mlistOrders
            oOrder.OrderSubmitted = False
            oOrder.OrderFilled = False
            oOrder.OrderError = False
            oOrder.OrderNumber = ""
            oOrder.OrderToken = ""
            oOrder.OrderEvent = 0
            oOrder.DateSubmitted = Date.MinValue
            oOrder.DateExecuted = Date.MinValue
            oOrder.SubmittedPrice = 0
            oOrder.ExecutedPrice = 0
        Next
    End Sub

#Region " Properties "

    Public Property ConditionType() As ITradeCondition.enuConditionType Implements ITradeCondition.ConditionType
        Get
            Return mnConditionType
        End Get
        Set(value As ITradeCondition.enuConditionType)
            mnConditionType = value
        End Set
    End Property
    Public Property VirtualType() As ITradeCondition.enuVirtualType Implements ITradeCondition.VirtualType
        Get
            Return mnVirtualType
        End Get
        Set(value As ITradeCondition.enuVirtualType)
            mnVirtualType = value
        End Set
    End Property
    Public Property ConditionMet() As Boolean Implements ITradeCondition.ConditionMet
        Get
            Return mbConditionMet
        End Get
        Set(value As Boolean)
            mbConditionMet = value
        End Set
    End Property
    Public Property Satisfied() As Boolean Implements ITradeCondition.Satisfied
        Get
            Return mbSatisfied
        End Get
        Set(value As Boolean)
            mbSatisfied = value
        End Set
    End Property
    Public Property DateSatisfied() As Date Implements ITradeCondition.DateSatisfied
        Get
            Return mdDateSatisfied
        End Get
        Set(value As Date)
            mdDateSatisfied = value
        End Set
    End Property
    Public Property DateModified() As Date Implements ITradeCondition.DateModified
        Get
            Return mdDateModified
        End Get
        Set(value As Date)
            mdDateModified = value
        End Set
    End Property
    Public Property PriorDateModified() As Date Implements ITradeCondition.PriorDateModified
        Get
            Return mdPriorDateModified
        End Get
        Set(value As Date)
            mdPriorDateModified = value
        End Set
    End Property
    Public Property Adjusting() As Boolean Implements ITradeCondition.Adjusting
        Get
            Return mbAdjusting
        End Get
        Set(value As Boolean)
            mbAdjusting = value
        End Set
    End Property
    Public Property AdjustedOffset() As Double Implements ITradeCondition.AdjustedOffset
        Get
            Return mdAdjustedOffset
        End Get
        Set(value As Double)
            mdAdjustedOffset = value
        End Set
    End Property
    Public Property ModifiedEntry() As Double Implements ITradeCondition.ModifiedEntry
        Get
            Return mdModifiedEntry
        End Get
        Set(value As Double)
            mdModifiedEntry = value
        End Set
    End Property
    Public Property PriorModifiedEntry() As Double Implements ITradeCondition.PriorModifiedEntry
        Get
            Return mdPriorModifiedEntry
        End Get
        Set(value As Double)
            mdPriorModifiedEntry = value
        End Set
    End Property
    ''' <summary>Setting the stop takes over its name and parameters (StopInfo).</summary>
    Public Property [Stop]() As CStopBase Implements ITradeCondition.Stop
        Get
            Return moStop
        End Get
        Set(value As CStopBase)
            moStop = value
            RefreshStopInfo()
        End Set
    End Property
    Public Property StopInfo() As ITradeCondition.TypeStopInfo Implements ITradeCondition.StopInfo
        Get
            Return mtStopInfo
        End Get
        Set(value As ITradeCondition.TypeStopInfo)
            mtStopInfo = value
        End Set
    End Property
    Public Property NextStep() As Integer Implements ITradeCondition.NextStep
        Get
            Return mnNextStep
        End Get
        Set(value As Integer)
            mnNextStep = value
        End Set
    End Property
    Public Property VBARule() As String Implements ITradeCondition.VBARule
        Get
            Return msVBARule
        End Get
        Set(value As String)
            msVBARule = value
        End Set
    End Property
    Public Property StopAlwaysActive() As Boolean Implements ITradeCondition.StopAlwaysActive
        Get
            Return mbStopAlwaysActive
        End Get
        Set(value As Boolean)
            mbStopAlwaysActive = value
        End Set
    End Property
    Public Property SimBasedTesting() As Boolean Implements ITradeCondition.SimBasedTesting
        Get
            Return mbSimBasedTesting
        End Get
        Set(value As Boolean)
            mbSimBasedTesting = value
        End Set
    End Property
    Public Property TestStopDuringTradingSession() As Boolean Implements ITradeCondition.TestStopDuringTradingSession
        Get
            Return mbTestStopDuringTradingSession
        End Get
        Set(value As Boolean)
            mbTestStopDuringTradingSession = value
        End Set
    End Property
    Public Property Saved() As Boolean Implements ITradeCondition.Saved
        Get
            Return mbSaved
        End Get
        Set(value As Boolean)
            mbSaved = value
        End Set
    End Property
    Public Property MultiLegOrder() As Boolean Implements ITradeCondition.MultiLegOrder
        Get
            Return mbMultiLegOrder
        End Get
        Set(value As Boolean)
            mbMultiLegOrder = value
        End Set
    End Property
    Public Property MultiLegOrderType() As IOrder.enuOrderType Implements ITradeCondition.MultiLegOrderType
        Get
            Return mnMultiLegOrderType
        End Get
        Set(value As IOrder.enuOrderType)
            mnMultiLegOrderType = value
        End Set
    End Property
    Public Property MultiLegOrderTIF() As IOrder.enuTimeInForce Implements ITradeCondition.MultiLegOrderTIF
        Get
            Return mnMultiLegOrderTIF
        End Get
        Set(value As IOrder.enuTimeInForce)
            mnMultiLegOrderTIF = value
        End Set
    End Property
    Public Property MultiLegOrderLevel() As Double Implements ITradeCondition.MultiLegOrderLevel
        Get
            Return mdMultiLegOrderLevel
        End Get
        Set(value As Double)
            mdMultiLegOrderLevel = value
        End Set
    End Property
    Public Property MultiLegOrderLevelUnit() As IOrder.enuOffsetUnit Implements ITradeCondition.MultiLegOrderLevelUnit
        Get
            Return mnMultiLegOrderLevelUnit
        End Get
        Set(value As IOrder.enuOffsetUnit)
            mnMultiLegOrderLevelUnit = value
        End Set
    End Property
    Public Property MultiLegOffsetDirection() As IOrder.enuOffsetDirection Implements ITradeCondition.MultiLegOffsetDirection
        Get
            Return mnMultiLegOffsetDirection
        End Get
        Set(value As IOrder.enuOffsetDirection)
            mnMultiLegOffsetDirection = value
        End Set
    End Property
    Public Property MultiLegTimeLimit() As Integer Implements ITradeCondition.MultiLegTimeLimit
        Get
            Return mnMultiLegTimeLimit
        End Get
        Set(value As Integer)
            mnMultiLegTimeLimit = value
        End Set
    End Property

#End Region

End Class
