''' <summary>
''' One order of a plan, entered quickly: the symbol (typed; Enter loads it), the action, the
''' quantity, the order type with its limit and stop prices, and the time in force. Each change is
''' written to the plan's order and raised as OnOrderUpdated. The option chain button picks an
''' option of the symbol to trade instead (OnSetTradeInfo), the trade calculator sizes the order.
''' The control was in no folder; it is written for this project from the calls and handlers of
''' the quick trade window and the trade manager (ctlTrade).
''' </summary>
Public Class ctlOrderQuick
    Inherits CallaRo.ctlBase

    Public Event OnSymbolChange(ByVal oSymbol As LandeBex)
    Public Event OnOrderUpdated(ByVal ctlSender As ctlOrderQuick, ByVal oArgs As CEventArgs)
    Public Event OnSetTradeInfo(ByVal oOption As CallaRo.IOption)

    ''' <summary>The order that changed: its step, condition and index.</summary>
    Public Class CEventArgs
        Public StepIndex As Integer
        Public ConditionIndex As Integer
        Public OrderIndex As Integer
        Public Sub New(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer)
            StepIndex = nStepIndex
            ConditionIndex = nConditionIndex
            OrderIndex = nOrderIndex
        End Sub
    End Class

    Friend WithEvents lblOrderSymbol As Label
    Friend WithEvents txtOrderSymbol As TextBox
    Friend WithEvents cmdOptionChain As Button
    Friend WithEvents cmbOrderAction As ComboBox
    Friend WithEvents txtQuantity As TextBox
    Friend WithEvents cmbOrderType As ComboBox
    Friend WithEvents lblOrderLimitPrice As Label
    Friend WithEvents txtLimitPrice As TextBox
    Friend WithEvents lblOrderStopPrice As Label
    Friend WithEvents txtStopPrice As TextBox
    Friend WithEvents cmbOrderTIF As ComboBox
    Friend WithEvents cmdTradeCalculator As Button

    Private moOTUtility As IOTUtility
    Private moOrderSupport As IOrderSupport
    Private moTradePlan As ITradePlan
    Private moSymbol As LandeBex
    Private moDP As CNSDPBase
    Private msAccountName As String = ""
    Private mnStep As Integer = -1
    Private mnCondition As Integer = -1
    Private mnOrder As Integer = -1
    Private mbLoading As Boolean

    Private Shared ReadOnly manActions() As IOrder.enuOrderAction = {IOrder.enuOrderAction.Buy, IOrder.enuOrderAction.Sell, IOrder.enuOrderAction.SellShort, IOrder.enuOrderAction.BuyToCover}
    Private Shared ReadOnly manTypes() As IOrder.enuOrderType = {IOrder.enuOrderType.enuMarket, IOrder.enuOrderType.enuLimit, IOrder.enuOrderType.enuStopMarket, IOrder.enuOrderType.enuStopLimit}
    Private Shared ReadOnly manTIFs() As IOrder.enuTimeInForce = {IOrder.enuTimeInForce.Day, IOrder.enuTimeInForce.GTC}

    Public Sub New()
        lblOrderSymbol = New Label With {.Location = New Point(4, 8), .AutoSize = True}
        txtOrderSymbol = New TextBox With {.Location = New Point(60, 4), .Width = 90}
        cmdOptionChain = New Button With {.Location = New Point(156, 3), .Size = New Size(90, 24)}
        cmbOrderAction = New ComboBox With {.Location = New Point(4, 34), .Width = 110, .DropDownStyle = ComboBoxStyle.DropDownList}
        txtQuantity = New TextBox With {.Location = New Point(120, 34), .Width = 70}
        cmbOrderType = New ComboBox With {.Location = New Point(196, 34), .Width = 110, .DropDownStyle = ComboBoxStyle.DropDownList}
        cmbOrderTIF = New ComboBox With {.Location = New Point(312, 34), .Width = 80, .DropDownStyle = ComboBoxStyle.DropDownList}
        lblOrderLimitPrice = New Label With {.Location = New Point(4, 66), .AutoSize = True}
        txtLimitPrice = New TextBox With {.Location = New Point(60, 62), .Width = 70}
        lblOrderStopPrice = New Label With {.Location = New Point(140, 66), .AutoSize = True}
        txtStopPrice = New TextBox With {.Location = New Point(196, 62), .Width = 70}
        cmdTradeCalculator = New Button With {.Location = New Point(4, 90), .Size = New Size(120, 24)}
        Controls.AddRange(New Control() {lblOrderSymbol, txtOrderSymbol, cmdOptionChain, cmbOrderAction, txtQuantity, cmbOrderType, cmbOrderTIF, lblOrderLimitPrice, txtLimitPrice, lblOrderStopPrice, txtStopPrice, cmdTradeCalculator})
        For Each nAction As IOrder.enuOrderAction In manActions
            cmbOrderAction.Items.Add(COrderUtils.OrderActionToString(nAction))
        Next
        For Each nType As IOrder.enuOrderType In manTypes
            cmbOrderType.Items.Add(COrderUtils.OrderTypeToString(nType))
        Next
        For Each nTIF As IOrder.enuTimeInForce In manTIFs
            cmbOrderTIF.Items.Add(COrderUtils.OrderTIFToString(nTIF))
        Next
        Size = New Size(619, 118)
        TranslateForm()
    End Sub

    Protected Overrides Sub TranslateForm()
        If lblOrderSymbol Is Nothing Then Exit Sub
        lblOrderSymbol.Text = TL("Symbol:")
        cmdOptionChain.Text = TL("Option Chain")
        lblOrderLimitPrice.Text = TL("Limit:")
        lblOrderStopPrice.Text = TL("Stop:")
        cmdTradeCalculator.Text = TL("Trade Calculator")
    End Sub

    Public Sub Initialize(ByVal oOTUtility As IOTUtility, ByVal oOrderSupport As IOrderSupport, ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, ByVal bReadOnly As Boolean)
        moOTUtility = oOTUtility
        moOrderSupport = oOrderSupport
        txtOrderSymbol.Text = sSymbol
        Enabled = Not bReadOnly
    End Sub

    ''' <summary>Only the symbol can be entered (no symbol is loaded).</summary>
    Public Sub SymbolOnly()
        For Each oControl As Control In Controls
            oControl.Enabled = oControl Is txtOrderSymbol OrElse oControl Is lblOrderSymbol
        Next
    End Sub

    ''' <summary>The symbol loaded, its order cleared.</summary>
    Public Sub Reset(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType)
        txtOrderSymbol.Text = sSymbol
        mnStep = -1 : mnCondition = -1 : mnOrder = -1
        For Each oControl As Control In Controls
            oControl.Enabled = True
        Next
    End Sub

    Public Sub ResetDisable(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType)
        Reset(sSymbol, nSymbolType)
        SymbolOnly()
    End Sub

    Public Sub UpdateAccount(ByVal sAccountName As String)
        msAccountName = If(sAccountName, "")
    End Sub

    ''' <summary>Whether the symbol typed is the symbol loaded.</summary>
    Public ReadOnly Property IsSymbolMatched As Boolean
        Get
            Return moDP IsNot Nothing AndAlso String.Compare(txtOrderSymbol.Text.Trim, moDP.Symbol, True) = 0
        End Get
    End Property

    Public Property DP As CNSDPBase
        Get
            Return moDP
        End Get
        Set(value As CNSDPBase)
            moDP = value
        End Set
    End Property

    ''' <summary>Shows (and from then on edits) order nOrder of condition nCondition of step nStep.</summary>
    Public Sub SetOrder(ByVal oTradePlan As ITradePlan, ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase, ByVal nAdvisor As Integer, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer)
        moTradePlan = oTradePlan
        moSymbol = oSymbol
        moDP = oDP
        mnStep = nStep : mnCondition = nCondition : mnOrder = nOrder
        If oDP IsNot Nothing Then txtOrderSymbol.Text = oDP.Symbol
        For Each oControl As Control In Controls
            oControl.Enabled = True
        Next
        RefreshOrderData()
    End Sub

    Public ReadOnly Property TPOrder As ITradePlanOrder
        Get
            If moTradePlan Is Nothing OrElse mnStep < 0 OrElse mnStep >= moTradePlan.Steps.Count Then Return Nothing
            If mnCondition < 0 OrElse mnCondition >= moTradePlan.Steps(mnStep).Conditions.Count Then Return Nothing
            Dim listOrders As List(Of ITradePlanOrder) = moTradePlan.Steps(mnStep).Conditions(mnCondition).Orders
            If mnOrder < 0 OrElse mnOrder >= listOrders.Count Then Return Nothing
            Return listOrders(mnOrder)
        End Get
    End Property

    Public ReadOnly Property [Step] As Integer
        Get
            Return mnStep
        End Get
    End Property

    Public ReadOnly Property Condition As Integer
        Get
            Return mnCondition
        End Get
    End Property

    Public ReadOnly Property Order As Integer
        Get
            Return mnOrder
        End Get
    End Property

    ''' <summary>The boxes show the order as it stands (its quantity: the percent of the plan's quantity, or its own).</summary>
    Public Sub RefreshOrderData()
        Dim oOrder As ITradePlanOrder = TPOrder
        If oOrder Is Nothing Then Exit Sub
        mbLoading = True
        Try
            cmbOrderAction.SelectedIndex = Array.IndexOf(manActions, oOrder.OrderAction)
            cmbOrderType.SelectedIndex = Math.Max(Array.IndexOf(manTypes, oOrder.OrderType), 0)
            cmbOrderTIF.SelectedIndex = Math.Max(Array.IndexOf(manTIFs, oOrder.OrderTIF), 0)
            txtQuantity.Text = CStr(CTradePlanUtils.OrderQuantity(oOrder, moTradePlan.InitialQuantity))
            txtLimitPrice.Text = If(COrderUtils.IsLimitOrder(oOrder.OrderType) AndAlso oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.Absolute, CStr(oOrder.LimitOffset), "")
            txtStopPrice.Text = If(COrderUtils.IsStopOrder(oOrder.OrderType) AndAlso oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.Absolute, CStr(oOrder.StopOffset), "")
            txtLimitPrice.Enabled = COrderUtils.IsLimitOrder(oOrder.OrderType)
            txtStopPrice.Enabled = COrderUtils.IsStopOrder(oOrder.OrderType)
        Finally
            mbLoading = False
        End Try
    End Sub

    ''' <summary>A change of a box goes to the order: action, type, TIF, quantity (as the plan's quantity at the first step), prices as levels.</summary>
    Private Sub OrderData_Changed(sender As Object, e As EventArgs) Handles cmbOrderAction.SelectedIndexChanged, cmbOrderType.SelectedIndexChanged, cmbOrderTIF.SelectedIndexChanged, txtQuantity.TextChanged, txtLimitPrice.TextChanged, txtStopPrice.TextChanged
        Dim oOrder As ITradePlanOrder = TPOrder
        Dim fValue As Single
        If mbLoading OrElse oOrder Is Nothing Then Exit Sub
        If cmbOrderAction.SelectedIndex >= 0 Then oOrder.OrderAction = manActions(cmbOrderAction.SelectedIndex)
        If cmbOrderType.SelectedIndex >= 0 Then oOrder.OrderType = manTypes(cmbOrderType.SelectedIndex)
        If cmbOrderTIF.SelectedIndex >= 0 Then oOrder.OrderTIF = manTIFs(cmbOrderTIF.SelectedIndex)
        If Single.TryParse(txtQuantity.Text, fValue) AndAlso fValue > 0 Then
            If mnStep = 0 OrElse moTradePlan.InitialQuantity <= 0 Then
                moTradePlan.InitialQuantity = fValue
                oOrder.QuantityPercent = 100
                oOrder.Quantity = 0
            Else
                oOrder.QuantityPercent = fValue / moTradePlan.InitialQuantity * 100
            End If
        End If
        If Single.TryParse(txtLimitPrice.Text, fValue) Then
            oOrder.LimitOffset = fValue : oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.Absolute
        End If
        If Single.TryParse(txtStopPrice.Text, fValue) Then
            oOrder.StopOffset = fValue : oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.Absolute
        End If
        txtLimitPrice.Enabled = COrderUtils.IsLimitOrder(oOrder.OrderType)
        txtStopPrice.Enabled = COrderUtils.IsStopOrder(oOrder.OrderType)
        RaiseEvent OnOrderUpdated(Me, New CEventArgs(mnStep, mnCondition, mnOrder))
    End Sub

    ''' <summary>Enter loads the symbol typed (the utility's symbol information).</summary>
    Private Sub txtOrderSymbol_KeyDown(sender As Object, e As KeyEventArgs) Handles txtOrderSymbol.KeyDown
        Dim oSymbol As LandeBex = Nothing
        If e.KeyCode <> Keys.Enter OrElse txtOrderSymbol.Text.Trim.Length = 0 Then Exit Sub
        e.SuppressKeyPress = True
        If moOTUtility IsNot Nothing AndAlso moOTUtility.GetSymbolInfo(txtOrderSymbol.Text.Trim.ToUpperInvariant, If(moDP Is Nothing, "", moDP.Country), oSymbol) Then
            RaiseEvent OnSymbolChange(oSymbol)
        End If
    End Sub

    ''' <summary>The option chain of the symbol: the option picked becomes the order's instrument.</summary>
    Private Sub cmdOptionChain_Click(sender As Object, e As EventArgs) Handles cmdOptionChain.Click
        If moDP Is Nothing OrElse moDP.OptionData Is Nothing Then Exit Sub
        Dim oChain As New ctlOptionChain With {.Dock = DockStyle.Fill}
        Using oForm As New Form With {.Text = TL("Option Chain - %1", moDP.Symbol), .Width = 700, .Height = 500}
            Dim oPicked As IOption = Nothing
            oForm.Controls.Add(oChain)
            oChain.Initialize(moDP, moDP.NumRec - 1, False, 0, Nothing, Nothing)
            AddHandler oChain.SelectedContract, Sub(colPositions As SortedList(Of String, CPositionInfo))
                                                    If colPositions.Count > 0 Then
                                                        oPicked = colPositions.Values(0).Contract
                                                        oForm.Close()
                                                    End If
                                                End Sub
            oForm.ShowDialog(Me)
            If oPicked IsNot Nothing Then RaiseEvent OnSetTradeInfo(oPicked)
        End Using
    End Sub

    ''' <summary>The trade calculator: the quantity it gives becomes the order's.</summary>
    Private Sub cmdTradeCalculator_Click(sender As Object, e As EventArgs) Handles cmdTradeCalculator.Click
        Dim fQuantity, fSpreadRatio As Single
        If moDP Is Nothing OrElse moDP.NumRec <= 0 Then Exit Sub
        Dim oTradeSize As New CTradeSize(moSymbol, moDP.Date(moDP.NumRec - 1), moDP.Close(moDP.NumRec - 1), 0, moOrderSupport, If(moOTUtility Is Nothing, "", moOTUtility.ProfileName), False)
        oTradeSize.UpdateAccount(msAccountName)
        Using oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            Dim tParams As CTradeSize.TypeTradeSizeParameters = oTradeSize.LoadParameters(oIni, "AllocationControl", moDP)
            Using oForm As New frmAllocation
                oForm.Initialize(moDP, moTradePlan, oTradeSize, tParams, 0, oIni, False)
                If oForm.ShowDialog(Me) = DialogResult.OK Then
                    oForm.GetValues(fQuantity, fSpreadRatio)
                    oForm.Terminate(oIni, oIni)
                    If fQuantity > 0 Then txtQuantity.Text = CStr(fQuantity)
                End If
            End Using
        End Using
    End Sub

End Class
