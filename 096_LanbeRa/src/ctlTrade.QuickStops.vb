' Drives the quick-stops panel of a trade control, where checkboxes and text boxes add, change or
' remove always-active stop conditions on the step shown in ctlNextConditions. InitQuickStops
' reads the step's existing stop conditions and clears any checkbox with no match, with handlers
' detached so clearing does not trigger deletions. AddQuickStop builds a stop condition with one
' exit or cover market order per expected leg. DeleteQuickStop, UpdateQuickStop and
' UpdateQuickStopOrders find those conditions again by case-insensitive stop name plus
' StopAlwaysActive. AdjustLayout stacks the panels top to bottom, unchecks the price-based quick
' stops when the first step has no short option orders, and raises OnLayoutPerformed.
Imports CallaRo
Imports PelviLix
Imports QuariRex

Partial Public Class ctlTrade
    Inherits CallaRo.ctlBase

  ''' <summary>
  ''' Parameterless signatures for the control's events; of these, this file raises only
  ''' OnLayoutPerformed, from AdjustLayout.
  ''' </summary>
  Public Delegate Sub OnSubmitEventHandler()
  Public Delegate Sub OnCancelEventHandler()

  Public Delegate Sub OnCollapseEventHandler()
  Public Delegate Sub OnExpandEventHandler()
  Public Delegate Sub OnLayoutPerformedEventHandler()
  ''' <summary>
  ''' The order added and deleted events pass the index of the affected step.
  ''' </summary>
  Public Delegate Sub OnOrderAddedEventHandler(nStep As Integer)
  Public Delegate Sub OnOrderDeletedEventHandler(nStep As Integer)

  ''' <summary>
  ''' Holds a stop's display name together with a ProgID string; both can be changed after
  ''' construction.
  ''' </summary>
  Public Class CStopInfo
    Private msName As String
    Private msProgID As String

    Public Sub New(sName As String, sProgID As String)
      msName = sName
      msProgID = sProgID
    End Sub

    Public Property Name() As String
      Get
        Return (msName)
      End Get
      Set(Value As String)
        msName = Value
      End Set
    End Property
    Public Property ProgID() As String
      Get
        Return (msProgID)
      End Get
      Set(Value As String)
        msProgID = Value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' Holds the step, condition and order indices for one item; CanHighlight is not set by the
  ''' constructor, so it stays False until assigned.
  ''' </summary>
  Private Class CTag
    Public StepIndex As Integer
    Public ConditionIndex As Integer
    Public OrderIndex As Integer
    Public CanHighlight As Boolean
    Public Sub New(nStepIndex As Integer, nConditionIndex As Integer, nOrderIndex As Integer)
      StepIndex = nStepIndex
      ConditionIndex = nConditionIndex
      OrderIndex = nOrderIndex
    End Sub
  End Class

  ''' <summary>
  ''' Both index arguments are ignored; any condition change just redraws the chart for the data
  ''' provider's current symbol.
  ''' </summary>
  Private Sub ConditionUpdated(nStep As Integer, nCondition As Integer)
    With moDP
      moOTUtility.RefreshChart(.Symbol, .Country, .Exchange, .SymbolType)
    End With
  End Sub

  ''' <summary>
  ''' Account names are sorted with the default string comparer and then appended to cmbAccounts
  ''' without clearing it, so a second call adds the names again. With zero accounts the list stays
  ''' empty and nothing is added.
  ''' </summary>
  Private Sub InitAccounts(oOrderSupport As CallaRo.IOrderSupport)
    Dim aAccounts As New List(Of String)(), i As Integer, sAccount As String

    If oOrderSupport.NumSupportedAccounts > 0 Then
      For i = 0 To oOrderSupport.NumSupportedAccounts - 1
        sAccount = oOrderSupport.GetAccountName(i)
        aAccounts.Add(sAccount)
      Next
    End If

    aAccounts.Sort()
    cmbAccounts.Items.AddRange(aAccounts.ToArray)
  End Sub


  ''' <summary>
  ''' Clears quick-stop checkboxes that have no matching stop condition in the next step. It never
  ''' checks a box, so a checked box stays checked only while its condition exists.
  ''' </summary>
  Private Sub InitQuickStops()
    Dim bActive As Boolean, oTradeStep As ITradeStep, oCondition As ITradeCondition, bSimpleTrailingProfit As Boolean, bFixedLoss As Boolean, _
    bFixedProfit As Boolean, bBelowPrice As Boolean, bAbovePrice As Boolean, bUpTrailing As Boolean, bDownTrailing As Boolean

    ' Handlers are detached first so unchecking a box here does not run its CheckedChanged handler
    ' and delete or add conditions.
    EnableQuickStopUIEvents(False)

    Try
      ' Quick stops apply only to a custom plan that has not started and only when a next step is
      ' selected (Step >= 0); otherwise no box is touched and the panel is hidden.
      bActive = (moTradePlan.Started = False) AndAlso (moTradePlan.CustomPlan = True) AndAlso (ctlNextConditions.Step >= 0)

      If bActive = True Then
        oTradeStep = moTradePlan.Steps(ctlNextConditions.Step)

        ' Sets one flag per stop name. The trailing-profit, up-trailing and down-trailing flags
        ' count only conditions marked StopAlwaysActive, while fixed loss, fixed profit and the
        ' below and above price stops count whatever that setting is. Each pair of names, such as
        ' "Fixed Loss Stop" and "Position Fixed Loss Stop", maps to the same box.
        For Each oCondition In oTradeStep.Conditions
          If oCondition.ConditionType = ITradeCondition.enuConditionType.eStop AndAlso (oCondition.Stop Is Nothing = False) Then
            If StrComp(oCondition.StopInfo.sName, "Simple Trailing Profit Stop", CompareMethod.Text) = 0 _
            OrElse StrComp(oCondition.StopInfo.sName, "Simple Position Trailing Profit Stop", CompareMethod.Text) = 0 Then
              If oCondition.StopAlwaysActive = True Then
                bSimpleTrailingProfit = True
              End If
            ElseIf StrComp(oCondition.StopInfo.sName, "Fixed Loss Stop", CompareMethod.Text) = 0 _
            OrElse StrComp(oCondition.StopInfo.sName, "Position Fixed Loss Stop", CompareMethod.Text) = 0 Then
              bFixedLoss = True
            ElseIf StrComp(oCondition.StopInfo.sName, "Fixed Profit Stop", CompareMethod.Text) = 0 _
            OrElse StrComp(oCondition.StopInfo.sName, "Position Fixed Profit Stop", CompareMethod.Text) = 0 Then
              bFixedProfit = True
            ElseIf StrComp(oCondition.StopInfo.sName, "Below Price Stop", CompareMethod.Text) = 0 Then
              bBelowPrice = True
            ElseIf StrComp(oCondition.StopInfo.sName, "Above Price Stop", CompareMethod.Text) = 0 Then
              bAbovePrice = True
            ElseIf StrComp(oCondition.StopInfo.sName, "Up Trailing Stop", CompareMethod.Text) = 0 Then
              If oCondition.StopAlwaysActive = True Then
                bUpTrailing = True
              End If
            ElseIf StrComp(oCondition.StopInfo.sName, "Down Trailing Stop", CompareMethod.Text) = 0 Then
              If oCondition.StopAlwaysActive = True Then
                bDownTrailing = True
              End If
            End If
          End If
        Next

        If bFixedLoss = False Then
          chkQuickFixedLoss.Checked = False
        End If

        If bFixedProfit = False Then
          chkQuickFixedProfit.Checked = False
        End If

        If bSimpleTrailingProfit = False Then
          chkQuickTrailingProfit.Checked = False
        End If

        If bBelowPrice = False Then
          chkQuickFixedBelowPrice.Checked = False
        End If

        If bAbovePrice = False Then
          chkQuickFixedAbovePrice.Checked = False
        End If

        If bUpTrailing = False Then
          chkQuickUpTrailing.Checked = False
        End If

        If bDownTrailing = False Then
          chkQuickDownTrailing.Checked = False
        End If
      End If
    Finally
      ' Runs in Finally, so handlers are attached again even if reading the plan throws.
      EnableQuickStopUIEvents(True)
    End Try

    ' The underlyer frame follows the main frame's visibility only when the options module is
    ' authorized; otherwise its visibility is left as it was.
    fraQuickStops.Enabled = bActive
    fraQuickStops.Visible = bActive

    If goSecurity.AuthorizedOptionsModule = True Then
      fraQuickStopsUnderlyer.Visible = bActive
    End If
  End Sub

  ''' <summary>
  ''' Attaches or detaches all fourteen quick-stop handlers as one set. AddHandler does not check
  ''' for duplicates, so callers must pair a False call with a True call or the handlers will run
  ''' twice. Any handler added to one branch must be added to the other as well.
  ''' </summary>
  Private Sub EnableQuickStopUIEvents(bEnable As Boolean)
    If bEnable = True Then
      AddHandler chkQuickFixedLoss.CheckedChanged, AddressOf chkQuickFixedLoss_CheckedChanged
      AddHandler chkQuickFixedProfit.CheckedChanged, AddressOf chkQuickFixedProfit_CheckedChanged
      AddHandler chkQuickTrailingProfit.CheckedChanged, AddressOf chkQuickTrailingProfit_CheckedChanged
      AddHandler chkQuickFixedBelowPrice.CheckedChanged, AddressOf chkQuickFixedBelowPrice_CheckedChanged
      AddHandler chkQuickFixedAbovePrice.CheckedChanged, AddressOf chkQuickFixedAbovePrice_CheckedChanged
      AddHandler chkQuickUpTrailing.CheckedChanged, AddressOf chkQuickUpTrailing_CheckedChanged
      AddHandler chkQuickDownTrailing.CheckedChanged, AddressOf chkQuickDownTrailing_CheckedChanged
      AddHandler txtQuickPercentFixedLoss.TextChanged, AddressOf txtQuickPointsFixedLoss_TextChanged
      AddHandler txtQuickPercentFixedProfit.TextChanged, AddressOf txtQuickPointsFixedProfit_TextChanged
      AddHandler txtQuickPercentTrailingProfit.TextChanged, AddressOf txtQuickPointsTrailingProfit_TextChanged
      AddHandler txtQuickPointsFixedBelow.TextChanged, AddressOf txtQuickPointsFixedBelow_TextChanged
      AddHandler txtQuickPointsFixedAbove.TextChanged, AddressOf txtQuickPointsFixedAbove_TextChanged
      AddHandler txtQuickPointsUpTrailing.TextChanged, AddressOf txtQuickPointsUpTrailing_TextChanged
      AddHandler txtQuickPointsDownTrailing.TextChanged, AddressOf txtQuickPointsDownTrailing_TextChanged
    Else
      RemoveHandler chkQuickFixedLoss.CheckedChanged, AddressOf chkQuickFixedLoss_CheckedChanged
      RemoveHandler chkQuickFixedProfit.CheckedChanged, AddressOf chkQuickFixedProfit_CheckedChanged
      RemoveHandler chkQuickTrailingProfit.CheckedChanged, AddressOf chkQuickTrailingProfit_CheckedChanged
      RemoveHandler chkQuickFixedBelowPrice.CheckedChanged, AddressOf chkQuickFixedBelowPrice_CheckedChanged
      RemoveHandler chkQuickFixedAbovePrice.CheckedChanged, AddressOf chkQuickFixedAbovePrice_CheckedChanged
      RemoveHandler chkQuickUpTrailing.CheckedChanged, AddressOf chkQuickUpTrailing_CheckedChanged
      RemoveHandler chkQuickDownTrailing.CheckedChanged, AddressOf chkQuickDownTrailing_CheckedChanged
      RemoveHandler txtQuickPercentFixedLoss.TextChanged, AddressOf txtQuickPointsFixedLoss_TextChanged
      RemoveHandler txtQuickPercentFixedProfit.TextChanged, AddressOf txtQuickPointsFixedProfit_TextChanged
      RemoveHandler txtQuickPercentTrailingProfit.TextChanged, AddressOf txtQuickPointsTrailingProfit_TextChanged
      RemoveHandler txtQuickPointsFixedBelow.TextChanged, AddressOf txtQuickPointsFixedBelow_TextChanged
      RemoveHandler txtQuickPointsFixedAbove.TextChanged, AddressOf txtQuickPointsFixedAbove_TextChanged
      RemoveHandler txtQuickPointsUpTrailing.TextChanged, AddressOf txtQuickPointsUpTrailing_TextChanged
      RemoveHandler txtQuickPointsDownTrailing.TextChanged, AddressOf txtQuickPointsDownTrailing_TextChanged
    End If
  End Sub

  ''' <summary>
  ''' sStop must be a key of mcolQuickStops. The new condition is appended to the next step, and its
  ''' orders close every leg expected at that step.
  ''' </summary>
  Private Sub AddQuickStop(sStop As String, fPoints As Single, bNotifyUI As Boolean)
    Dim oTradeStep As ITradeStep, oCondition As ITradeCondition, oStop As CStopBase, oOrder As ITradePlanOrder, oCollection As Dictionary(Of Integer, IOrderClassInfo), _
    oOrderClass As IOrderClassInfo, bITM As Boolean, nExpiration As Integer, nOptionOffset As Integer, bUseWeeklyOptions As Boolean

    oTradeStep = moTradePlan.Steps(ctlNextConditions.Step)

    oCondition = New CTradeCondition
    oCondition.ConditionType = ITradeCondition.enuConditionType.eStop
    oCondition.VirtualType = ITradeCondition.enuVirtualType.Stop
    oCondition.NextStep = 0
    ' StopAlwaysActive set to True, together with the stop name, is how the delete and update
    ' helpers find this condition again.
    oCondition.StopAlwaysActive = True

    oStop = moOTUtility.CreateStop(mcolQuickStops(sStop))
    ' The first stop parameter receives the value typed in the quick-stop box.
    oStop.ParameterValue(0) = fPoints

    ' The four price-based stops use dollars per share and all others use percent. For example,
    ' fPoints 5 on "Below Price Stop" means 5 dollars per share, while 5 on "Fixed Loss Stop"
    ' means 5 percent.
    If StrComp(sStop, "Below Price Stop", CompareMethod.Text) = 0 OrElse StrComp(sStop, "Above Price Stop", CompareMethod.Text) = 0 OrElse StrComp(sStop, "Up Trailing Stop", CompareMethod.Text) = 0 OrElse StrComp(sStop, "Down Trailing Stop", CompareMethod.Text) = 0 Then
      oStop.Unit = enuPriceUnit.eDollarsPerShare
    Else
      oStop.Unit = enuPriceUnit.ePercent
    End If
    oStop.EntryCalcOption = INorriVo.enuEntryCalcOptions.eBarCloseOnEntryBar

    oCondition.Stop = oStop

    Dim nMaxRec As Integer = CTradePlanUtils.GetLastRec(moDP)

    ' Expected legs are computed as of the last record of the data provider, giving one order per
    ' leg; if there are no legs, the condition has no orders.
    oCollection = moTradePlan.GetExpectedLegs(ctlNextConditions.Step, moDP, nMaxRec)

    For j As Integer = 0 To oCollection.Count - 1
      oOrderClass = oCollection(oCollection.Keys(j))

      oOrder = New CTradePlanOrder()
      oOrder.OrderType = IOrder.enuOrderType.eSimpleMarketOrder
      oOrder.OrderTIF = IOrder.enuTimeInForce.GTC
      oOrder.OrderRoute = moOrderSupport.DefaultRoute
      oOrder.LegID = oOrderClass.LegID
      oOrder.OrderClass = oOrderClass.OrderClass

      ' Only short option legs (naked or covered) carry an option contract. If the generic
      ' settings lookup returns False, the option fields keep their defaults.
      If oOrder.OrderClass = IOrder.enuOrderClass.eOptionNakedShort OrElse oOrder.OrderClass = IOrder.enuOrderClass.eOptionCoveredShort Then
        oOrder.OptionContract = oOrderClass.OptionContract

        If modOptionsUtils.GetGenericTradePlanSettings(oOrder.OptionContract, moDP, CTradePlanUtils.GetLastRec(moDP), bITM, nExpiration, nOptionOffset, bUseWeeklyOptions) = True Then
          oOrder.OptionITM = bITM
          oOrder.OptionRoll = 0
          oOrder.OptionExpiration = nExpiration
          oOrder.OptionOffsetAmount = nOptionOffset
          oOrder.UseWeeklyOptions = bUseWeeklyOptions
        End If
      End If

      ' Long legs get an exit-long order and every other leg gets a cover-short order, so the stop
      ' always closes the position.
      If oOrderClass.IsLong = True Then
        oOrder.OrderAction = IOrder.enuOrderAction.eExitLong
      Else
        oOrder.OrderAction = IOrder.enuOrderAction.eCoverShort
      End If

      ' The sign is dropped, so a short leg's -50 becomes a 50 percent quantity.
      oOrder.QuantityPercent = Math.Abs(oOrderClass.QuantityPercent)
      oCondition.Orders.Add(oOrder)
    Next

    oTradeStep.Conditions.Add(oCondition)

    ' Positions are recomputed after the condition is added so that the display calls below use
    ' the updated plan.
    maoPositions = CTradePlanUtils.GetPositionInfo(moTradePlan, moDP).ToArray

    If bNotifyUI = True Then
      ' The new condition is always the last one in the step, so its index is Count - 1.
      ctlNextConditions.AddCondition(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, oTradeStep.Conditions.Count - 1)
      AdjustLayout()
      With moDP
        moOTUtility.RefreshChart(.Symbol, .Country, .Exchange, .SymbolType)
      End With
    End If
  End Sub

  ''' <summary>
  ''' Removes every always-active stop condition in the next step whose stop name matches sStop,
  ''' ignoring case. Matches are collected first so that removal does not shift indices during the
  ''' scan.
  ''' </summary>
  Private Sub DeleteQuickStop(sStop As String, bNotifyUI As Boolean)
    Dim oList As New List(Of ITradeCondition), oTradeStep As ITradeStep, oCondition As ITradeCondition, i As Integer
    oTradeStep = moTradePlan.Steps(ctlNextConditions.Step)

    For i = 0 To oTradeStep.Conditions.Count - 1
      oCondition = oTradeStep.Conditions(i)
      If oCondition.ConditionType = ITradeCondition.enuConditionType.eStop AndAlso (oCondition.Stop Is Nothing = False) Then
        If oCondition.StopAlwaysActive = True AndAlso StrComp(oCondition.StopInfo.sName, sStop, CompareMethod.Text) = 0 Then
          oList.Add(oCondition)
        End If
      End If
    Next

    If bNotifyUI = True Then
      For Each oCondition In oList
        ' The index is looked up again on each pass because each earlier deletion shifts the
        ' positions of the conditions after it.
        ctlTradeConditions_OnDeleteCondition(ctlNextConditions, New ctlTradeConditions.CEventArgs(ctlNextConditions.Step, oTradeStep.Conditions.IndexOf(oCondition), -1, False))
      Next

      AdjustLayout()

      With moDP
        moOTUtility.RefreshChart(.Symbol, .Country, .Exchange, .SymbolType)
      End With
    Else
      ' Without UI notification the conditions are removed from the step directly, with no layout
      ' change and no chart refresh.
      For Each oCondition In oList
        oTradeStep.Conditions.Remove(oCondition)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Changes only the first matching condition, by writing fPoints into stop parameter 0, then
  ''' refreshes that row and the chart. If nothing matches, nothing happens.
  ''' </summary>
  Private Sub UpdateQuickStop(sStop As String, fPoints As Single)
    Dim oTradeStep As ITradeStep, i As Integer, oCondition As ITradeCondition, oStop As CStopBase

    oTradeStep = moTradePlan.Steps(ctlNextConditions.Step)

    For i = 0 To oTradeStep.Conditions.Count - 1
      oCondition = oTradeStep.Conditions(i)
      If oCondition.ConditionType = ITradeCondition.enuConditionType.eStop AndAlso (oCondition.Stop Is Nothing = False) Then
        If oCondition.StopAlwaysActive = True AndAlso StrComp(oCondition.StopInfo.sName, sStop, CompareMethod.Text) = 0 Then
          oStop = oCondition.Stop
          oStop.ParameterValue(0) = fPoints
          oCondition.Stop = oStop

          ' Only the changed row of the next-conditions list is refreshed, using index i.
          ctlNextConditions.UpdateCondition(moTradePlan, maoPositions, moDP, moIndicatorLib, i)
          With moDP
            moOTUtility.RefreshChart(.Symbol, .Country, .Exchange, .SymbolType)
          End With

          Exit For
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Rebuilds the orders of the first matching quick-stop condition from the legs expected now, in
  ''' the same way as AddQuickStop. A change to order construction in one of the two must be made in
  ''' the other too. No display or chart refresh is done here.
  ''' </summary>
  Private Sub UpdateQuickStopOrders(sStop As String)
    Dim oTradeStep As ITradeStep, i As Integer, oCondition As ITradeCondition, oOrder As ITradePlanOrder, oCollection As Dictionary(Of Integer, IOrderClassInfo), _
    oOrderClass As IOrderClassInfo, bITM As Boolean, nExpiration As Integer, nOptionOffset As Integer, bUseWeeklyOptions As Boolean

    oTradeStep = moTradePlan.Steps(ctlNextConditions.Step)

    For i = 0 To oTradeStep.Conditions.Count - 1
      oCondition = oTradeStep.Conditions(i)
      If oCondition.ConditionType = ITradeCondition.enuConditionType.eStop AndAlso (oCondition.Stop Is Nothing = False) Then
        If oCondition.StopAlwaysActive = True AndAlso StrComp(oCondition.StopInfo.sName, sStop, CompareMethod.Text) = 0 Then
          ' Existing orders are cleared so that legs no longer expected do not keep stale orders.
          oCondition.Orders.Clear()

          Dim nMaxRec As Integer = CTradePlanUtils.GetLastRec(moDP)

          oCollection = moTradePlan.GetExpectedLegs(ctlNextConditions.Step, moDP, nMaxRec)

          For j As Integer = 0 To oCollection.Count - 1
            oOrderClass = oCollection(oCollection.Keys(j))

            oOrder = New CTradePlanOrder()
            oOrder.OrderType = IOrder.enuOrderType.eSimpleMarketOrder
            oOrder.OrderTIF = IOrder.enuTimeInForce.GTC
            oOrder.OrderRoute = moOrderSupport.DefaultRoute
            oOrder.LegID = oOrderClass.LegID
            oOrder.OrderClass = oOrderClass.OrderClass

            If oOrder.OrderClass = IOrder.enuOrderClass.eOptionNakedShort OrElse oOrder.OrderClass = IOrder.enuOrderClass.eOptionCoveredShort Then
              oOrder.OptionContract = oOrderClass.OptionContract

              If modOptionsUtils.GetGenericTradePlanSettings(oOrder.OptionContract, moDP, CTradePlanUtils.GetLastRec(moDP), bITM, nExpiration, nOptionOffset, bUseWeeklyOptions) = True Then
                oOrder.OptionITM = bITM
                oOrder.OptionRoll = 0
                oOrder.OptionExpiration = nExpiration
                oOrder.OptionOffsetAmount = nOptionOffset
                oOrder.UseWeeklyOptions = bUseWeeklyOptions
              End If
            End If

            If oOrderClass.IsLong = True Then
              oOrder.OrderAction = IOrder.enuOrderAction.eExitLong
            Else
              oOrder.OrderAction = IOrder.enuOrderAction.eCoverShort
            End If

            oOrder.QuantityPercent = Math.Abs(oOrderClass.QuantityPercent)
            oCondition.Orders.Add(oOrder)
          Next

          Exit For
        End If
      End If
    Next
  End Sub


  ''' <summary>
  ''' Refreshes every condition and order of the current step. The separate orders list is refreshed
  ''' too whenever it shows the same step and condition.
  ''' </summary>
  Private Sub UpdateTradeConditions(bReDisplayNext As Boolean)
    Dim oTradeStep As ITradeStep, i As Integer, nOrder As Integer

    oTradeStep = moTradePlan.Steps(ctlCurrentConditions.Step)

    For i = 0 To oTradeStep.Conditions.Count - 1
      ctlCurrentConditions.UpdateCondition(moTradePlan, maoPositions, moDP, moIndicatorLib, i)
      For nOrder = 0 To oTradeStep.Conditions(i).Orders.Count - 1
        ctlCurrentConditions.UpdateOrder(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, i, nOrder)
        ' ctlTradeOrders shows one condition's orders, so it is updated only when its step and
        ' condition match the row being refreshed.
        If ctlTradeOrders.Step = ctlCurrentConditions.Step AndAlso ctlTradeOrders.Condition = i Then
          ctlTradeOrders.UpdateOrder(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, nOrder)
        End If
      Next nOrder
    Next i

    ' True rebuilds the whole next-step list, for example after conditions were added or removed.
    ' False only refreshes existing rows in place, which assumes the row count still matches the
    ' step.
    If bReDisplayNext = True Then
      ctlNextConditions.DisplayConditions(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, ctlNextConditions.Step)
    Else
      oTradeStep = moTradePlan.Steps(ctlNextConditions.Step)

      For i = 0 To oTradeStep.Conditions.Count - 1
        ctlNextConditions.UpdateCondition(moTradePlan, maoPositions, moDP, moIndicatorLib, i)

        For nOrder = 0 To oTradeStep.Conditions(i).Orders.Count - 1
          ctlNextConditions.UpdateOrder(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, i, nOrder)
          If ctlTradeOrders.Step = ctlNextConditions.Step AndAlso ctlTradeOrders.Condition = i Then
            ctlTradeOrders.UpdateOrder(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, nOrder)
          End If
        Next nOrder
      Next i
    End If
  End Sub

  ''' <summary>
  ''' Each control's Top is the previous control's Top plus its Height, its bottom margin and the
  ''' next control's top margin. For example, positions at Top 10 with Height 50 and margins of 3
  ''' and 3 place fraCondition at 66.
  ''' </summary>
  Private Sub AdjustLayout()
    Dim bOptionEntry As Boolean

    'adjust positions
    If ctlTradePositions.NumPositions > 0 Then
      fraCondition.Top = ctlTradePositions.Top + ctlTradePositions.Height + ctlTradePositions.Margin.Bottom + fraCondition.Margin.Top
    Else
      ' With no positions, the condition frame takes the hidden positions control's place.
      fraCondition.Top = ctlTradePositions.Top
    End If
    ctlTradePositions.Visible = (ctlTradePositions.NumPositions > 0)

    ' The multi-leg frame appears only with options module 4 authorization and a default broker
    ' that allows multi-leg orders; otherwise the orders list sits directly below the condition
    ' frame.
    If goSecurity.AuthorizedOptionsModule4 = True AndAlso goBrokerManager.DefaultBroker.AllowMultiLegOrders Then
      fraMultiLegOrders.Visible = True
      fraMultiLegOrders.Top = fraCondition.Bottom + fraMultiLegOrders.Margin.Top
      ctlTradeOrders.Top = fraMultiLegOrders.Top + fraMultiLegOrders.Height + fraMultiLegOrders.Margin.Bottom + ctlTradeOrders.Margin.Top

      If chkMultiLegOrder.Checked = True Then
        ' A checked multi-leg box makes the quick order taller, down to the calculator button,
        ' instead of stopping at the limit price label.
        ctlOrderQuick.Height = ctlOrderQuick.cmdTradeCalculator.Bottom + 6
      Else
        ctlOrderQuick.Height = ctlOrderQuick.lblOrderLimitPrice.Bottom + 10
      End If
    Else
      fraMultiLegOrders.Visible = False
      ctlTradeOrders.Top = fraCondition.Top + fraCondition.Height + fraCondition.Margin.Bottom + ctlTradeOrders.Margin.Top
    End If

    'adjust quick order
    ctlOrderQuick.Top = ctlTradeOrders.Top + ctlTradeOrders.Height + ctlTradeOrders.Margin.Bottom + ctlOrderQuick.Margin.Top

    'adjust quick stops
    fraQuickStops.Top = ctlOrderQuick.Top + ctlOrderQuick.Height + ctlOrderQuick.Margin.Bottom + fraQuickStops.Margin.Top
    fraQuickStopsUnderlyer.Top = fraQuickStops.Top + fraQuickStops.Height + fraQuickStops.Margin.Bottom + fraQuickStopsUnderlyer.Margin.Top

    'adjust current and next conditions
    If fraQuickStops.Enabled = True Then
      ' While quick stops are enabled, the button is placed below both quick-stop frames, adding
      ' the underlyer frame's height whether or not that frame is visible.
      cmdExpandCollapse.Top = fraQuickStops.Top + fraQuickStops.Height + fraQuickStops.Margin.Bottom + fraQuickStopsUnderlyer.Height + fraQuickStopsUnderlyer.Margin.Bottom + cmdExpandCollapse.Margin.Top
    Else
      cmdExpandCollapse.Top = ctlOrderQuick.Top + ctlOrderQuick.Height + ctlOrderQuick.Margin.Bottom + cmdExpandCollapse.Margin.Top
    End If
    ctlCurrentConditions.Top = cmdExpandCollapse.Top + cmdExpandCollapse.Height + cmdExpandCollapse.Margin.Bottom + ctlCurrentConditions.Margin.Top
    ctlNextConditions.Top = ctlCurrentConditions.Top + ctlCurrentConditions.Height + ctlCurrentConditions.Margin.Bottom + ctlNextConditions.Margin.Top
    ' The next-conditions list is sized to its content height.
    ctlNextConditions.Height = ctlNextConditions.ActualHeight()

    ' The collapsed state hides both condition lists, but their positions are still calculated.
    ctlCurrentConditions.Visible = mbIsExpanded
    ctlNextConditions.Visible = mbIsExpanded

    'now some more specific settings - disable all option settings if not an option entry trade plan
    bOptionEntry = OptionEntry()

    ' Without a short option entry, the four price-based quick stops are unchecked and their
    ' handlers are also called directly with Nothing arguments, so those handlers must accept a
    ' null sender and null event args.
    If bOptionEntry = False Then
      If chkQuickFixedBelowPrice.Checked = True Then
        chkQuickFixedBelowPrice.Checked = False
        chkQuickFixedBelowPrice_CheckedChanged(Nothing, Nothing)
      End If

      If chkQuickFixedAbovePrice.Checked = True Then
        chkQuickFixedAbovePrice.Checked = False
        chkQuickFixedAbovePrice_CheckedChanged(Nothing, Nothing)
      End If

      If chkQuickUpTrailing.Checked = True Then
        chkQuickUpTrailing.Checked = False
        chkQuickUpTrailing_CheckedChanged(Nothing, Nothing)
      End If

      If chkQuickDownTrailing.Checked = True Then
        chkQuickDownTrailing.Checked = False
        chkQuickDownTrailing_CheckedChanged(Nothing, Nothing)
      End If
    End If

    ' Underlyer settings stay disabled unless the first step contains short option orders.
    fraQuickStopsUnderlyer.Enabled = bOptionEntry

    'tell whoever wants to know that there were some changes in the layout of the control
    RaiseEvent OnLayoutPerformed()
  End Sub

  ''' <summary>
  ''' Handlers are detached so that setting the combo and checkbox from code does not run their
  ''' change handlers; Finally attaches them again.
  ''' </summary>
  Private Sub EnableConditionEditing(bEnabled As Boolean)
    RemoveHandler cmbStops.SelectedIndexChanged, AddressOf cmbStops_SelectedIndexChanged
    RemoveHandler chkBrokerStop.CheckedChanged, AddressOf chkBrokerStop_CheckedChanged

    Try
      If bEnabled = False Then
        ' Disabling resets the selection to "No Condition" and clears the broker stop.
        cmbStops.SelectedValue = "No Condition"
        chkBrokerStop.Checked = False
      End If

      cmbStops.Enabled = bEnabled
      ' Broker stop needs a chosen stop and an underlyer leg (UnderlyerLegID >= 0).
      chkBrokerStop.Enabled = bEnabled AndAlso StrComp(CStr(cmbStops.SelectedValue), "No Condition", CompareMethod.Text) <> 0 AndAlso moTradePlan.UnderlyerLegID >= 0
      cmdEditCondition.Enabled = bEnabled AndAlso StrComp(CStr(cmbStops.SelectedValue), "No Condition", CompareMethod.Text) <> 0
    Finally
      AddHandler cmbStops.SelectedIndexChanged, AddressOf cmbStops_SelectedIndexChanged
      AddHandler chkBrokerStop.CheckedChanged, AddressOf chkBrokerStop_CheckedChanged
    End Try
  End Sub

  ''' <summary>
  ''' Returns True when any order in the plan's first step is a naked or covered short option. It
  ''' returns False when there is no plan, no steps, or no such order.
  ''' </summary>
  Private Function OptionEntry() As Boolean
    If moTradePlan IsNot Nothing Then
      If moTradePlan.Steps.Count > 0 Then
        Dim oStep As ITradeStep = moTradePlan.Steps(0)

        For Each oCondition As ITradeCondition In oStep.Conditions
          For Each oOrder As ITradePlanOrder In oCondition.Orders
            If oOrder.OrderClass = IOrder.enuOrderClass.eOptionNakedShort OrElse oOrder.OrderClass = IOrder.enuOrderClass.eOptionCoveredShort Then
              Return True
            End If
          Next
        Next
      End If
    End If

    Return False
  End Function

End Class
