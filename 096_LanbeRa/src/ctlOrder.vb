' A WinForms user control that edits one order of a trade plan: its action, quantity percentage,
' security class, order type, time in force, option choices, and stop and limit offsets. A host
' calls Initialize once to store the plan, the order-support source, the order index and the
' wizard delegate, and to fill the fixed lists. It then calls SetValues to load an
' ITradePlanOrder, which rebuilds the class, type, action, time-in-force and unit lists, shows and
' positions only the rows that apply, and sizes the control. User edits go back to the host as
' events carrying the order index, while mbInit silences change events during code-driven filling.
Imports CallaRo
Imports PelviLix
Public Class ctlOrder
    Inherits ctlBase

    '************************************************************************************
    'Order Control
    '
    'Change Log:
    '1/10/07 - Moved common methods to PelviLix.
    '************************************************************************************

    Private Const ROW_HEIGHT As Integer = 48
    Private Const LABEL_TOP As Integer = 52
    Private Const CONTROL_TOP As Integer = 72

    ''' <summary>
    ''' Supplies the symbol type, template target and expected legs; both Initialize and SetValues
    ''' read it, so it must be set by Initialize before SetValues runs.
    ''' </summary>
    Private moTradePlan As ITradePlan
    ''' <summary>
    ''' Source of the order types, actions, time-in-force values and extended-hours support that
    ''' fill the combos for a given symbol type.
    ''' </summary>
    Private moOrderSupport As IOrderSupport
    ''' <summary>
    ''' Position of this order within the host's list; every raised event carries it so the host can
    ''' tell which order control sent it.
    ''' </summary>
    Private mnOrderIndex As Integer
    Private mdCurrentClose As Double
    ''' <summary>
    ''' When not Nothing, the control is in wizard mode, and SetValues and the Set*Params methods
    ''' disable most inputs.
    ''' </summary>
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    ''' <summary>
    ''' One entry per item in cmbOrderClasses, in the same order, so a combo index can be used
    ''' directly as a list index. Non-leg classes come first and day-trade legs are appended after
    ''' them.
    ''' </summary>
    Private mlistOrderClasses As New List(Of IOrderClassInfo)
    ''' <summary>
    ''' True while code is filling or selecting combo items, so the change handlers do not report
    ''' programmatic changes as user edits.
    ''' </summary>
    Private mbInit As Boolean
    ''' <summary>
    ''' Set in SetValues when the order is already submitted or filled; it disables the main inputs
    ''' and the Advanced and Delete buttons.
    ''' </summary>
    Private mbLocked As Boolean
    Private mbStrategyWizard As Boolean

    ''' <summary>
    ''' Advanced settings kept between calls: SetValues loads them from the order, and the Advanced
    ''' dialog edits them.
    ''' </summary>
    Private msOrderRoute As String
    Private mbAllOrNone As Boolean
    Private mbTimeTrigger As Boolean
    Private mdTriggerTime As Date

    ''' <summary>
    ''' Which optional rows are showing. The Set*Params methods set these flags, and they drive row
    ''' placement and CalcHeightNeeded.
    ''' </summary>
    Private mbPutCallVisible As Boolean
    Private mbLimitVisible As Boolean
    Private mbStopVisible As Boolean

    ''' <summary>
    ''' Raised after a user edit passes validation or changes a selection, but not while mbInit is
    ''' set.
    ''' </summary>
    Friend Event OrderDataChanged(ByVal nOrderIndex As Integer)
    Friend Event DeleteOrder(ByVal nOrderIndex As Integer)
    Friend Event AddStrategyWizardParam(ByVal nOrderIndex As Integer, ByVal sName As String)

    ''' <summary>
    ''' Fills the labels, buttons and tooltips with localized text from modLocalize.TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        lblOrderAction.Text = modLocalize.TL("Order Action:")
        lblQuantity.Text = modLocalize.TL("Amt (%):")
        lblSecurityType.Text = modLocalize.TL("Security:")

        lblOptionRoll.Text = modLocalize.TL("Roll:")
        lblOptionExpiration.Text = modLocalize.TL("Exp:")
        lblOptionITM.Text = modLocalize.TL("ITM\OTM:")
        lblOrderType.Text = modLocalize.TL("Order Type:")

        lblStopLevel.Text = modLocalize.TL("Level:")
        lblStopUnits.Text = modLocalize.TL("Stop Units:")
        lblStopOffset.Text = modLocalize.TL("Stop Offset")
        lblOrderTIF.Text = modLocalize.TL("Time in Force:")

        lblLimitLevel.Text = modLocalize.TL("Level:")
        lblLimitUnits.Text = modLocalize.TL("Limit Units:")
        lblLimitOffset.Text = modLocalize.TL("Limit Offset:")

        lblStopATRPeriods.Text = modLocalize.TL("ATR Periods:")
        lblStopTimeLimit.Text = modLocalize.TL("Periods in Force:")
        chkUseWeeklyOptions.Text = modLocalize.TL("Allow Use of Weekly Options")

        cmdAdvanced.Text = modLocalize.TL("Advanced")
        cmdDelete.Text = modLocalize.TL("Delete")

        ttMain.SetToolTip(cmbOrderActions, modLocalize.TL("The action of the order."))
        ttMain.SetToolTip(txtQuantity, modLocalize.TL("The percentage of total quantity to trade in this order."))
        ttMain.SetToolTip(cmbOrderClasses, modLocalize.TL("The security class for this order."))
        ttMain.SetToolTip(txtLimitLevel, modLocalize.TL("The limit level number."))
        ttMain.SetToolTip(txtStopLevel, modLocalize.TL("The stop level number."))
        ttMain.SetToolTip(cmbOrderTIFs, modLocalize.TL("Available order time in force values."))
        ttMain.SetToolTip(txtStopATRPeriods, modLocalize.TL("The number of periods to use for any ATR based order levels."))
        ttMain.SetToolTip(txtStopTimeLimit, modLocalize.TL("The number of periods the order should remain active for."))
        ttMain.SetToolTip(txtLimitATRPeriods, modLocalize.TL("The number of periods to use for any ATR based order levels."))
        ttMain.SetToolTip(txtLimitTimeLimit, modLocalize.TL("The number of periods the order should remain active for."))
        ttMain.SetToolTip(chkUseWeeklyOptions, modLocalize.TL("Consider weekly options when finding contract."))

    End Sub

    ''' <summary>
    ''' Opens the advanced-order dialog for the selected order type and copies its values back only
    ''' when the user confirms with OK.
    ''' </summary>
    Private Sub cmdOrderAdvanced_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdvanced.Click

        Dim frmOrderAdv As New frmOrderAdvanced
        Dim eToU As DialogResult
        Dim anOrderTypes() As IOrder.enuOrderType
        Dim anOrderActions() As IOrder.enuOrderAction
        Dim anOrderTIFs() As IOrder.enuTimeInForce
        Dim sSupportedTypes() As String
        Dim bExtendedHoursSupport As Boolean
        Dim nOrderType As IOrder.enuOrderType
        Dim nOrderClass As IOrder.enuOrderClass
        Dim nSymbolType As enuSymbolType

        ' The selected order type is used below as an array index, so nothing is done when the
        ' type combo is empty.
        If cmbOrderTypes.Items.Count <= 0 Then Exit Sub

        nOrderClass = GetSelectedClass()

        ' Equity and contract orders use the plan's own symbol type, and every other class is
        ' looked up as an index option, the same rule SetValues uses.
        If (nOrderClass = enuOrderClass.EquityUnit) OrElse (nOrderClass = enuOrderClass.Contract) Then
            nSymbolType = moTradePlan.SymbolType
        Else
            nSymbolType = enuSymbolType.IndexOption
        End If

        moOrderSupport.GetOrderTypes(nSymbolType, anOrderTypes)

        ' Works only while cmbOrderTypes holds the same GetOrderTypes list in the same order as
        ' PopulateOrderTypes added it. For example, if the list is {Market, Limit} and index 1 is
        ' selected, Limit is the type whose support is queried.
        nOrderType = anOrderTypes(cmbOrderTypes.SelectedIndex)

        moOrderSupport.GetOrderTypeSupport(nSymbolType, nOrderType, anOrderActions, sSupportedTypes, anOrderTIFs, bExtendedHoursSupport)

        ' The dialog receives the route choices and the all-or-none and extended-hours support for
        ' this type, along with the current stored values as its starting state.
        frmOrderAdv.Initialize(sSupportedTypes, moOrderSupport.AllorNone, bExtendedHoursSupport, _
            msOrderRoute, mbAllOrNone, mbTimeTrigger, mdTriggerTime)

        eToU = frmOrderAdv.ShowDialog()

        If eToU = Windows.Forms.DialogResult.OK Then

            frmOrderAdv.GetValues(msOrderRoute, mbAllOrNone, mbTimeTrigger, mdTriggerTime)

            'Raise the event.
            RaiseEvent OrderDataChanged(mnOrderIndex)

        End If

        ' The dialog is disposed on every path, whether or not it was confirmed.
        frmOrderAdv.Dispose()

    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        RaiseEvent DeleteOrder(mnOrderIndex)
    End Sub

    ''' <summary>
    ''' Limits the numeric text boxes to number-like keys. Codes 45 to 57 (minus, period, slash and
    ''' digits 0 to 9) pass the first test, and outside that range only backspace (8) and comma (44)
    ''' are let through. Any other key is marked handled, so it never reaches the box.
    ''' </summary>
    Private Sub OrderData_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtQuantity.KeyPress, _
    txtStopLevel.KeyPress, txtStopATRPeriods.KeyPress, txtStopTimeLimit.KeyPress, _
    txtLimitLevel.KeyPress, txtLimitATRPeriods.KeyPress, txtLimitTimeLimit.KeyPress, _
    txtOptionRoll.KeyPress

        Dim oTextBox As TextBox

        oTextBox = CType(sender, TextBox)

        If Asc(e.KeyChar) < 45 Or Asc(e.KeyChar) > 57 Then
            If Asc(e.KeyChar) <> 8 And Asc(e.KeyChar) <> 46 And Asc(e.KeyChar) <> 44 Then
                'Ok the value is not a backspace, a period, or a comma.
                e.Handled = True
            End If
        End If

        oTextBox.Focus()

    End Sub

    ''' <summary>
    ''' Checks a numeric box when it loses focus. Text that VB's IsNumeric rejects, including an
    ''' empty box, cancels the focus change and undoes the last edit. A valid value is reported to
    ''' the host.
    ''' </summary>
    Private Sub OrderData_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles txtQuantity.Validating, txtStopLevel.Validating, txtStopATRPeriods.Validating, txtStopTimeLimit.Validating, _
    txtLimitLevel.Validating, txtLimitATRPeriods.Validating, txtLimitTimeLimit.Validating, _
    txtOptionRoll.Validating

        Dim oTextBox As TextBox = CType(sender, TextBox)

        e.Cancel = Not IsNumeric(oTextBox.Text)

        If e.Cancel Then

            oTextBox.Undo()

        Else

            RaiseEvent OrderDataChanged(mnOrderIndex)

        End If

    End Sub
    ''' <summary>
    ''' One handler serves every combo on the control, so any user selection change raises a single
    ''' OrderDataChanged for this order.
    ''' </summary>
    Private Sub OrderParam_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cmbOrderClasses.SelectedIndexChanged, cmbOrderTypes.SelectedIndexChanged, _
        cmbOrderActions.SelectedIndexChanged, cmbOrderTIFs.SelectedIndexChanged, cmbOptionExpiration.SelectedIndexChanged, _
        cmbOptionITM.SelectedIndexChanged, cmbOptionOffset.SelectedIndexChanged, cmbStopOffsets.SelectedIndexChanged, cmbStopUnits.SelectedIndexChanged, _
        cmbLimitOffsets.SelectedIndexChanged, cmbLimitUnits.SelectedIndexChanged
        'Make sure we are not calling a change event in the Initialize procedure
        If mbInit Then Exit Sub

        'Raise the event.
        RaiseEvent OrderDataChanged(mnOrderIndex)

    End Sub
    Private Sub chkUseWeeklyOptions_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseWeeklyOptions.CheckedChanged
        'Make sure we are not calling a change event in the Initialize procedure
        If mbInit Then Exit Sub

        'Raise the event.
        RaiseEvent OrderDataChanged(mnOrderIndex)
    End Sub
    ''' <summary>
    ''' Clicking the stop level box asks the host to add "StopLevel" as a strategy wizard parameter.
    ''' The limit box does the same with "LimitLevel".
    ''' </summary>
    Private Sub txtStopQuantity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtStopLevel.Click

        'Raise the event for a strategy wizard parameter.
        RaiseEvent AddStrategyWizardParam(mnOrderIndex, "StopLevel")

    End Sub

    Private Sub txtLimitQuantity_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLimitLevel.Click

        'Raise the event for a strategy wizard parameter.
        RaiseEvent AddStrategyWizardParam(mnOrderIndex, "LimitLevel")

    End Sub

    ''' <summary>
    ''' Must run before SetValues: it stores the plan, the order-support source, the index, the
    ''' close and the wizard delegate, then fills the class, option and offset-direction lists.
    ''' </summary>
    Public Sub Initialize(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal nOrderIndex As Integer, ByVal nAllowedClass As enuOrderClass, _
    ByVal dCurrentClose As Double, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        moTradePlan = oTradePlan
        moOrderSupport = oOrderSupport
        mnOrderIndex = nOrderIndex
        mdCurrentClose = dCurrentClose
        mdelAddParam = delAddParam

        If mbStrategyWizard = True Then
            txtLimitLevel.Cursor = Cursors.Hand
            txtStopLevel.Cursor = Cursors.Hand
        End If

        ' Filling the combos sets SelectedIndex, which raises SelectedIndexChanged. Holding mbInit
        ' true stops those from raising OrderDataChanged, and the Finally block clears it even if
        ' filling throws.
        mbInit = True

        Try
            InitOrderData(nAllowedClass)
        Finally
            mbInit = False
        End Try

    End Sub

    ''' <summary>
    ''' Loads one order into the control. The order of steps matters: legs are rebuilt before the
    ''' class index is looked up, types and actions are filled before they are selected, and units
    ''' are filled before SetStopParams and SetLimitParams select from them. The option row is set
    ''' before stop and limit because their positions depend on mbPutCallVisible, and the height is
    ''' computed last.
    ''' </summary>
    Public Sub SetValues(ByVal nStep As Integer, ByVal oTPOrder As ITradePlanOrder)
        Dim nSymbolType As enuSymbolType

        mbInit = True

        Try
            ' A submitted or filled order becomes read-only for the rest of this call.
            mbLocked = oTPOrder.OrderSubmitted OrElse oTPOrder.OrderFilled
            'Get our "common" data
            UpdateLegs(nStep)

            If oTPOrder.OrderClass = enuOrderClass.EquityUnit OrElse oTPOrder.OrderClass = enuOrderClass.Contract Then
                nSymbolType = moTradePlan.SymbolType
            Else
                nSymbolType = enuSymbolType.IndexOption
            End If

            'Initialize our order types.
            InitOrderTypes(nSymbolType)

            'Setup our control based on the order class and type data
            InitOrderParameters(nSymbolType, oTPOrder.OrderType)

            ' If the order's action text is not in the list, IndexOf gives -1 and the combo is
            ' left with no selection.
            cmbOrderActions.SelectedIndex = cmbOrderActions.Items.IndexOf(COrderUtils.OrderActionToString(oTPOrder.OrderAction))                     'Initialize Order Actions
            txtQuantity.Text = oTPOrder.QuantityPercent.ToString()     'Initialize Quantity
            cmbOrderClasses.SelectedIndex = GetClassIndex(oTPOrder)                                                             'Set Order Class
            ' The stored type may not be offered for this symbol type, so the first listed type is
            ' selected instead. The time in force below follows the same rule.
            If cmbOrderTypes.Items.IndexOf(COrderUtils.OrderTypeToString(oTPOrder.OrderType)) >= 0 Then 'Note, may not exist
                cmbOrderTypes.SelectedIndex = cmbOrderTypes.Items.IndexOf(COrderUtils.OrderTypeToString(oTPOrder.OrderType))      'Initialize Order Type
            Else
                'defaults to the first order type.
                cmbOrderTypes.SelectedIndex = 0
            End If
            If cmbOrderTIFs.Items.IndexOf(COrderUtils.OrderTIFToString(oTPOrder.OrderTIF)) >= 0 Then
                cmbOrderTIFs.SelectedIndex = cmbOrderTIFs.Items.IndexOf(COrderUtils.OrderTIFToString(oTPOrder.OrderTIF))                       'Initialize Order TIF
            Else
                'defaults to the first time in force.
                cmbOrderTIFs.SelectedIndex = 0
            End If
            PopulateUnits(oTPOrder.OrderClass)

            SetOptionParams(oTPOrder)
            SetStopParams(oTPOrder)
            SetLimitParams(oTPOrder)

            msOrderRoute = oTPOrder.OrderRoute
            mbAllOrNone = oTPOrder.AllorNone

            mbTimeTrigger = oTPOrder.TriggerAtTime
            mdTriggerTime = oTPOrder.TriggerTime

            ' Main inputs stay editable only when the order is neither locked nor shown in wizard
            ' mode.
            cmbOrderActions.Enabled = (Not mbLocked) AndAlso (mdelAddParam Is Nothing)
            txtQuantity.Enabled = (Not mbLocked) AndAlso (mdelAddParam Is Nothing)
            cmbOrderClasses.Enabled = (Not mbLocked) AndAlso (mdelAddParam Is Nothing)
            cmbOrderTypes.Enabled = (Not mbLocked) AndAlso (mdelAddParam Is Nothing)
            cmbOrderTIFs.Enabled = (Not mbLocked) AndAlso (mdelAddParam Is Nothing)

            cmdAdvanced.Enabled = (Not mbLocked) AndAlso (mdelAddParam Is Nothing)
            cmdDelete.Enabled = (Not mbLocked) AndAlso (mdelAddParam Is Nothing)

            lblLegID.Text = modLocalize.TL("%1)", CTradePlanUtils.LegIDToAlpha(oTPOrder.LegID))

            ' Resizes to fit the rows that SetOptionParams, SetStopParams and SetLimitParams just
            ' made visible.
            Me.Height = CalcHeightNeeded()

        Finally
            mbInit = False
        End Try


    End Sub
    ''' <summary>
    ''' For a multi-leg order, selects the MultiLeg type and hides the type, time-in-force and
    ''' Advanced controls. Passing False shows them again but does not change the selection.
    ''' </summary>
    Public Sub SetMultiLeg(ByVal bMultiLeg As Boolean)
        If bMultiLeg Then cmbOrderTypes.SelectedItem = COrderUtils.OrderTypeToString(IOrder.enuOrderType.MultiLeg)
        lblOrderType.Visible = Not bMultiLeg
        cmbOrderTypes.Visible = Not bMultiLeg
        lblOrderTIF.Visible = Not bMultiLeg
        cmbOrderTIFs.Visible = Not bMultiLeg
        cmdAdvanced.Visible = Not bMultiLeg
    End Sub
    ''' <summary>
    ''' Adds up the height from the visibility flags: the base row, plus one row for options, plus
    ''' one row each for stop and limit, plus 2 for the border. For example, with option, stop and
    ''' limit all showing, 48 + 48 + 96 + 2 = 194. With only the base row, the result is 50.
    ''' </summary>
    Public Function CalcHeightNeeded() As Integer
        Dim nHeight As Integer

        nHeight = ROW_HEIGHT

        If mbPutCallVisible Then nHeight += ROW_HEIGHT

        If mbStopVisible AndAlso mbLimitVisible Then
            nHeight += ROW_HEIGHT * 2
        ElseIf mbStopVisible OrElse mbLimitVisible Then
            nHeight += ROW_HEIGHT
        End If

        Return nHeight + 2 'For border

    End Function
    ''' <summary>
    ''' Builds the non-leg order classes and the fixed option and offset-direction lists. The lists
    ''' are added to, not cleared, so this is meant to run once per control.
    ''' </summary>
    Private Sub InitOrderData(ByVal nAllowedClass As enuOrderClass)
        Dim nClass As enuOrderClass
        Dim nDir As enuOffsetDirection
        Dim oClassInfo As IOrderClassInfo
        Dim nStartClass As enuOrderClass

        'If it is a DCT we use multi-leg order classes
        If moTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.DayTradeTemplate Then
            ' Day-trade templates start the class range at Position. Others start at EquityUnit.
            ' Every enum value from the start through nAllowedClass, inclusive, becomes a class
            ' entry.
            nStartClass = enuOrderClass.Position
        Else
            nStartClass = enuOrderClass.EquityUnit
        End If

        mlistOrderClasses.Clear()

        For nClass = nStartClass To nAllowedClass
            oClassInfo = New COrderClassInfo
            oClassInfo.IsLeg = False
            ' A LegID of -1 marks a plain class entry, the same value GetSelectedLegID returns
            ' when no leg is selected.
            oClassInfo.LegID = -1
            oClassInfo.OrderClass = nClass
            mlistOrderClasses.Add(oClassInfo)
        Next

        PopulateOrderClasses()

        ' 21 expiration choices, "C" then "C +1" through "C +20". SetOptionParams uses the order's
        ' OptionExpiration directly as the index, so 3 selects "C +3".
        For nClass = 0 To 20
            If nClass = 0 Then
                cmbOptionExpiration.Items.Add("C")
            Else
                cmbOptionExpiration.Items.Add("C +" & nClass)
            End If
        Next

        ' Index 0 is ITM and index 1 is OTM. SetOptionParams relies on this order.
        cmbOptionITM.Items.Add("ITM")
        cmbOptionITM.Items.Add("OTM")

        ' Offset choices "+0" through "+10". The index equals the order's OptionOffsetAmount.
        For nClass = 0 To 10
            cmbOptionOffset.Items.Add("+" & nClass)
        Next

        cmbOptionITM.SelectedIndex = 0

        ' The stop and limit combos get the same direction list, from Up through enuBelowFairValue in
        ' enum order.
        For nDir = enuOffsetDirection.Up To enuOffsetDirection.enuBelowFairValue
            cmbStopOffsets.Items.Add(COrderUtils.OffsetDirectionToString(nDir))
            cmbLimitOffsets.Items.Add(COrderUtils.OffsetDirectionToString(nDir))
        Next


        cmbStopOffsets.SelectedIndex = 0
        cmbLimitOffsets.SelectedIndex = 0


    End Sub

    ''' <summary>
    ''' Fills the type combo with the types the order-support source reports for this symbol type.
    ''' </summary>
    Private Sub InitOrderTypes(ByVal nSymbolType As enuSymbolType)
        Dim anOrderTypes() As IOrder.enuOrderType

        moOrderSupport.GetOrderTypes(nSymbolType, anOrderTypes)

        PopulateOrderTypes(anOrderTypes)

    End Sub

    ''' <summary>
    ''' Fills the actions and times in force for the order's type. If that type is not supported for
    ''' the symbol type, the MultiLeg support data is used instead.
    ''' </summary>
    Private Sub InitOrderParameters(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As enuOrderType)
        Dim anOrderActions() As IOrder.enuOrderAction
        Dim anOrderTIFs() As IOrder.enuTimeInForce
        Dim sSupportedTypes() As String
        Dim bExtendedHoursSupport As Boolean

        If moOrderSupport.IsOrderTypeSupported(nSymbolType, nOrderType) = False Then
            nOrderType = IOrder.enuOrderType.MultiLeg
        End If

        moOrderSupport.GetOrderTypeSupport(nSymbolType, nOrderType, anOrderActions, sSupportedTypes, anOrderTIFs, bExtendedHoursSupport)

        PopulateOrderActions(anOrderActions)

        PopulateOrderTIFs(anOrderTIFs)

    End Sub

    ''' <summary>
    ''' Rebuilds the class combo from mlistOrderClasses, one item per entry in list order: legs show
    ''' as "Leg" plus their letter, and other classes show their class name.
    ''' </summary>
    Private Sub PopulateOrderClasses()
        Dim oClassInfo As IOrderClassInfo
        Dim nClass As Integer
        Dim oLastItem As Object = Nothing

        ' The current item is captured before Clear because clearing the items drops the
        ' selection.
        If cmbOrderClasses.SelectedIndex >= 0 Then oLastItem = cmbOrderClasses.Items(cmbOrderClasses.SelectedIndex)

        cmbOrderClasses.Items.Clear()

        For nClass = 0 To mlistOrderClasses.Count - 1

            oClassInfo = mlistOrderClasses(nClass)

            If oClassInfo.IsLeg Then
                cmbOrderClasses.Items.Add(modLocalize.TL("Leg %1", CTradePlanUtils.LegIDToAlpha(oClassInfo.LegID)))
            Else
                cmbOrderClasses.Items.Add(COrderUtils.OrderClassToString(oClassInfo.OrderClass))
            End If

        Next

        ' Reselects the previous item if it is still present. Index 0 or a missing item both end
        ' up at index 0, so a non-empty list always has a selection afterwards. The three Populate
        ' methods below use the same pattern.
        If Not oLastItem Is Nothing AndAlso cmbOrderClasses.Items.IndexOf(oLastItem) > 0 Then
            cmbOrderClasses.SelectedIndex = cmbOrderClasses.Items.IndexOf(oLastItem)
        Else
            cmbOrderClasses.SelectedIndex = 0
        End If

    End Sub

    Private Sub PopulateOrderTypes(ByVal anOrderTypes() As enuOrderType)
        Dim nType As Integer
        Dim oLastItem As Object = Nothing

        If cmbOrderTypes.SelectedIndex >= 0 Then oLastItem = cmbOrderTypes.Items(cmbOrderTypes.SelectedIndex)

        cmbOrderTypes.Items.Clear()

        For nType = 0 To anOrderTypes.Length - 1
            cmbOrderTypes.Items.Add(COrderUtils.OrderTypeToString(anOrderTypes(nType)))
        Next

        If Not oLastItem Is Nothing AndAlso cmbOrderTypes.Items.IndexOf(oLastItem) > 0 Then
            cmbOrderTypes.SelectedIndex = cmbOrderTypes.Items.IndexOf(oLastItem)
        Else
            cmbOrderTypes.SelectedIndex = 0
        End If

    End Sub

    Private Sub PopulateOrderActions(ByVal anOrderActions() As enuOrderAction)
        Dim nAct As Integer
        Dim oLastItem As Object = Nothing

        If cmbOrderActions.SelectedIndex >= 0 Then oLastItem = cmbOrderActions.Items(cmbOrderActions.SelectedIndex)

        cmbOrderActions.Items.Clear()

        For nAct = 0 To anOrderActions.Length - 1
            cmbOrderActions.Items.Add(COrderUtils.OrderActionToString(anOrderActions(nAct)))
        Next

        If Not oLastItem Is Nothing AndAlso cmbOrderActions.Items.IndexOf(oLastItem) > 0 Then
            cmbOrderActions.SelectedIndex = cmbOrderActions.Items.IndexOf(oLastItem)
        Else
            cmbOrderActions.SelectedIndex = 0
        End If

    End Sub

    Private Sub PopulateOrderTIFs(ByVal anOrderTIFs() As enuTimeInForce)
        Dim nTIF As Integer
        Dim oLastItem As Object = Nothing

        If cmbOrderTIFs.SelectedIndex >= 0 Then oLastItem = cmbOrderTIFs.Items(cmbOrderTIFs.SelectedIndex)

        cmbOrderTIFs.Items.Clear()

        For nTIF = 0 To anOrderTIFs.Length - 1
            cmbOrderTIFs.Items.Add(COrderUtils.OrderTIFToString(anOrderTIFs(nTIF)))
        Next

        If Not oLastItem Is Nothing AndAlso cmbOrderTIFs.Items.IndexOf(oLastItem) > 0 Then
            cmbOrderTIFs.SelectedIndex = cmbOrderTIFs.Items.IndexOf(oLastItem)
        Else
            cmbOrderTIFs.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' For day-trade templates only, replaces the leg entries in the class list with the legs the
    ''' plan expects at step nStep.
    ''' </summary>
    Private Sub UpdateLegs(ByVal nStep As Integer)
        Dim oClassInfo As IOrderClassInfo
        Dim oExistingLegs As New List(Of IOrderClassInfo)
        Dim oLeg As IOrderClassInfo
        Dim oLegs As Dictionary(Of Integer, IOrderClassInfo)

        If moTradePlan.TemplateTarget <> ITradePlanTemplate.enuTemplateTarget.DayTradeTemplate Then Exit Sub

        'Get our existing legs
        For Each oClassInfo In mlistOrderClasses
            If oClassInfo.IsLeg Then oExistingLegs.Add(oClassInfo)
        Next

        'Remove them from our order classes
        For Each oLeg In oExistingLegs
            mlistOrderClasses.Remove(oLeg)
        Next

        'Add the current legs
        If nStep > 0 Then
            oLegs = moTradePlan.GetExpectedLegs(nStep, Nothing, -1)
            For Each oLeg In oLegs.Values
                oClassInfo = New COrderClassInfo
                oClassInfo.IsLeg = True
                oClassInfo.IsLong = oLeg.IsLong
                oClassInfo.LegID = oLeg.LegID
                oClassInfo.OptionContract = oLeg.OptionContract
                oClassInfo.OrderClass = oLeg.OrderClass
                oClassInfo.QuantityPercent = oLeg.QuantityPercent
                mlistOrderClasses.Add(oClassInfo)
            Next
        End If

        'Repopulate our combo box
        PopulateOrderClasses()

    End Sub

    ''' <summary>
    ''' Fills the stop and limit unit combos with ListItems that pair each unit value with its
    ''' display text.
    ''' </summary>
    Private Sub PopulateUnits(ByVal nOrderClass As enuOrderClass)
        Dim nUnit As enuOffsetUnit

        cmbStopUnits.Items.Clear()
        cmbLimitUnits.Items.Clear()

        ' Takes units 0 through 5 but skips PreviousDayAverageSpread here, so that for equity and
        ' contract orders it is added once, at the end of the list. Other classes never offer it.
        For nUnit = 0 To CType(5, IOrder.enuOffsetUnit)
            If nUnit <> IOrder.enuOffsetUnit.PreviousDayAverageSpread Then
                cmbStopUnits.Items.Add(New modAppUtils.ListItem(nUnit, COrderUtils.OffsetUnitToString(nUnit)))
                cmbLimitUnits.Items.Add(New modAppUtils.ListItem(nUnit, COrderUtils.OffsetUnitToString(nUnit)))
            End If
        Next

        If nOrderClass = IOrder.enuOrderClass.EquityUnit OrElse nOrderClass = IOrder.enuOrderClass.Contract Then
            cmbStopUnits.Items.Add(New modAppUtils.ListItem(IOrder.enuOffsetUnit.PreviousDayAverageSpread, COrderUtils.OffsetUnitToString(IOrder.enuOffsetUnit.PreviousDayAverageSpread)))
            cmbLimitUnits.Items.Add(New modAppUtils.ListItem(IOrder.enuOffsetUnit.PreviousDayAverageSpread, COrderUtils.OffsetUnitToString(IOrder.enuOffsetUnit.PreviousDayAverageSpread)))
        End If

        cmbStopUnits.SelectedIndex = 0
        cmbLimitUnits.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Shows the option row only for Put and Call orders and loads the roll, expiration, ITM/OTM,
    ''' offset and weekly-option values.
    ''' </summary>
    Private Sub SetOptionParams(ByVal oTPOrder As ITradePlanOrder)

        mbPutCallVisible = oTPOrder.OrderClass = enuOrderClass.Put OrElse oTPOrder.OrderClass = enuOrderClass.Call

        lblPutCall.Visible = mbPutCallVisible
        lblOptionRoll.Visible = mbPutCallVisible
        lblOptionExpiration.Visible = mbPutCallVisible
        lblOptionITM.Visible = mbPutCallVisible
        txtOptionRoll.Visible = mbPutCallVisible
        cmbOptionExpiration.Visible = mbPutCallVisible
        cmbOptionITM.Visible = mbPutCallVisible
        cmbOptionOffset.Visible = mbPutCallVisible
        chkUseWeeklyOptions.Visible = mbPutCallVisible

        ' The final Enabled state of these option inputs comes from the wizard check further down,
        ' which sets the same properties again.
        txtOptionRoll.Enabled = (mbPutCallVisible AndAlso cmbOrderClasses.Enabled)
        cmbOptionExpiration.Enabled = txtOptionRoll.Enabled
        cmbOptionITM.Enabled = txtOptionRoll.Enabled
        cmbOptionOffset.Enabled = txtOptionRoll.Enabled
        chkUseWeeklyOptions.Enabled = txtOptionRoll.Enabled


        If mbPutCallVisible Then lblPutCall.Text = modUtility.TIIf(oTPOrder.OrderClass = enuOrderClass.Call, modLocalize.TL("Call:"), modLocalize.TL("Put:"))

        txtOptionRoll.Text = oTPOrder.OptionRoll.ToString()

        cmbOptionExpiration.SelectedIndex = oTPOrder.OptionExpiration
        ' ITM (index 0) is chosen when the order is marked ITM or is an equity-unit order.
        ' Otherwise OTM (index 1) is chosen.
        cmbOptionITM.SelectedIndex = modUtility.TIIf(oTPOrder.OptionITM OrElse (oTPOrder.OrderClass = enuOrderClass.EquityUnit), 0, 1)
        cmbOptionOffset.SelectedIndex = CInt(oTPOrder.OptionOffsetAmount)
        chkUseWeeklyOptions.Checked = oTPOrder.UseWeeklyOptions

        'Disable if in the wizard
        txtOptionRoll.Enabled = mdelAddParam Is Nothing
        cmbOptionExpiration.Enabled = mdelAddParam Is Nothing
        cmbOptionITM.Enabled = mdelAddParam Is Nothing
        cmbOptionOffset.Enabled = mdelAddParam Is Nothing
        chkUseWeeklyOptions.Enabled = mdelAddParam Is Nothing


    End Sub

    ''' <summary>
    ''' Shows the stop row for stop and trailing orders, places it under any option row, and enables
    ''' inputs according to the stop offset unit.
    ''' </summary>
    Private Sub SetStopParams(ByVal oTPOrder As ITradePlanOrder)
        Dim nTopRadioButton As Integer
        Dim bShowATRParams As Boolean

        mbStopVisible = COrderUtils.IsStopOrder(oTPOrder.OrderType) OrElse COrderUtils.IsTrailingOrder(oTPOrder.OrderType)

        lblStopOrder.Visible = mbStopVisible
        lblStopLevel.Visible = mbStopVisible
        lblStopOffset.Visible = mbStopVisible
        lblStopUnits.Visible = mbStopVisible
        txtStopLevel.Visible = mbStopVisible
        cmbStopOffsets.Visible = mbStopVisible
        cmbStopUnits.Visible = mbStopVisible
        ' The ATR-period and time-limit boxes on the stop row are hidden when the type is also a
        ' limit order, since the limit row carries its own copies.
        bShowATRParams = mbStopVisible AndAlso Not COrderUtils.IsLimitOrder(oTPOrder.OrderType)
        lblStopATRPeriods.Visible = bShowATRParams
        lblStopTimeLimit.Visible = bShowATRParams
        txtStopATRPeriods.Visible = bShowATRParams
        txtStopTimeLimit.Visible = bShowATRParams

        'Position the controls
        If mbStopVisible Then
            Dim nLabelTop As Integer
            Dim nControlTop As Integer

            ' The stop row is the first optional row, or the second when the option row shows.
            ' With the option row, labels go to 52 + 48 = 100 and inputs to 72 + 48 = 120.
            Select Case (mbPutCallVisible)
                Case False
                    nTopRadioButton = 0
                Case True
                    nTopRadioButton = 1
            End Select

            nLabelTop = LABEL_TOP + (ROW_HEIGHT * nTopRadioButton)
            nControlTop = CONTROL_TOP + (ROW_HEIGHT * nTopRadioButton)

            lblStopLevel.Top = nLabelTop
            lblStopOrder.Top = nControlTop + 2
            lblStopOffset.Top = nLabelTop
            lblStopUnits.Top = nLabelTop
            lblStopATRPeriods.Top = nLabelTop
            lblStopTimeLimit.Top = nLabelTop

            txtStopLevel.Top = nControlTop
            cmbStopOffsets.Top = nControlTop
            cmbStopUnits.Top = nControlTop
            txtStopATRPeriods.Top = nControlTop
            txtStopTimeLimit.Top = nControlTop

        End If

        'Enable based on the parameters
        txtStopLevel.Enabled = mbStopVisible AndAlso oTPOrder.StopOffsetUnit <> enuOffsetUnit.PreviousDayAverageSpread

        cmbStopUnits.Enabled = mbStopVisible AndAlso mdelAddParam Is Nothing

        cmbStopOffsets.Enabled = mbStopVisible AndAlso oTPOrder.StopOffsetUnit <> enuOffsetUnit.Fixed AndAlso _
            oTPOrder.StopOffsetUnit <> enuOffsetUnit.PreviousDayAverageSpread AndAlso mdelAddParam Is Nothing

        txtStopATRPeriods.Enabled = mbStopVisible AndAlso mdelAddParam Is Nothing AndAlso _
            oTPOrder.StopOffsetUnit = enuOffsetUnit.ATR

        'set the initial values.
        txtStopLevel.Text = oTPOrder.StopOffset.ToString()

        'Set the correct index
        cmbStopUnits.SelectedIndex = cmbStopUnits.Items.IndexOf(New modAppUtils.ListItem(oTPOrder.StopOffsetUnit, COrderUtils.OffsetUnitToString(oTPOrder.StopOffsetUnit)))
        cmbStopOffsets.SelectedIndex = cmbStopOffsets.Items.IndexOf(COrderUtils.OffsetDirectionToString(oTPOrder.StopOffsetDirection))

        ' ATRPeriods and TimeLimit are single fields on the order, shown in both the stop and the
        ' limit rows.
        txtStopATRPeriods.Text = oTPOrder.ATRPeriods.ToString()
        txtStopTimeLimit.Text = oTPOrder.TimeLimit.ToString()

    End Sub

    ''' <summary>
    ''' Shows the limit row for limit orders, places it under whichever option and stop rows are
    ''' visible, and enables inputs according to the limit offset unit.
    ''' </summary>
    Private Sub SetLimitParams(ByVal oTPOrder As ITradePlanOrder)
        Dim nTopRadioButton As Integer

        mbLimitVisible = COrderUtils.IsLimitOrder(oTPOrder.OrderType)

        lblLimitOrder.Visible = mbLimitVisible
        lblLimitLevel.Visible = mbLimitVisible
        lblLimitOffset.Visible = mbLimitVisible
        lblLimitUnits.Visible = mbLimitVisible
        lblLimitATRPeriods.Visible = mbLimitVisible
        lblLimitTimeLimit.Visible = mbLimitVisible
        txtLimitLevel.Visible = mbLimitVisible
        cmbLimitOffsets.Visible = mbLimitVisible
        cmbLimitUnits.Visible = mbLimitVisible
        txtLimitATRPeriods.Visible = mbLimitVisible
        txtLimitTimeLimit.Visible = mbLimitVisible

        If mbLimitVisible Then
            Dim nLabelTop As Integer
            Dim nControlTop As Integer

            ' The row index counts the visible rows above the limit row. With both the option and
            ' stop rows showing it is 2, putting labels at 52 + 96 = 148 and inputs at 168.
            Select Case (mbPutCallVisible)
                Case False
                    Select Case (mbStopVisible)
                        Case False
                            nTopRadioButton = 0
                        Case True
                            nTopRadioButton = 1
                    End Select

                Case True
                    Select Case (mbStopVisible)
                        Case False
                            nTopRadioButton = 1
                        Case True
                            nTopRadioButton = 2
                    End Select
            End Select

            nLabelTop = LABEL_TOP + (ROW_HEIGHT * nTopRadioButton)
            nControlTop = CONTROL_TOP + (ROW_HEIGHT * nTopRadioButton)

            lblLimitLevel.Top = nLabelTop
            lblLimitOrder.Top = nControlTop + 2
            lblLimitOffset.Top = nLabelTop
            lblLimitUnits.Top = nLabelTop
            lblLimitATRPeriods.Top = nLabelTop
            lblLimitTimeLimit.Top = nLabelTop

            txtLimitLevel.Top = nControlTop
            cmbLimitOffsets.Top = nControlTop
            cmbLimitUnits.Top = nControlTop
            txtLimitATRPeriods.Top = nControlTop
            txtLimitTimeLimit.Top = nControlTop

        End If

        txtLimitLevel.Enabled = (mbLimitVisible AndAlso oTPOrder.LimitOffsetUnit <> enuOffsetUnit.PreviousDayAverageSpread)

        cmbLimitUnits.Enabled = (mbLimitVisible AndAlso mdelAddParam Is Nothing)

        cmbLimitOffsets.Enabled = (mbLimitVisible AndAlso oTPOrder.LimitOffsetUnit <> enuOffsetUnit.Fixed AndAlso _
            oTPOrder.LimitOffsetUnit <> enuOffsetUnit.PreviousDayAverageSpread AndAlso mdelAddParam Is Nothing)

        ' ATR periods can be edited when the limit uses ATR, or when a spread order's stop uses
        ' ATR, and only outside wizard mode.
        txtLimitATRPeriods.Enabled = (mbLimitVisible AndAlso ((oTPOrder.LimitOffsetUnit = enuOffsetUnit.ATR) OrElse _
            ((oTPOrder.OrderType = enuOrderType.SpreadOrder) AndAlso (oTPOrder.StopOffsetUnit = enuOffsetUnit.ATR))) AndAlso _
            mdelAddParam Is Nothing)

        txtLimitLevel.Text = oTPOrder.LimitOffset.ToString()

        'Set the correct index
        cmbLimitUnits.SelectedIndex = cmbLimitUnits.Items.IndexOf(New modAppUtils.ListItem(oTPOrder.LimitOffsetUnit, COrderUtils.OffsetUnitToString(oTPOrder.LimitOffsetUnit)))
        cmbLimitOffsets.SelectedIndex = cmbLimitOffsets.Items.IndexOf(COrderUtils.OffsetDirectionToString(oTPOrder.LimitOffsetDirection))

        txtLimitATRPeriods.Text = oTPOrder.ATRPeriods.ToString()
        txtLimitTimeLimit.Text = oTPOrder.TimeLimit.ToString()

    End Sub

    ''' <summary>
    ''' Returns the LegID of the selected class entry if it is a leg, and -1 for a plain class or no
    ''' selection. The combo index is used directly as the mlistOrderClasses index.
    ''' </summary>
    Private Function GetSelectedLegID() As Integer
        Dim oClassInfo As IOrderClassInfo

        'Do we have a selection?
        If cmbOrderClasses.SelectedIndex >= 0 Then
            oClassInfo = mlistOrderClasses(cmbOrderClasses.SelectedIndex)
            'Is it a leg?
            If oClassInfo.IsLeg Then
                Return oClassInfo.LegID
            End If
        End If

        Return -1

    End Function

    ''' <summary>
    ''' Returns the class of the selected entry, or EquityUnit when nothing is selected.
    ''' </summary>
    Private Function GetSelectedClass() As enuOrderClass
        Dim oClassInfo As IOrderClassInfo

        'Do we have a selection?
        If cmbOrderClasses.SelectedIndex >= 0 Then
            'Get our class info
            oClassInfo = mlistOrderClasses(cmbOrderClasses.SelectedIndex)
            'Return the order class on the order classinfo
            Return oClassInfo.OrderClass
        End If

        Return enuOrderClass.EquityUnit

    End Function

    ''' <summary>
    ''' Returns the first class entry whose class matches the order's class. Since plain classes
    ''' come before legs, a matching plain class wins over a leg of the same class, and 0 is
    ''' returned when nothing matches.
    ''' </summary>
    Private Function GetClassIndex(ByVal oTPOrder As ITradePlanOrder) As Integer
        Dim oClassInfo As IOrderClassInfo
        Dim n As Integer

        'See if it is a match
        For n = 0 To mlistOrderClasses.Count - 1
            oClassInfo = mlistOrderClasses(n)
            If oClassInfo.OrderClass = oTPOrder.OrderClass Then Return n
        Next

        Return 0

    End Function
End Class
