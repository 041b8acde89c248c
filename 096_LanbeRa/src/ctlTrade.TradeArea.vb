''' <summary>
''' The rest of ctlTrade (in no file; written for this project from frmTradeManager's calls, the
''' control's other parts and the handlers its controls call for): the trade manager area. It
''' shows the plan's positions, the conditions of the current step and of the step the plan moves
''' to next, the orders of the selected condition and the selected order in the quick order box,
''' the condition's stop, the multi-leg order settings and the quick stops (exits added to the
''' next step), and submits or cancels the plan.
''' </summary>
Partial Public Class ctlTrade


    Private moPositionMgr As IPositionManager
    Private moIni As CIni
    Private mnSelectedStep As Integer
    Private mnSelectedCondition As Integer
    Private mnSelectedOrder As Integer
    Private mbInitializing As Boolean

    ''' <summary>The quick stops: the check box, the amount box and the stop's name.</summary>
    Private Function QuickStops() As List(Of Tuple(Of CheckBox, TextBox, String))
        Return New List(Of Tuple(Of CheckBox, TextBox, String)) From {
            Tuple.Create(chkQuickFixedLoss, txtQuickPercentFixedLoss, "Fixed Loss Stop"),
            Tuple.Create(chkQuickFixedProfit, txtQuickPercentFixedProfit, "Fixed Profit Stop"),
            Tuple.Create(chkQuickTrailingProfit, txtQuickPercentTrailingProfit, "Simple Trailing Profit Stop"),
            Tuple.Create(chkQuickFixedBelowPrice, txtQuickPointsFixedBelow, "Below Price Stop"),
            Tuple.Create(chkQuickFixedAbovePrice, txtQuickPointsFixedAbove, "Above Price Stop"),
            Tuple.Create(chkQuickUpTrailing, txtQuickPointsUpTrailing, "Up Trailing Stop"),
            Tuple.Create(chkQuickDownTrailing, txtQuickPointsDownTrailing, "Down Trailing Stop")}
    End Function

    Friend Sub Initialize(ByVal oPositionMgr As IPositionManager, ByVal oSymbol As LandeBex, ByVal oDataManager As IDataManager, ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility,
                          ByVal oOrderSupport As IOrderSupport, ByVal colStops As SortedList, ByVal oIni As CIni, ByVal nAdvisor As Integer)
        Dim listStops As New List(Of CStopInfo) From {New CStopInfo("No Condition", "")}
        mbInitializing = True
        Try
            moPositionMgr = oPositionMgr
            moSymbol = oSymbol
            moDataManager = oDataManager
            moDP = oDP
            moOTUtility = oOTUtility
            moIndicatorLib = If(oOTUtility Is Nothing, Nothing, oOTUtility.IndicatorLib)
            moOrderSupport = oOrderSupport
            mcolStops = If(colStops, New SortedList)
            mnAdvisor = nAdvisor
            mcolShownStops = New SortedList(Of String, CStopInfo)
            mcolQuickStops = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each sName As String In mcolStops.Keys
                mcolShownStops(sName) = New CStopInfo(sName, CStr(mcolStops(sName)))
                listStops.Add(mcolShownStops(sName))
            Next
            For Each t In QuickStops()
                If mcolStops.ContainsKey(t.Item3) Then mcolQuickStops(t.Item3) = CStr(mcolStops(t.Item3))
                t.Item1.Enabled = mcolQuickStops.ContainsKey(t.Item3)
                If oIni IsNot Nothing Then t.Item2.Text = CStr(oIni.LoadData(INI_SECTION_QUICK_STOPS, t.Item3, If(t.Item2.Name.Contains("Percent"), 5.0!, 1.0!)))
            Next
            cmbStops.DisplayMember = "Name" : cmbStops.ValueMember = "Name"
            cmbStops.DataSource = listStops
            InitAccounts(oOrderSupport)
            lblSymbol.Text = If(oDP Is Nothing, "", oDP.Symbol)
            ctlTradeOrders.Initialize(TL("Orders"), oDataManager)
            ctlTradePositions.Initialize(oDataManager, If(oOrderSupport Is Nothing OrElse oOrderSupport.NumSupportedAccounts = 0, "", oOrderSupport.GetAccountName(0)), oDP.Period.Periodicity, oDP.Period.Compression)
            ctlOrderQuick.Initialize(oOTUtility, oOrderSupport, oDP.Symbol, oDP.SymbolType, False)
            ctlOrderQuick.DP = oDP
            If cmbMultiLegOrderTypes.Items.Count > 0 Then cmbMultiLegOrderTypes.SelectedIndex = 0
            If cmbMultiLegOrderTIFs.Items.Count > 0 Then cmbMultiLegOrderTIFs.SelectedIndex = 0
            mnMinWidth = Width
        Finally
            mbInitializing = False
        End Try
        EnableQuickStopUIEvents(True)
    End Sub

    ''' <summary>Saves the quick stops' amounts; the order and position views stop following the data.</summary>
    Friend Sub Terminate(ByVal oIni As CIni)
        If oIni IsNot Nothing Then
            For Each t In QuickStops()
                Dim fValue As Single
                If Single.TryParse(t.Item2.Text, fValue) Then oIni.SaveData(INI_SECTION_QUICK_STOPS, t.Item3, fValue)
            Next
        End If
        ctlTradeOrders.Terminate()
        ctlTradePositions.Terminate()
    End Sub

    Public WriteOnly Property DP() As CNSDPBase
        Set(value As CNSDPBase)
            moDP = value
            ctlOrderQuick.DP = value
        End Set
    End Property

    ''' <summary>The step the plan moves to from step nStep (its first condition's), -1 where none.</summary>
    Private Function NextStepOf(ByVal nStep As Integer) As Integer
        If moTradePlan Is Nothing OrElse nStep < 0 OrElse nStep >= moTradePlan.Steps.Count Then Return -1
        For Each oCondition As ITradeCondition In moTradePlan.Steps(nStep).Conditions
            If oCondition.NextStep > 0 AndAlso oCondition.NextStep < moTradePlan.Steps.Count Then Return oCondition.NextStep
        Next
        Return -1
    End Function

    ''' <summary>Shows the plan, with the condition (and its first order) of step nStep selected.</summary>
    Friend Sub UpdateTradePlan(ByVal oTradePlan As ITradePlan, ByVal nStep As Integer, ByVal nCondition As Integer)
        moTradePlan = oTradePlan
        If moTradePlan Is Nothing OrElse moTradePlan.Steps.Count = 0 Then Exit Sub
        maoPositions = CTradePlanUtils.GetPositionInfo(moTradePlan, moDP).ToArray
        If cmbAccounts.Items.Contains(moTradePlan.AccountName) Then
            RemoveHandler cmbAccounts.SelectedIndexChanged, AddressOf cmbAccounts_SelectedIndexChanged
            cmbAccounts.SelectedItem = moTradePlan.AccountName
            AddHandler cmbAccounts.SelectedIndexChanged, AddressOf cmbAccounts_SelectedIndexChanged
        End If
        ctlCurrentConditions.InactiveMode = moTradePlan.Completed
        ctlCurrentConditions.DisplayConditions(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, moTradePlan.CurrentStep)
        ctlNextConditions.InactiveMode = moTradePlan.Completed
        ctlNextConditions.DisplayConditions(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, NextStepOf(moTradePlan.CurrentStep))
        If moPositionMgr IsNot Nothing Then ctlTradePositions.DisplayPositions(moPositionMgr) Else ctlTradePositions.DisplayNoPositions()
        If nStep < 0 OrElse nStep >= moTradePlan.Steps.Count Then nStep = moTradePlan.CurrentStep
        If nCondition >= moTradePlan.Steps(nStep).Conditions.Count Then nCondition = moTradePlan.Steps(nStep).Conditions.Count - 1
        SetSelections(nStep, Math.Max(nCondition, 0), 0)
        InitQuickStops()
        AdjustLayout()
    End Sub

    ''' <summary>Selects the condition (and its order) of the step; the orders, the quick order and the condition frame follow.</summary>
    Friend Sub SetSelections(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer)
        Dim oCondition As ITradeCondition = Nothing
        If moTradePlan Is Nothing OrElse nStep < 0 OrElse nStep >= moTradePlan.Steps.Count Then Exit Sub
        mnSelectedStep = nStep
        mnSelectedCondition = nCondition
        mnSelectedOrder = nOrder
        ctlCurrentConditions.SetSelection(If(nStep = ctlCurrentConditions.Step, nCondition, -1))
        ctlNextConditions.SetSelection(If(nStep = ctlNextConditions.Step, nCondition, -1))
        If nCondition >= 0 AndAlso nCondition < moTradePlan.Steps(nStep).Conditions.Count Then oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
        If oCondition Is Nothing Then
            ctlTradeOrders.NoOrders()
        Else
            ctlTradeOrders.DisplayOrders(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, nStep, nCondition)
            If nOrder >= 0 AndAlso nOrder < oCondition.Orders.Count Then
                ctlTradeOrders.SetSelection(nOrder)
                ctlOrderQuick.SetOrder(moTradePlan, moSymbol, moDP, mnAdvisor, nStep, nCondition, nOrder)
            End If
            RemoveHandler chkMultiLegOrder.CheckedChanged, AddressOf chkMultiLegOrder_CheckedChanged
            chkMultiLegOrder.Checked = oCondition.MultiLegOrder
            AddHandler chkMultiLegOrder.CheckedChanged, AddressOf chkMultiLegOrder_CheckedChanged
        End If
        EnableConditionEditing(oCondition IsNot Nothing AndAlso Not moTradePlan.Completed AndAlso Not oCondition.ConditionMet)
        ShowConditionStop(oCondition)
    End Sub

    ''' <summary>The condition frame shows the condition's stop ("No Condition" for an order condition).</summary>
    Private Sub ShowConditionStop(ByVal oCondition As ITradeCondition)
        RemoveHandler cmbStops.SelectedIndexChanged, AddressOf cmbStops_SelectedIndexChanged
        Try
            If oCondition IsNot Nothing AndAlso oCondition.Stop IsNot Nothing AndAlso mcolShownStops.ContainsKey(oCondition.StopInfo.sName) Then
                cmbStops.SelectedValue = oCondition.StopInfo.sName
            Else
                cmbStops.SelectedValue = "No Condition"
            End If
        Finally
            AddHandler cmbStops.SelectedIndexChanged, AddressOf cmbStops_SelectedIndexChanged
        End Try
    End Sub

    Friend Sub GetSelections(ByRef nStep As Integer, ByRef nCondition As Integer, ByRef nOrder As Integer)
        nStep = mnSelectedStep
        nCondition = mnSelectedCondition
        nOrder = mnSelectedOrder
    End Sub

    ''' <summary>
    ''' Adds an order to the condition of the step (nCondition -1: a new order condition with one
    ''' order, made as the plan extends itself).
    ''' </summary>
    Friend Sub AddOrder(ByVal nStep As Integer, ByVal nCondition As Integer)
        Dim oCondition As ITradeCondition
        If moTradePlan Is Nothing OrElse nStep < 0 OrElse nStep >= moTradePlan.Steps.Count Then Exit Sub
        If nCondition < 0 OrElse nCondition >= moTradePlan.Steps(nStep).Conditions.Count Then
            If nStep = moTradePlan.CurrentStep Then
                moTradePlan.ExtendPlan(moOrderSupport, moDP, True, Nothing)
            Else
                oCondition = New CTradeCondition With {.ConditionType = ITradeCondition.enuConditionType.enuOrder, .NextStep = 0}
                moTradePlan.Steps(nStep).Conditions.Add(oCondition)
            End If
            nCondition = moTradePlan.Steps(nStep).Conditions.Count - 1
        End If
        oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
        If oCondition.Orders.Count = 0 OrElse nCondition < moTradePlan.Steps(nStep).Conditions.Count - 1 OrElse Not oCondition.Orders.Last.QuantityPercent > 0 Then
            Dim oOrder As ITradePlanOrder = New CTradePlanOrder
            oOrder.OrderType = IOrder.enuOrderType.Market
            oOrder.OrderTIF = IOrder.enuTimeInForce.Day
            oOrder.OrderRoute = If(moOrderSupport Is Nothing, COrderUtils.DefaultRoute, moOrderSupport.DefaultRoute)
            oOrder.LegID = Math.Max(moTradePlan.UnderlyerLegID, 0)
            CTradePlanUtils.SetOrderAction(moTradePlan, oOrder, nStep)
            If oCondition.Orders.Count = 0 Then oCondition.Orders.Add(oOrder)
        End If
        UpdateTradePlan(moTradePlan, nStep, nCondition)
        RaiseEvent OnOrderAdded(nStep)
    End Sub

    Friend Sub UpdatePosition(ByVal oPositionMgr As IPositionManager)
        moPositionMgr = oPositionMgr
        If oPositionMgr Is Nothing Then ctlTradePositions.DisplayNoPositions() Else ctlTradePositions.UpdatePosition(oPositionMgr)
        AdjustLayout()
    End Sub

    Friend Sub UpdateCondition(ByVal nStep As Integer, ByVal nCondition As Integer)
        If nStep = ctlCurrentConditions.Step Then ctlCurrentConditions.UpdateCondition(moTradePlan, maoPositions, moDP, moIndicatorLib, nCondition)
        If nStep = ctlNextConditions.Step Then ctlNextConditions.UpdateCondition(moTradePlan, maoPositions, moDP, moIndicatorLib, nCondition)
    End Sub

    ''' <summary>The views of the order follow it; the quick order box too, unless the change was typed there (bQuickOrder False)</summary>
    Friend Sub UpdateOrder(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, Optional ByVal bQuickOrder As Boolean = True)
        If nStep = ctlCurrentConditions.Step Then ctlCurrentConditions.UpdateOrder(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, nCondition, nOrder)
        If nStep = ctlNextConditions.Step Then ctlNextConditions.UpdateOrder(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, nCondition, nOrder)
        If ctlTradeOrders.Step = nStep AndAlso ctlTradeOrders.Condition = nCondition Then ctlTradeOrders.UpdateOrder(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, nOrder)
        If bQuickOrder AndAlso ctlOrderQuick.Step = nStep AndAlso ctlOrderQuick.Condition = nCondition AndAlso ctlOrderQuick.Order = nOrder Then ctlOrderQuick.RefreshOrderData()
    End Sub

    ''' <summary>Expanded, the current and next conditions show.</summary>
    Friend Sub SetExpandCollapse(ByVal bExpand As Boolean)
        mbIsExpanded = bExpand
        cmdExpandCollapse.BackgroundImage = If(bExpand, My.Resources.Resources.Collapse, My.Resources.Resources.Expand)
        AdjustLayout()
    End Sub

    Friend Function ActualHeight() As Integer
        If mbIsExpanded Then Return ctlNextConditions.Top + ctlNextConditions.Height + ctlNextConditions.Margin.Bottom
        Return cmdExpandCollapse.Top + cmdExpandCollapse.Height + cmdExpandCollapse.Margin.Bottom
    End Function

    Friend Function ActualWidth() As Integer
        Return Math.Max(mnMinWidth, 400)
    End Function

#Region " Handlers "

    Private Sub ctlTrade_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If cmdSubmit IsNot Nothing Then cmdSubmit.Left = Width - cmdSubmit.Width - cmdCancel.Width - 8
        If cmdCancel IsNot Nothing Then cmdCancel.Left = Width - cmdCancel.Width - 4
    End Sub

    Private Sub cmdSubmit_Click(sender As Object, e As EventArgs) Handles cmdSubmit.Click
        RaiseEvent OnSubmit()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        RaiseEvent OnCancel()
    End Sub

    Private Sub cmdExpandCollapse_Click(sender As Object, e As EventArgs) Handles cmdExpandCollapse.Click
        If mbIsExpanded Then RaiseEvent OnCollapse() Else RaiseEvent OnExpand()
    End Sub

    Private Sub cmbAccounts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAccounts.SelectedIndexChanged
        If mbInitializing OrElse moTradePlan Is Nothing OrElse cmbAccounts.SelectedItem Is Nothing Then Exit Sub
        moTradePlan.AccountName = CStr(cmbAccounts.SelectedItem)
        ctlOrderQuick.UpdateAccount(moTradePlan.AccountName)
    End Sub

    ''' <summary>The condition frame's stop: "No Condition" makes the selected condition an order condition, a stop makes it wait for that stop.</summary>
    Private Sub cmbStops_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim sStop As String = CStr(cmbStops.SelectedValue)
        If moTradePlan Is Nothing OrElse mnSelectedCondition < 0 OrElse mnSelectedStep >= moTradePlan.Steps.Count OrElse mnSelectedCondition >= moTradePlan.Steps(mnSelectedStep).Conditions.Count Then Exit Sub
        Dim oCondition As ITradeCondition = moTradePlan.Steps(mnSelectedStep).Conditions(mnSelectedCondition)
        If StrComp(sStop, "No Condition", CompareMethod.Text) = 0 Then
            oCondition.Stop = Nothing
            oCondition.StopInfo = Nothing
            oCondition.VirtualType = ITradeCondition.enuVirtualType.enuNone
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
        ElseIf mcolShownStops.ContainsKey(sStop) Then
            oCondition.Stop = moOTUtility.CreateStop(mcolShownStops(sStop).ProgID)
            oCondition.VirtualType = ITradeCondition.enuVirtualType.enuNone
            oCondition.ConditionType = If(oCondition.Orders.Count > 0, ITradeCondition.enuConditionType.enuBoth, ITradeCondition.enuConditionType.enuVirtual)
        End If
        EnableConditionEditing(True)
        UpdateCondition(mnSelectedStep, mnSelectedCondition)
        ConditionUpdated(mnSelectedStep, mnSelectedCondition)
    End Sub

    ''' <summary>A broker stop places the condition's stop level with the broker as a stop order (its exit order becomes a stop order).</summary>
    Private Sub chkBrokerStop_CheckedChanged(sender As Object, e As EventArgs)
        If moTradePlan Is Nothing OrElse mnSelectedCondition < 0 OrElse mnSelectedCondition >= moTradePlan.Steps(mnSelectedStep).Conditions.Count Then Exit Sub
        For Each oOrder As ITradePlanOrder In moTradePlan.Steps(mnSelectedStep).Conditions(mnSelectedCondition).Orders
            If oOrder.LegID = moTradePlan.UnderlyerLegID AndAlso Not oOrder.OrderSubmitted Then
                oOrder.OrderType = If(chkBrokerStop.Checked, IOrder.enuOrderType.enuStopMarket, IOrder.enuOrderType.enuMarket)
                oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.LevelName
            End If
        Next
        UpdateTradeConditions(False)
    End Sub

    ''' <summary>The selected condition's stop and rule in the condition editor (an owned window).</summary>
    Private Sub cmdEditCondition_Click(sender As Object, e As EventArgs) Handles cmdEditCondition.Click
        If moTradePlan Is Nothing OrElse mnSelectedCondition < 0 OrElse mnSelectedCondition >= moTradePlan.Steps(mnSelectedStep).Conditions.Count Then Exit Sub
        Dim oForm As New frmEditCondition
        oForm.Initialize(mnSelectedStep, mnSelectedCondition, moTradePlan.Steps(mnSelectedStep).Conditions(mnSelectedCondition), AddressOf ConditionUpdated)
        oForm.Show(ParentForm)
    End Sub

    ''' <summary>About virtual conditions: the window that shows or hides the virtual stops.</summary>
    Private Sub lblLinkVirtualsInfo_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblLinkVirtualsInfo.LinkClicked
        Using oForm As New frmVirtualConfig
            oForm.Initialize(mcolStops, 0)
            oForm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub chkMultiLegOrder_CheckedChanged(sender As Object, e As EventArgs) Handles chkMultiLegOrder.CheckedChanged
        If moTradePlan Is Nothing OrElse mnSelectedCondition < 0 OrElse mnSelectedCondition >= moTradePlan.Steps(mnSelectedStep).Conditions.Count Then Exit Sub
        moTradePlan.Steps(mnSelectedStep).Conditions(mnSelectedCondition).MultiLegOrder = chkMultiLegOrder.Checked
        ctlTradeOrders.SetSelection(chkMultiLegOrder.Checked, COrderUtils.IsLimitOrder(moTradePlan.Steps(mnSelectedStep).Conditions(mnSelectedCondition).MultiLegOrderType))
        AdjustLayout()
    End Sub

    ''' <summary>The multi-leg order's type, time in force and limit price go to the selected condition.</summary>
    Private Sub MultiLeg_Changed(sender As Object, e As EventArgs) Handles cmbMultiLegOrderTypes.SelectedIndexChanged, cmbMultiLegOrderTIFs.SelectedIndexChanged, txtMultiLegLimitPrice.TextChanged
        Dim dLevel As Double
        If mbInitializing OrElse moTradePlan Is Nothing OrElse mnSelectedCondition < 0 OrElse mnSelectedCondition >= moTradePlan.Steps(mnSelectedStep).Conditions.Count Then Exit Sub
        With moTradePlan.Steps(mnSelectedStep).Conditions(mnSelectedCondition)
            .MultiLegOrderType = If(StrComp(CStr(cmbMultiLegOrderTypes.SelectedItem), "Limit", CompareMethod.Text) = 0, IOrder.enuOrderType.enuLimit, IOrder.enuOrderType.enuMarket)
            .MultiLegOrderTIF = If(StrComp(CStr(cmbMultiLegOrderTIFs.SelectedItem), "Day", CompareMethod.Text) = 0, IOrder.enuTimeInForce.Day, IOrder.enuTimeInForce.GTC)
            If Double.TryParse(txtMultiLegLimitPrice.Text, dLevel) Then
                .MultiLegOrderLevel = dLevel
                .MultiLegOrderLevelUnit = IOrder.enuOffsetUnit.Dollar
            End If
        End With
    End Sub

    ''' <summary>Digits, the decimal point, a minus sign and backspace only.</summary>
    Private Sub NumericBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtMultiLegLimitPrice.KeyPress, txtQuickPercentFixedLoss.KeyPress, txtQuickPercentFixedProfit.KeyPress, txtQuickPercentTrailingProfit.KeyPress
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "."c AndAlso e.KeyChar <> "-"c AndAlso e.KeyChar <> ControlChars.Back Then e.Handled = True
    End Sub

    Private Sub ctlTradeConditions_OnSelectionChanged(ByVal ctlSender As ctlTradeConditions, ByVal oArgs As ctlTradeConditions.CEventArgs) Handles ctlCurrentConditions.OnSelectionChanged, ctlNextConditions.OnSelectionChanged
        SetSelections(oArgs.StepIndex, oArgs.ConditionIndex, 0)
    End Sub

    Private Sub ctlTradeConditions_OnAddOrder(ByVal ctlSender As ctlTradeConditions, ByVal oArgs As ctlTradeConditions.CEventArgs) Handles ctlCurrentConditions.OnAddOrder, ctlNextConditions.OnAddOrder
        AddOrder(oArgs.StepIndex, oArgs.ConditionIndex)
    End Sub

    ''' <summary>Deletes the condition (asking first where oArgs.Confirm); a quick stop's box is cleared with it.</summary>
    Private Sub ctlTradeConditions_OnDeleteCondition(ByVal ctlSender As ctlTradeConditions, ByVal oArgs As ctlTradeConditions.CEventArgs) Handles ctlCurrentConditions.OnDeleteCondition, ctlNextConditions.OnDeleteCondition
        Dim oStep As ITradeStep
        If moTradePlan Is Nothing OrElse oArgs.StepIndex < 0 OrElse oArgs.StepIndex >= moTradePlan.Steps.Count Then Exit Sub
        oStep = moTradePlan.Steps(oArgs.StepIndex)
        If oArgs.ConditionIndex < 0 OrElse oArgs.ConditionIndex >= oStep.Conditions.Count Then Exit Sub
        If oArgs.Confirm AndAlso MsgBox(TL("Delete this condition and its orders?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("Delete Condition")) <> MsgBoxResult.Yes Then Exit Sub
        Dim sStop As String = If(oStep.Conditions(oArgs.ConditionIndex).StopInfo.sName, "")
        oStep.Conditions.RemoveAt(oArgs.ConditionIndex)
        EnableQuickStopUIEvents(False)
        Try
            For Each t In QuickStops()
                If StrComp(t.Item3, sStop, CompareMethod.Text) = 0 Then t.Item1.Checked = False
            Next
        Finally
            EnableQuickStopUIEvents(True)
        End Try
        ctlSender.DisplayConditions(moTradePlan, maoPositions, moSymbol, moDP, moIndicatorLib, ctlSender.Step)
        SetSelections(moTradePlan.CurrentStep, 0, 0)
        ConditionUpdated(oArgs.StepIndex, oArgs.ConditionIndex)
    End Sub

    Private Sub ctlTradeConditions_OnDeleteOrder(ByVal ctlSender As ctlTradeConditions, ByVal oArgs As ctlTradeConditions.CEventArgs) Handles ctlCurrentConditions.OnDeleteOrder, ctlNextConditions.OnDeleteOrder
        DeleteOrder(oArgs.StepIndex, oArgs.ConditionIndex, oArgs.OrderIndex)
    End Sub

    Private Sub DeleteOrder(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer)
        If moTradePlan Is Nothing OrElse nStep < 0 OrElse nStep >= moTradePlan.Steps.Count OrElse nCondition < 0 OrElse nCondition >= moTradePlan.Steps(nStep).Conditions.Count Then Exit Sub
        Dim listOrders As List(Of ITradePlanOrder) = moTradePlan.Steps(nStep).Conditions(nCondition).Orders
        If nOrder < 0 OrElse nOrder >= listOrders.Count OrElse listOrders(nOrder).OrderSubmitted Then Exit Sub
        listOrders.RemoveAt(nOrder)
        UpdateTradePlan(moTradePlan, nStep, nCondition)
        RaiseEvent OnOrderDeleted(nStep)
    End Sub

    Private Sub ctlTradeOrders_OnSelectionChanged(ByVal ctlSender As ctlTradeOrders, ByVal oArgs As ctlTradeOrders.CEventArgs) Handles ctlTradeOrders.OnSelectionChanged
        mnSelectedOrder = oArgs.OrderIndex
        If oArgs.OrderIndex >= 0 Then ctlOrderQuick.SetOrder(moTradePlan, moSymbol, moDP, mnAdvisor, oArgs.StepIndex, oArgs.ConditionIndex, oArgs.OrderIndex)
    End Sub

    Private Sub ctlTradeOrders_OnAddOrder(ByVal ctlSender As ctlTradeOrders, ByVal oArgs As ctlTradeOrders.CEventArgs) Handles ctlTradeOrders.OnAddOrder
        If oArgs.StepIndex < 0 OrElse moTradePlan Is Nothing OrElse oArgs.ConditionIndex < 0 Then Exit Sub
        Dim oCondition As ITradeCondition = moTradePlan.Steps(oArgs.StepIndex).Conditions(oArgs.ConditionIndex)
        Dim oOrder As ITradePlanOrder = New CTradePlanOrder With {.OrderType = IOrder.enuOrderType.Market, .OrderTIF = IOrder.enuTimeInForce.Day}
        oOrder.OrderRoute = If(moOrderSupport Is Nothing, COrderUtils.DefaultRoute, moOrderSupport.DefaultRoute)
        CTradePlanUtils.SetOrderAction(moTradePlan, oOrder, oArgs.StepIndex)
        oCondition.Orders.Add(oOrder)
        moTradePlan.IdentifyLegs()
        UpdateTradePlan(moTradePlan, oArgs.StepIndex, oArgs.ConditionIndex)
        SetSelections(oArgs.StepIndex, oArgs.ConditionIndex, oCondition.Orders.Count - 1)
        RaiseEvent OnOrderAdded(oArgs.StepIndex)
    End Sub

    Private Sub ctlTradeOrders_OnDeleteOrder(ByVal ctlSender As ctlTradeOrders, ByVal oArgs As ctlTradeOrders.CEventArgs) Handles ctlTradeOrders.OnDeleteOrder
        DeleteOrder(oArgs.StepIndex, oArgs.ConditionIndex, oArgs.OrderIndex)
    End Sub

    ''' <summary>An order edited in the quick order box: its row, its condition and the chart follow (the box, being typed in, is not set back).</summary>
    Private Sub ctlOrderQuick_OnOrderUpdated(ByVal ctlSender As ctlOrderQuick, ByVal oArgs As ctlOrderQuick.CEventArgs) Handles ctlOrderQuick.OnOrderUpdated
        UpdateOrder(oArgs.StepIndex, oArgs.ConditionIndex, oArgs.OrderIndex, False)
        ConditionUpdated(oArgs.StepIndex, oArgs.ConditionIndex)
    End Sub

    Private Sub ctlTradePositions_OnLayoutUpdate() Handles ctlTradePositions.OnLayoutUpdate
        AdjustLayout()
    End Sub

    ''' <summary>A position picked: the plan's exit orders of its leg are selected where there are any.</summary>
    Private Sub ctlTradePositions_OnPositionSelected(ByVal oPosition As IPosition) Handles ctlTradePositions.OnPositionSelected
        Dim nNext As Integer = NextStepOf(moTradePlan.CurrentStep)
        If nNext >= 0 AndAlso moTradePlan.Steps(nNext).Conditions.Count > 0 Then SetSelections(nNext, 0, 0)
    End Sub

    Private Sub ctlTradePositions_OnPositionManagerSelected(ByVal oPositionManager As IPositionManager) Handles ctlTradePositions.OnPositionManagerSelected
        SetSelections(moTradePlan.CurrentStep, 0, 0)
    End Sub

#End Region

#Region " Quick stops "

    ''' <summary>A quick stop's box: checked adds the stop (an exit of the next step), cleared deletes it.</summary>
    Private Sub QuickStopChecked(ByVal oCheck As CheckBox)
        Dim t = QuickStops().First(Function(o) o.Item1 Is oCheck)
        Dim fPoints As Single
        If Not mcolQuickStops.ContainsKey(t.Item3) OrElse moTradePlan Is Nothing Then Exit Sub
        If oCheck.Checked Then
            If Not Single.TryParse(t.Item2.Text, fPoints) Then fPoints = 0
            AddQuickStop(t.Item3, fPoints, True)
        Else
            DeleteQuickStop(t.Item3, True)
        End If
    End Sub

    Private Sub QuickStopAmount(ByVal oBox As TextBox)
        Dim t = QuickStops().First(Function(o) o.Item2 Is oBox)
        Dim fPoints As Single
        If t.Item1.Checked AndAlso Single.TryParse(oBox.Text, fPoints) Then UpdateQuickStop(t.Item3, fPoints)
    End Sub

    Private Sub chkQuickFixedLoss_CheckedChanged(sender As Object, e As EventArgs)
        QuickStopChecked(chkQuickFixedLoss)
    End Sub

    Private Sub chkQuickFixedProfit_CheckedChanged(sender As Object, e As EventArgs)
        QuickStopChecked(chkQuickFixedProfit)
    End Sub

    Private Sub chkQuickTrailingProfit_CheckedChanged(sender As Object, e As EventArgs)
        QuickStopChecked(chkQuickTrailingProfit)
    End Sub

    Private Sub chkQuickFixedBelowPrice_CheckedChanged(sender As Object, e As EventArgs)
        QuickStopChecked(chkQuickFixedBelowPrice)
    End Sub

    Private Sub chkQuickFixedAbovePrice_CheckedChanged(sender As Object, e As EventArgs)
        QuickStopChecked(chkQuickFixedAbovePrice)
    End Sub

    Private Sub chkQuickUpTrailing_CheckedChanged(sender As Object, e As EventArgs)
        QuickStopChecked(chkQuickUpTrailing)
    End Sub

    Private Sub chkQuickDownTrailing_CheckedChanged(sender As Object, e As EventArgs)
        QuickStopChecked(chkQuickDownTrailing)
    End Sub

    Private Sub txtQuickPointsFixedLoss_TextChanged(sender As Object, e As EventArgs)
        QuickStopAmount(txtQuickPercentFixedLoss)
    End Sub

    Private Sub txtQuickPointsFixedProfit_TextChanged(sender As Object, e As EventArgs)
        QuickStopAmount(txtQuickPercentFixedProfit)
    End Sub

    Private Sub txtQuickPointsTrailingProfit_TextChanged(sender As Object, e As EventArgs)
        QuickStopAmount(txtQuickPercentTrailingProfit)
    End Sub

    Private Sub txtQuickPointsFixedBelow_TextChanged(sender As Object, e As EventArgs)
        QuickStopAmount(txtQuickPointsFixedBelow)
    End Sub

    Private Sub txtQuickPointsFixedAbove_TextChanged(sender As Object, e As EventArgs)
        QuickStopAmount(txtQuickPointsFixedAbove)
    End Sub

    Private Sub txtQuickPointsUpTrailing_TextChanged(sender As Object, e As EventArgs)
        QuickStopAmount(txtQuickPointsUpTrailing)
    End Sub

    Private Sub txtQuickPointsDownTrailing_TextChanged(sender As Object, e As EventArgs)
        QuickStopAmount(txtQuickPointsDownTrailing)
    End Sub

#End Region

End Class
