Imports System.IO

''' <summary>
''' A trade plan: the steps a trade goes through on one symbol of one account, each with the
''' conditions that move it on and the orders they place, with the plan's side, its initial
''' quantity and where it stands (started, current and previous step, completed). Orders that
''' trade the same instrument form a leg (the underlying, or one option contract setting), numbered
''' from 0 by IdentifyLegs. The class was in no folder; it is written for this project from its
''' callers, from the binary layout that 079's database updates read field by field
''' (TradePlanFromBinary2016PR3D) and from how 100's CBlockTradePlans runs a plan.
''' </summary>
Public Class CTradePlan
    Implements ITradePlan

    Private mlistSteps As New List(Of ITradeStep)
    Private mnTemplateTarget As ITradePlanTemplate.enuTemplateTarget
    Private mnOptionsClass As ITradePlanTemplate.enuOptionsClass
    Private msAccountName As String = ""
    Private msSymbol As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private mnSymbolType As enuSymbolType
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    Private msTPExchange As String = ""
    Private mbLongSide As Boolean = True
    Private mbCloseAllOnComplete As Boolean
    Private mbStarted As Boolean
    Private mdStartDate As Date
    Private mbCompleted As Boolean
    Private mdCompletedDate As Date
    Private mdProcessedDate As Date
    Private mfInitialQuantity As Single
    Private mnCurrentStep As Integer
    Private mnPreviousStep As Integer
    Private msTradePlanBase As String = ""
    Private mbUpdateInDB As Boolean
    Private mbReProcess As Boolean
    Private moOptionFinderSettings As IOptionFinderSettings = New COptionFinderSettings
    Private moOptionSearchSettings As IOptionSearchSettings = New COptionSearchSettings
    Private msSource As String = ""
    Private mnLegCount As Integer

    ''' <summary>The plan's own name for a plan that no template gave (TradePlanBase).</summary>
    Friend Const CUSTOM_PLAN As String = "Custom"

#Region " Binary form "

    ''' <summary>
    ''' The layout that TradePlanFromBinary2016PR3D (079) reads; account, symbol and timeframe are
    ''' kept by the caller (the table's columns).
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter) Implements ITradePlan.ToBinary
        oWriter.Write(CShort(mnTemplateTarget))
        oWriter.Write(CShort(mnOptionsClass))
        oWriter.Write(If(msTradePlanBase, ""))
        oWriter.Write(mbLongSide)
        oWriter.Write(mbCloseAllOnComplete)
        oWriter.Write(mbStarted)
        oWriter.Write(mbCompleted)
        oWriter.Write(mdStartDate.ToOADate)
        oWriter.Write(mdCompletedDate.ToOADate)
        oWriter.Write(mnCurrentStep)
        oWriter.Write(mnPreviousStep)
        oWriter.Write(mfInitialQuantity)
        oWriter.Write(mlistSteps.Count)
        For Each oStep As ITradeStep In mlistSteps
            oStep.ToBinary(oWriter)
        Next
        moOptionFinderSettings.ToBinary(oWriter)
        moOptionSearchSettings.ToBinary(oWriter)
    End Sub

    Public Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader) Implements ITradePlan.FromBinary
        Dim nCount As Integer, oStep As ITradeStep
        msAccountName = sAccountName
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        msTPExchange = sTPExchange
        mnTemplateTarget = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
        mnOptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
        msTradePlanBase = oReader.ReadString
        mbLongSide = oReader.ReadBoolean
        mbCloseAllOnComplete = oReader.ReadBoolean
        mbStarted = oReader.ReadBoolean
        mbCompleted = oReader.ReadBoolean
        mdStartDate = Date.FromOADate(oReader.ReadDouble)
        mdCompletedDate = Date.FromOADate(oReader.ReadDouble)
        mnCurrentStep = oReader.ReadInt32
        mnPreviousStep = oReader.ReadInt32
        mfInitialQuantity = oReader.ReadSingle
        mlistSteps.Clear()
        nCount = oReader.ReadInt32
        For nIndex As Integer = 0 To nCount - 1
            oStep = New CTradeStep
            oStep.FromBinary(oReader, colStops, oOTUtility)
            mlistSteps.Add(oStep)
        Next
        IdentifyLegs()
        moOptionFinderSettings = New COptionFinderSettings
        moOptionFinderSettings.FromBinary(oReader)
        moOptionSearchSettings = New COptionSearchSettings
        moOptionSearchSettings.FromBinary(oReader)
    End Sub

#End Region

#Region " Steps "

    Public Sub AddTradeStep(ByVal oTradeStep As ITradeStep) Implements ITradePlan.AddTradeStep
        mlistSteps.Add(oTradeStep)
    End Sub

    ''' <summary>
    ''' Inserts the step and moves every reference to a step at or after nIndex one on.
    ''' </summary>
    Public Sub InsertTradeStep(ByVal nIndex As Integer, ByVal oNewStep As ITradeStep) Implements ITradePlan.InsertTradeStep
        For Each oStep As ITradeStep In mlistSteps
            For Each oCondition As ITradeCondition In oStep.Conditions
                If oCondition.NextStep >= nIndex AndAlso oCondition.NextStep > 0 Then oCondition.NextStep += 1
            Next
        Next
        mlistSteps.Insert(nIndex, oNewStep)
        If mnCurrentStep >= nIndex AndAlso mbStarted Then mnCurrentStep += 1
    End Sub

    ''' <summary>
    ''' Removes the step; references to it go to 0 (the plan ends), later ones move one back.
    ''' </summary>
    Public Sub RemoveTradeStep(ByVal nIndex As Integer) Implements ITradePlan.RemoveTradeStep
        mlistSteps.RemoveAt(nIndex)
        For Each oStep As ITradeStep In mlistSteps
            For Each oCondition As ITradeCondition In oStep.Conditions
                If oCondition.NextStep = nIndex Then
                    oCondition.NextStep = 0
                ElseIf oCondition.NextStep > nIndex Then
                    oCondition.NextStep -= 1
                End If
            Next
        Next
        If mnCurrentStep > nIndex Then mnCurrentStep -= 1
        If mnCurrentStep >= mlistSteps.Count Then mnCurrentStep = Math.Max(mlistSteps.Count - 1, 0)
    End Sub

    Public Sub UpdateNextStep(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal nNextStep As Integer) Implements ITradePlan.UpdateNextStep
        mlistSteps(nStepIndex).Conditions(nConditionIndex).NextStep = nNextStep
    End Sub

    ''' <summary>How many conditions lead to step nNextStep.</summary>
    Public Function GetReferenceCount(ByVal nNextStep As Integer) As Integer Implements ITradePlan.GetReferenceCount
        Return mlistSteps.Sum(Function(s) s.Conditions.Where(Function(c) c.NextStep = nNextStep).Count)
    End Function

    ''' <summary>"Step 2 (started 3/4/2024)": the step's number and where it stands.</summary>
    Public Function GetStepSummary(ByVal nStep As Integer) As String Implements ITradePlan.GetStepSummary
        Dim oStep As ITradeStep = mlistSteps(nStep)
        Dim sSummary As String = TL("Step %1", nStep + 1)
        If oStep.Completed Then
            sSummary &= " (" & TL("completed %1", oStep.CompletedDate.ToShortDateString) & ")"
        ElseIf oStep.Started Then
            sSummary &= " (" & TL("started %1", oStep.StartDate.ToShortDateString) & ")"
        ElseIf nStep = mlistSteps.Count - 1 AndAlso oStep.Conditions.Count = 0 Then
            sSummary &= " (" & TL("end of plan") & ")"
        End If
        Return sSummary
    End Function

#End Region

#Region " Legs "

    Private Iterator Function AllOrders() As IEnumerable(Of Tuple(Of Integer, Integer, Integer, ITradePlanOrder))
        For nStep As Integer = 0 To mlistSteps.Count - 1
            For nCondition As Integer = 0 To mlistSteps(nStep).Conditions.Count - 1
                Dim listOrders As List(Of ITradePlanOrder) = mlistSteps(nStep).Conditions(nCondition).Orders
                For nOrder As Integer = 0 To listOrders.Count - 1
                    Yield Tuple.Create(nStep, nCondition, nOrder, listOrders(nOrder))
                Next
            Next
        Next
    End Function

    ''' <summary>
    ''' The instrument an order trades, as its leg is known: the underlying (or a pair's side), or an
    ''' option contract, or an option setting (roll, expiration, in the money, offset).
    ''' </summary>
    Private Shared Function LegKey(ByVal oOrder As ITradePlanOrder) As String
        Select Case oOrder.OrderClass
            Case IOrder.enuOrderClass.enuCall, IOrder.enuOrderClass.enuPut
                If oOrder.OptionContract IsNot Nothing Then Return "O:" & oOrder.OptionContract.Symbol
                Return "G:" & CInt(oOrder.OrderClass) & ":" & oOrder.OptionRoll & ":" & oOrder.OptionExpiration & ":" & oOrder.OptionITM & ":" & oOrder.OptionOffsetAmount & ":" & oOrder.UseWeeklyOptions
            Case Else
                Return "U:" & CInt(oOrder.OrderClass)
        End Select
    End Function

    ''' <summary>
    ''' Numbers the legs from 0 in the order the plan first trades them; orders of one instrument
    ''' share a leg.
    ''' </summary>
    Public Sub IdentifyLegs() Implements ITradePlan.IdentifyLegs
        Dim colLegs As New Dictionary(Of String, Integer)
        For Each t In AllOrders()
            Dim sKey As String = LegKey(t.Item4)
            If Not colLegs.ContainsKey(sKey) Then colLegs.Add(sKey, colLegs.Count)
            t.Item4.LegID = colLegs(sKey)
        Next
        mnLegCount = colLegs.Count
    End Sub

    Public Function GetLegID(ByVal oTPOrder As ITradePlanOrder) As Integer Implements ITradePlan.GetLegID
        Dim sKey As String = LegKey(oTPOrder)
        For Each t In AllOrders()
            If t.Item4 IsNot oTPOrder AndAlso LegKey(t.Item4) = sKey Then Return t.Item4.LegID
        Next
        Return mnLegCount
    End Function

    ''' <summary>The leg of the underlying's orders, -1 where the plan trades none.</summary>
    Public Function UnderlyerLegID() As Integer Implements ITradePlan.UnderlyerLegID
        For Each t In AllOrders()
            If t.Item4.OrderClass = IOrder.enuOrderClass.enuStockFuture Then Return t.Item4.LegID
        Next
        Return -1
    End Function

    Public Function LegOrders(ByVal nLegID As Integer, ByVal bAll As Boolean, ByVal bSubmitted As Boolean, ByVal bExecuted As Boolean) As List(Of ITradePlanOrder) Implements ITradePlan.LegOrders
        Return AllOrders.Select(Function(t) t.Item4).Where(Function(o) o.LegID = nLegID AndAlso (bAll OrElse (bSubmitted AndAlso o.OrderSubmitted) OrElse (bExecuted AndAlso o.OrderFilled))).ToList
    End Function

    Public Function FirstOrder(ByVal nLegID As Integer, ByRef nStepIndex As Integer, ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As ITradePlanOrder Implements ITradePlan.FirstOrder
        For Each t In AllOrders()
            If t.Item4.LegID = nLegID Then
                nStepIndex = t.Item1 : nConditionIndex = t.Item2 : nOrderIndex = t.Item3
                Return t.Item4
            End If
        Next
        Return Nothing
    End Function

    Public Function FirstOrderInLeg(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer) As Boolean Implements ITradePlan.FirstOrderInLeg
        Dim nFirstStep, nFirstCondition, nFirstOrder As Integer
        Dim oOrder As ITradePlanOrder = mlistSteps(nStep).Conditions(nCondition).Orders(nOrder)
        FirstOrder(oOrder.LegID, nFirstStep, nFirstCondition, nFirstOrder)
        Return nFirstStep = nStep AndAlso nFirstCondition = nCondition AndAlso nFirstOrder = nOrder
    End Function

    ''' <summary>
    ''' The signed size of an order: a percent of the initial quantity (or its quantity), bought or
    ''' covered counting up, sold or shorted down.
    ''' </summary>
    Private Function SignedPercent(ByVal oOrder As ITradePlanOrder) As Single
        Dim fPercent As Single = If(oOrder.QuantityPercent > 0, oOrder.QuantityPercent, If(mfInitialQuantity > 0, oOrder.Quantity / mfInitialQuantity * 100.0!, oOrder.Quantity))
        Return If(CTradePlanUtils.IsBuyAction(oOrder.OrderAction), fPercent, -fPercent)
    End Function

    ''' <summary>
    ''' Each leg's signed percent held on reaching step nStep: what the orders of the steps before
    ''' it add up to (one condition a step, the first that leads on).
    ''' </summary>
    Private Function ExpectedPercents(ByVal nStep As Integer) As Dictionary(Of Integer, Tuple(Of Single, ITradePlanOrder))
        Dim colLegs As New Dictionary(Of Integer, Tuple(Of Single, ITradePlanOrder))
        For nIndex As Integer = 0 To Math.Min(nStep, mlistSteps.Count) - 1
            For Each oCondition As ITradeCondition In mlistSteps(nIndex).Conditions
                For Each oOrder As ITradePlanOrder In oCondition.Orders
                    Dim fHeld As Single = If(colLegs.ContainsKey(oOrder.LegID), colLegs(oOrder.LegID).Item1, 0)
                    colLegs(oOrder.LegID) = Tuple.Create(fHeld + SignedPercent(oOrder), oOrder)
                Next
                If oCondition.Orders.Count > 0 Then Exit For
            Next
        Next
        Return colLegs
    End Function

    ''' <summary>The legs held on reaching step nStep, with their side and percent.</summary>
    Public Function GetExpectedLegs(ByVal nStep As Integer, ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Dictionary(Of Integer, IOrderClassInfo) Implements ITradePlan.GetExpectedLegs
        Dim colLegs As New Dictionary(Of Integer, IOrderClassInfo)
        For Each oPair In ExpectedPercents(nStep)
            If Math.Abs(oPair.Value.Item1) < 0.0001 Then Continue For
            Dim oOrder As ITradePlanOrder = oPair.Value.Item2
            Dim oInfo As IOrderClassInfo = New COrderClassInfo
            oInfo.LegID = oPair.Key
            oInfo.OrderClass = oOrder.OrderClass
            oInfo.OptionContract = If(oOrder.OptionContract, If(oDP IsNot Nothing AndAlso nRec >= 0, oOrder.GetOptionContract(oDP, nRec), Nothing))
            oInfo.OptionITM = oOrder.OptionITM
            oInfo.OptionExpiration = oOrder.OptionExpiration
            oInfo.OptionOffsetAmount = oOrder.OptionOffsetAmount
            oInfo.OptionRoll = oOrder.OptionRoll
            oInfo.QuantityPercent = oPair.Value.Item1
            oInfo.IsLong = oPair.Value.Item1 > 0
            oInfo.IsLeg = True
            colLegs.Add(oPair.Key, oInfo)
        Next
        Return colLegs
    End Function

    Public Function GetExpectedLegQuantity(ByVal nLegID As Integer, ByVal nStep As Integer) As Single Implements ITradePlan.GetExpectedLegQuantity
        Dim colLegs = ExpectedPercents(nStep)
        If Not colLegs.ContainsKey(nLegID) Then Return 0
        Return colLegs(nLegID).Item1 * mfInitialQuantity / 100.0!
    End Function

    ''' <summary>The contract that the leg's last submitted order traded.</summary>
    Public Function GetOptionFromPriorLegOrder(ByVal nLegID As Integer) As IOption Implements ITradePlan.GetOptionFromPriorLegOrder
        Dim oOrder As ITradePlanOrder = LegOrders(nLegID, False, True, True).LastOrDefault(Function(o) o.OptionContract IsNot Nothing)
        Return If(oOrder Is Nothing, Nothing, oOrder.OptionContract)
    End Function

    Public Sub SetOptionContractForLeg(ByVal oOption As IOption, ByVal nLegID As Integer) Implements ITradePlan.SetOptionContractForLeg
        For Each oOrder As ITradePlanOrder In LegOrders(nLegID, True, False, False)
            oOrder.OptionContract = oOption
        Next
    End Sub

    ''' <summary>Gives the orders of the same leg the source order's option settings.</summary>
    Public Sub CopyLegInfo(ByVal oTPOrderSource As ITradePlanOrder) Implements ITradePlan.CopyLegInfo
        For Each oOrder As ITradePlanOrder In LegOrders(oTPOrderSource.LegID, True, False, False)
            If oOrder Is oTPOrderSource Then Continue For
            oOrder.OrderClass = oTPOrderSource.OrderClass
            oOrder.OptionContract = oTPOrderSource.OptionContract
            oOrder.OptionRoll = oTPOrderSource.OptionRoll
            oOrder.OptionExpiration = oTPOrderSource.OptionExpiration
            oOrder.OptionITM = oTPOrderSource.OptionITM
            oOrder.OptionOffset = oTPOrderSource.OptionOffset
            oOrder.OptionOffsetAmount = oTPOrderSource.OptionOffsetAmount
            oOrder.UseWeeklyOptions = oTPOrderSource.UseWeeklyOptions
        Next
    End Sub

    Public Function LastExecutedOrder(ByVal nLegID As Integer) As ITradePlanOrder Implements ITradePlan.LastExecutedOrder
        Return LegOrders(nLegID, False, False, True).OrderBy(Function(o) o.DateExecuted).LastOrDefault
    End Function

    ''' <summary>
    ''' The price of the leg's last fill; where nothing was filled, the close at nEndRec.
    ''' </summary>
    Public Function GetRecentOrderLevel(ByVal nLegID As Integer, ByVal oDP As CNSDPBase, ByVal nEndRec As Integer) As Double Implements ITradePlan.GetRecentOrderLevel
        Dim oOrder As ITradePlanOrder = If(nLegID >= 0, LastExecutedOrder(nLegID), Nothing)
        If oOrder IsNot Nothing AndAlso oOrder.ExecutedPrice > 0 Then Return oOrder.ExecutedPrice
        If oDP IsNot Nothing AndAlso nEndRec >= 0 AndAlso nEndRec < oDP.NumRec Then Return oDP.Close(nEndRec)
        Return 0
    End Function

#End Region

#Region " Direction, size "

    ''' <summary>
    ''' Turns the plan to the side of nAction: opening orders buy (or short) and closing orders sell
    ''' (or cover) accordingly, and script rules are turned round where the side changes.
    ''' </summary>
    Public Sub SetPlanDirection(ByVal nAction As IOrder.enuOrderAction) Implements ITradePlan.SetPlanDirection
        Dim bLong As Boolean = CTradePlanUtils.IsBuyAction(nAction)
        If bLong <> mbLongSide Then InvertVBA()
        mbLongSide = bLong
        For Each t In AllOrders()
            If t.Item4.OrderClass = IOrder.enuOrderClass.enuStockFuture OrElse t.Item4.OrderClass >= IOrder.enuOrderClass.enuSpread Then
                t.Item4.OrderAction = CTradePlanUtils.ActionForSide(t.Item4.OrderAction, bLong)
            End If
        Next
    End Sub

    ''' <summary>Turns one leg (the leg of the given order) to the side of nAction.</summary>
    Public Sub SetLegDirection(ByVal nAction As IOrder.enuOrderAction, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer) Implements ITradePlan.SetLegDirection
        Dim oSource As ITradePlanOrder = mlistSteps(nStep).Conditions(nCondition).Orders(nOrder)
        Dim bLong As Boolean = CTradePlanUtils.IsBuyAction(nAction)
        For Each oOrder As ITradePlanOrder In LegOrders(oSource.LegID, True, False, False)
            oOrder.OrderAction = CTradePlanUtils.ActionForSide(oOrder.OrderAction, bLong)
        Next
    End Sub

    Public Sub InvertVBA() Implements ITradePlan.InvertVBA
        For Each oStep As ITradeStep In mlistSteps
            For Each oCondition As ITradeCondition In oStep.Conditions
                If Not String.IsNullOrEmpty(oCondition.VBARule) Then oCondition.VBARule = CVBAUtils.InvertVBAFormula(oCondition.VBARule)
            Next
        Next
    End Sub

    ''' <summary>
    ''' A pair's second leg trades fRatio units a unit of the first: its orders' quantities scale by
    ''' the ratio.
    ''' </summary>
    Public Sub ApplySpreadRatio(ByVal fRatio As Single) Implements ITradePlan.ApplySpreadRatio
        If fRatio <= 0 Then Exit Sub
        For Each t In AllOrders()
            If t.Item4.OrderClass = IOrder.enuOrderClass.enuSpreadB AndAlso t.Item4.Quantity > 0 Then
                t.Item4.Quantity = CSng(Math.Round(t.Item4.Quantity * fRatio))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes the plan ready for one more order at its current step: with bPopulateOrder an order
    ''' condition with one order (on oOption where given) that leads to the following step; the plan
    ''' always ends in a step with no conditions after the current one.
    ''' </summary>
    Public Sub ExtendPlan(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal bPopulateOrder As Boolean, ByVal oOption As IOption) Implements ITradePlan.ExtendPlan
        If mlistSteps.Count = 0 Then mlistSteps.Add(New CTradeStep)
        If bPopulateOrder Then
            Dim oCondition As ITradeCondition = New CTradeCondition
            Dim oOrder As ITradePlanOrder = New CTradePlanOrder
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
            oCondition.NextStep = mnCurrentStep + 1
            If oOption IsNot Nothing Then
                oOrder.OrderClass = If(oOption.Call, IOrder.enuOrderClass.enuCall, IOrder.enuOrderClass.enuPut)
                oOrder.OptionContract = oOption
            Else
                oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture
            End If
            oOrder.OrderAction = If(mbLongSide, IOrder.enuOrderAction.Buy, IOrder.enuOrderAction.SellShort)
            oOrder.OrderType = IOrder.enuOrderType.Market
            oOrder.OrderTIF = IOrder.enuTimeInForce.Day
            oOrder.OrderRoute = If(oOrderSupport Is Nothing, COrderUtils.DefaultRoute, oOrderSupport.DefaultRoute)
            oOrder.QuantityPercent = 100
            oCondition.Orders.Add(oOrder)
            mlistSteps(mnCurrentStep).Conditions.Add(oCondition)
            IdentifyLegs()
        End If
        If mlistSteps.Count - 1 <= mnCurrentStep OrElse mlistSteps(mlistSteps.Count - 1).Conditions.Count > 0 Then
            mlistSteps.Add(New CTradeStep)
        End If
    End Sub

    ''' <summary>
    ''' The initial quantity a plan needs so that a position of fNewQuantity is whole percents of it:
    ''' the larger of the two.
    ''' </summary>
    Public Function DetermineInitialQuantity(ByVal fNewQuantity As Single) As Single Implements ITradePlan.DetermineInitialQuantity
        Return Math.Max(Math.Abs(fNewQuantity), mfInitialQuantity)
    End Function

    Public Function HasOptionOrders() As Boolean Implements ITradePlan.HasOptionOrders
        Return AllOrders.Any(Function(t) t.Item4.OrderClass = IOrder.enuOrderClass.enuCall OrElse t.Item4.OrderClass = IOrder.enuOrderClass.enuPut)
    End Function

    ''' <summary>Orders not yet sent in the conditions of the current step.</summary>
    Public Function HasOrdersToSubmit() As Boolean Implements ITradePlan.HasOrdersToSubmit
        If mnCurrentStep < 0 OrElse mnCurrentStep >= mlistSteps.Count Then Return False
        Return mlistSteps(mnCurrentStep).Conditions.Any(Function(c) c.Orders.Any(Function(o) Not o.OrderSubmitted AndAlso Not o.OrderFilled))
    End Function

    ''' <summary>
    ''' Whether the first step's orders are at the open or the close (entry) and whether the later
    ''' steps' are (exit).
    ''' </summary>
    Public Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean) Implements ITradePlan.GetEntryExitOrderTypes
        For Each t In AllOrders()
            Dim bOpen As Boolean = t.Item4.OrderType = IOrder.enuOrderType.MarketOnOpen
            Dim bClose As Boolean = t.Item4.OrderType = IOrder.enuOrderType.NSEOrderTypeMarketOnClose
            If t.Item1 = 0 Then
                bMOOEntry = bMOOEntry Or bOpen
                bMOCEntry = bMOCEntry Or bClose
            Else
                bMOOExit = bMOOExit Or bOpen
                bMOCExit = bMOCExit Or bClose
            End If
        Next
    End Sub

#End Region

#Region " Copy, compare, clean "

    Public Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlan Implements ITradePlan.Clone
        Dim oClone As CTradePlan = CType(MemberwiseClone(), CTradePlan)
        oClone.mlistSteps = New List(Of ITradeStep)
        For Each oStep As ITradeStep In mlistSteps
            oClone.mlistSteps.Add(oStep.Clone(colStops, oOTUtility))
        Next
        If moOptionFinderSettings IsNot Nothing Then oClone.moOptionFinderSettings = moOptionFinderSettings.Clone
        If moOptionSearchSettings IsNot Nothing Then oClone.moOptionSearchSettings = moOptionSearchSettings.Clone
        Return oClone
    End Function

    Public Function CompareTo(ByVal oTradePlan As ITradePlan, ByVal bInvertVBAFormulae As Boolean) As Integer Implements ITradePlan.CompareTo
        Dim nCompare As Integer
        If oTradePlan Is Nothing Then Return 1
        nCompare = mfInitialQuantity.CompareTo(oTradePlan.InitialQuantity)
        If nCompare = 0 Then nCompare = mbCloseAllOnComplete.CompareTo(oTradePlan.CloseAllOnComplete)
        If nCompare = 0 Then nCompare = mlistSteps.Count.CompareTo(oTradePlan.Steps.Count)
        If nCompare <> 0 Then Return nCompare
        For nIndex As Integer = 0 To mlistSteps.Count - 1
            nCompare = mlistSteps(nIndex).CompareTo(oTradePlan.Steps(nIndex), bInvertVBAFormulae)
            If nCompare <> 0 Then Return nCompare
        Next
        Return 0
    End Function

    ''' <summary>Clears what became of the plan, its steps and orders.</summary>
    Public Sub Clean() Implements ITradePlan.Clean
        For Each oStep As ITradeStep In mlistSteps
            If Not mbStarted Then oStep.Clean()
        Next
        If Not mbStarted Then
            mnCurrentStep = 0
            mnPreviousStep = 0
            mbCompleted = False
        End If
    End Sub

    ''' <summary>
    ''' Every condition of a step needs its stop made (the stops the plan names, through colStops and
    ''' the utility): False where one could not be made.
    ''' </summary>
    Public Function EnsureConditions(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As Boolean Implements ITradePlan.EnsureConditions
        Dim bOK As Boolean = True
        For Each oStep As ITradeStep In mlistSteps
            For Each oCondition As ITradeCondition In oStep.Conditions
                If oCondition.Stop Is Nothing AndAlso Not String.IsNullOrEmpty(oCondition.StopInfo.sName) AndAlso oCondition.VirtualType = ITradeCondition.enuVirtualType.enuNone Then
                    If colStops IsNot Nothing AndAlso oOTUtility IsNot Nothing AndAlso colStops.ContainsKey(oCondition.StopInfo.sName) Then
                        oCondition.Stop = oOTUtility.CreateStop(CStr(colStops(oCondition.StopInfo.sName)))
                    End If
                    bOK = bOK AndAlso oCondition.Stop IsNot Nothing
                End If
            Next
        Next
        Return bOK
    End Function

#End Region

#Region " Validation "

    ''' <summary>
    ''' A plan needs steps, each valid, and conditions that lead to steps of the plan; orders of an
    ''' option leg warn (bOptionOrderWarning) where the broker takes no options.
    ''' </summary>
    Public Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderWarning As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlan.Validate
        nError = ITradePlan.enuValidationError.enuNoError
        If mlistSteps.Count = 0 Then
            nError = ITradePlan.enuValidationError.enuNoStepsError
            sError = TL("The trade plan has no steps.")
            Return False
        End If
        For nStep As Integer = 0 To mlistSteps.Count - 1
            For nCondition As Integer = 0 To mlistSteps(nStep).Conditions.Count - 1
                If Not ValidateCondition(mnSymbolType, nStep, nCondition, oOrderSupport, bOptionOrderWarning, nError, sError) Then Return False
            Next
        Next
        Return True
    End Function

    Public Function ValidateCondition(ByVal nUnderlyerSymbolType As enuSymbolType, ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderWarning As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlan.ValidateCondition
        Dim oCondition As ITradeCondition = mlistSteps(nStepIndex).Conditions(nConditionIndex)
        If oCondition.NextStep < 0 OrElse oCondition.NextStep >= mlistSteps.Count OrElse (oCondition.NextStep > 0 AndAlso oCondition.NextStep <= nStepIndex) Then
            nError = ITradePlan.enuValidationError.enuNextStepError
            sError = TL("Step %1, condition %2: the next step must be a later step of the plan.", nStepIndex + 1, nConditionIndex + 1)
            Return False
        End If
        If Not oCondition.ValidateCondition(nStepIndex, nConditionIndex, mlistSteps.Count, CustomPlan, sError) Then
            nError = If(oCondition.Orders.Count = 0, ITradePlan.enuValidationError.enuOrderError, ITradePlan.enuValidationError.enuConditionError)
            Return False
        End If
        For Each oOrder As ITradePlanOrder In oCondition.Orders
            If (oOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse oOrder.OrderClass = IOrder.enuOrderClass.enuPut) AndAlso oOrderSupport IsNot Nothing AndAlso Not oOrderSupport.SymbolTypeSupported(enuSymbolType.Option) Then
                bOptionOrderWarning = True
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Validate, with the plan's symbol and (where asked) a quantity to trade; a plan whose symbol
    ''' type the broker takes.
    ''' </summary>
    Public Function ValidateForExecution(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nMode As enuMode, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlan.ValidateForExecution
        Dim bWarning As Boolean
        If String.IsNullOrEmpty(msSymbol) Then
            nError = ITradePlan.enuValidationError.enuTradePlanError
            sError = TL("The trade plan has no symbol.")
            Return False
        End If
        If bValidateQuantity AndAlso mfInitialQuantity <= 0 AndAlso AllOrders.Any(Function(t) t.Item4.QuantityPercent > 0) Then
            nError = ITradePlan.enuValidationError.enuTradePlanError
            sError = TL("The trade plan has no quantity.")
            Return False
        End If
        If oOrderSupport IsNot Nothing AndAlso Not oOrderSupport.SymbolTypeSupported(mnSymbolType) Then
            nError = ITradePlan.enuValidationError.enuTradePlanError
            sError = TL("The broker does not trade this kind of symbol.")
            Return False
        End If
        Return Validate(oOrderSupport, bWarning, nError, sError)
    End Function

    ''' <summary>Data is current where the profile's last bar is today's (or later).</summary>
    Public Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility) As Boolean Implements ITradePlan.ValidateCurrentData
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Return False
        Return oDP.Date(oDP.NumRec - 1).Date >= Date.Today
    End Function

    Public Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility, ByVal oCondition As ITradeCondition) As Boolean Implements ITradePlan.ValidateCurrentData
        If oCondition IsNot Nothing AndAlso Not oCondition.NeedsCurrentData Then Return True
        Return ValidateCurrentData(oDP, oOTUtility)
    End Function

    Public Function IsBeingAdjusted() As Boolean Implements ITradePlan.IsBeingAdjusted
        Return mlistSteps.Any(Function(s) s.Conditions.Any(Function(c) c.Adjusting OrElse c.Orders.Any(Function(o) o.Adjusting)))
    End Function

#End Region

    ''' <summary>
    ''' What the chart shows of the plan: the record of each step's start, the orders of the current
    ''' step with their levels at nEndRec, and its stops with their levels.
    ''' </summary>
    Public Function GetStateInfo(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal colPositions As List(Of CPositionInfo), ByVal bEditMode As Boolean, ByVal fAdjusterValue As Single, ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nEndRec As Integer, ByVal dEndDate As Date, ByVal dLastClose As Double) As ITradePlan.TypeTradePlanState Implements ITradePlan.GetStateInfo
        Dim tState As ITradePlan.TypeTradePlanState
        Dim nStepStart As Integer = -1
        tState.tSymbolInfo.sSymbol = msSymbol
        tState.tSymbolInfo.sCountry = msCountry
        tState.tSymbolInfo.sExchange = msExchange
        tState.tSymbolInfo.nSymbolType = mnSymbolType
        tState.nPeriodicity = mnPeriodicity
        tState.nCompression = mnCompression
        tState.bLong = mbLongSide
        tState.bCompleted = mbCompleted
        tState.bActive = mbStarted AndAlso Not mbCompleted
        tState.bPending = Not mbStarted
        tState.bEditMode = bEditMode
        tState.sAccountName = msAccountName
        tState.sTPExchange = msTPExchange
        tState.nCurrentStep = nCurrentStep
        tState.colPositions = colPositions
        tState.bInPosition = colPositions IsNot Nothing AndAlso colPositions.Count > 0
        tState.bOptionsOnly = HasOptionOrders() AndAlso UnderlyerLegID() < 0
        tState.fUnderlyerLevel = CSng(dLastClose)
        tState.fEntryLevel = CSng(GetRecentOrderLevel(UnderlyerLegID, oDP, nEndRec))
        For Each oStep As ITradeStep In mlistSteps
            tState.AddStepRecord(If(oStep.Started AndAlso oDP IsNot Nothing, CTradePlanUtils.GetStepStartRec(oStep, oDP), -1))
        Next
        If nCurrentStep < 0 OrElse nCurrentStep >= mlistSteps.Count OrElse oDP Is Nothing Then Return tState
        nStepStart = If(mlistSteps(nCurrentStep).Started, CTradePlanUtils.GetStepStartRec(mlistSteps(nCurrentStep), oDP), nEndRec)
        For nCondition As Integer = 0 To mlistSteps(nCurrentStep).Conditions.Count - 1
            Dim oCondition As ITradeCondition = mlistSteps(nCurrentStep).Conditions(nCondition)
            If oCondition.Stop IsNot Nothing Then
                Dim tVirtual As ITradePlan.TypeTradePlanStateVirtual
                Dim nExitRec As Integer, dCurrent, dNext As Double, bActive As Boolean, fThreshold As Single, nExitCode As Integer, bDirection As Boolean
                oCondition.TestStop(oDP, oIndicatorLib, mbLongSide, Math.Max(nStepStart, 1), tState.fEntryLevel, Nothing, Nothing, If(colPositions, New List(Of CPositionInfo)).ToArray, nExitRec, dCurrent, dNext, bActive, fThreshold, nExitCode, bDirection)
                tVirtual.nStepIndex = nCurrentStep
                tVirtual.nConditionIndex = nCondition
                tVirtual.sAbbreviation = oCondition.Stop.ShortName
                tVirtual.fCurrentLevel = CSng(dCurrent)
                tVirtual.fNextLevel = CSng(dNext)
                tVirtual.fCurrentThreshold = fThreshold
                tVirtual.fNextThreshold = fThreshold
                tVirtual.bActive = bActive
                tVirtual.bLossType = oCondition.Stop.StopLossType
                tVirtual.bPriceBased = oCondition.Stop.PriceBased
                tVirtual.bHasOrderTie = oCondition.Orders.Count > 0
                tState.AddVirtual(tVirtual)
            End If
            For nOrder As Integer = 0 To oCondition.Orders.Count - 1
                Dim oOrder As ITradePlanOrder = oCondition.Orders(nOrder)
                Dim oDetails As CTypePlaceOrderDetails = Nothing
                Dim tOrder As ITradePlan.TypeTradePlanStateOrder
                COrderUtils.GetOrderLevels(oOrder, oDP, nEndRec, tState.fEntryLevel, dLastClose, oDetails)
                tOrder.sAbbreviation = COrderUtils.OrderAbbreviation(oOrder.OrderType)
                tOrder.nOrderType = oOrder.OrderType
                tOrder.nStepIndex = nCurrentStep
                tOrder.nConditionIndex = nCondition
                tOrder.nOrderIndex = nOrder
                If oDetails IsNot Nothing Then
                    tOrder.fStopLevel = CSng(oDetails.dStopPrice)
                    tOrder.fLimitLevel = CSng(oDetails.dLimitPrice)
                End If
                tOrder.bSubmitted = oOrder.OrderSubmitted
                tOrder.bFilled = oOrder.OrderFilled
                tOrder.bPriceBased = tOrder.fStopLevel > 0 OrElse tOrder.fLimitLevel > 0
                tOrder.bEntry = CTradePlanUtils.IsOpeningAction(oOrder.OrderAction)
                tState.AddOrder(tOrder)
            Next
        Next
        Return tState
    End Function

#Region " Properties "

    Public Property TemplateTarget() As ITradePlanTemplate.enuTemplateTarget Implements ITradePlan.TemplateTarget
        Get
            Return mnTemplateTarget
        End Get
        Set(value As ITradePlanTemplate.enuTemplateTarget)
            mnTemplateTarget = value
        End Set
    End Property
    Public Property OptionsClass() As ITradePlanTemplate.enuOptionsClass Implements ITradePlan.OptionsClass
        Get
            Return mnOptionsClass
        End Get
        Set(value As ITradePlanTemplate.enuOptionsClass)
            mnOptionsClass = value
        End Set
    End Property
    Public Property AccountName() As String Implements ITradePlan.AccountName
        Get
            Return msAccountName
        End Get
        Set(value As String)
            msAccountName = value
        End Set
    End Property
    Public Property Symbol() As String Implements ITradePlan.Symbol
        Get
            Return msSymbol
        End Get
        Set(value As String)
            msSymbol = value
        End Set
    End Property
    Public Property Country() As String Implements ITradePlan.Country
        Get
            Return msCountry
        End Get
        Set(value As String)
            msCountry = value
        End Set
    End Property
    Public Property Exchange() As String Implements ITradePlan.Exchange
        Get
            Return msExchange
        End Get
        Set(value As String)
            msExchange = value
        End Set
    End Property
    Public Property SymbolType() As enuSymbolType Implements ITradePlan.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(value As enuSymbolType)
            mnSymbolType = value
        End Set
    End Property
    Public Property Periodicity() As enuPeriodicity Implements ITradePlan.Periodicity
        Get
            Return mnPeriodicity
        End Get
        Set(value As enuPeriodicity)
            mnPeriodicity = value
        End Set
    End Property
    Public Property Compression() As Short Implements ITradePlan.Compression
        Get
            Return mnCompression
        End Get
        Set(value As Short)
            mnCompression = value
        End Set
    End Property
    Public Property TPExchange() As String Implements ITradePlan.TPExchange
        Get
            Return msTPExchange
        End Get
        Set(value As String)
            msTPExchange = value
        End Set
    End Property
    Public Property LongSide() As Boolean Implements ITradePlan.LongSide
        Get
            Return mbLongSide
        End Get
        Set(value As Boolean)
            mbLongSide = value
        End Set
    End Property
    ''' <summary>A plan that no template gave (its base is "Custom" or none).</summary>
    Public ReadOnly Property CustomPlan() As Boolean Implements ITradePlan.CustomPlan
        Get
            Return String.IsNullOrEmpty(msTradePlanBase) OrElse String.Compare(msTradePlanBase, CUSTOM_PLAN, True) = 0
        End Get
    End Property
    Public Property CloseAllOnComplete() As Boolean Implements ITradePlan.CloseAllOnComplete
        Get
            Return mbCloseAllOnComplete
        End Get
        Set(value As Boolean)
            mbCloseAllOnComplete = value
        End Set
    End Property
    Public Property Started() As Boolean Implements ITradePlan.Started
        Get
            Return mbStarted
        End Get
        Set(value As Boolean)
            mbStarted = value
        End Set
    End Property
    Public Property StartDate() As Date Implements ITradePlan.StartDate
        Get
            Return mdStartDate
        End Get
        Set(value As Date)
            mdStartDate = value
        End Set
    End Property
    Public Property Completed() As Boolean Implements ITradePlan.Completed
        Get
            Return mbCompleted
        End Get
        Set(value As Boolean)
            mbCompleted = value
        End Set
    End Property
    Public Property CompletedDate() As Date Implements ITradePlan.CompletedDate
        Get
            Return mdCompletedDate
        End Get
        Set(value As Date)
            mdCompletedDate = value
        End Set
    End Property
    Public Property ProcessedDate() As Date Implements ITradePlan.ProcessedDate
        Get
            Return mdProcessedDate
        End Get
        Set(value As Date)
            mdProcessedDate = value
        End Set
    End Property
    Public Property InitialQuantity() As Single Implements ITradePlan.InitialQuantity
        Get
            Return mfInitialQuantity
        End Get
        Set(value As Single)
            mfInitialQuantity = value
        End Set
    End Property
    Public Property CurrentStep() As Integer Implements ITradePlan.CurrentStep
        Get
            Return mnCurrentStep
        End Get
        Set(value As Integer)
            mnCurrentStep = value
        End Set
    End Property
    Public Property PreviousStep() As Integer Implements ITradePlan.PreviousStep
        Get
            Return mnPreviousStep
        End Get
        Set(value As Integer)
            mnPreviousStep = value
        End Set
    End Property
    Public ReadOnly Property Steps() As List(Of ITradeStep) Implements ITradePlan.Steps
        Get
            Return mlistSteps
        End Get
    End Property
    Public ReadOnly Property LegCount() As Integer Implements ITradePlan.LegCount
        Get
            Return mnLegCount
        End Get
    End Property
    Public Property TradePlanBase() As String Implements ITradePlan.TradePlanBase
        Get
            Return msTradePlanBase
        End Get
        Set(value As String)
            msTradePlanBase = value
        End Set
    End Property
    Public Property UpdateInDB() As Boolean Implements ITradePlan.UpdateInDB
        Get
            Return mbUpdateInDB
        End Get
        Set(value As Boolean)
            mbUpdateInDB = value
        End Set
    End Property
    Public Property ReProcess() As Boolean Implements ITradePlan.ReProcess
        Get
            Return mbReProcess
        End Get
        Set(value As Boolean)
            mbReProcess = value
        End Set
    End Property
    Public Property OptionFinderSettings() As IOptionFinderSettings Implements ITradePlan.OptionFinderSettings
        Get
            Return moOptionFinderSettings
        End Get
        Set(value As IOptionFinderSettings)
            moOptionFinderSettings = value
        End Set
    End Property
    Public Property OptionSearchSettings() As IOptionSearchSettings Implements ITradePlan.OptionSearchSettings
        Get
            Return moOptionSearchSettings
        End Get
        Set(value As IOptionSearchSettings)
            moOptionSearchSettings = value
        End Set
    End Property
    Public Property Source() As String Implements ITradePlan.Source
        Get
            Return msSource
        End Get
        Set(value As String)
            msSource = value
        End Set
    End Property

#End Region

End Class
