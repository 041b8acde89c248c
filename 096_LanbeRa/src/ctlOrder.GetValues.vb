Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix

''' <summary>
''' Reading the control back into its order: the host (ctlTradePlanEditor.UpdateOrderData) calls
''' GetValues on each OrderDataChanged. Written for this project from that caller, as the reverse of
''' SetValues.
''' </summary>
Partial Public Class ctlOrder

    ''' <summary>
    ''' Copies what the control shows into the order: action, amount (percent), class (a leg picked
    ''' as the class gives its leg), type, time in force, the option row, the stop and limit rows and
    ''' the advanced settings. A locked order (submitted or filled) is left as it is; a box whose text
    ''' is not a number keeps the order's value.
    ''' </summary>
    Public Sub GetValues(ByVal oTPOrder As ITradePlanOrder)
        Dim nLegID As Integer
        Dim anOrderTypes() As IOrder.enuOrderType = Nothing
        Dim nSymbolType As enuSymbolType
        Dim oItem As Object

        If oTPOrder Is Nothing OrElse mbLocked Then Exit Sub

        If cmbOrderActions.SelectedIndex >= 0 Then
            oTPOrder.OrderAction = FromText(Of IOrder.enuOrderAction)(CStr(cmbOrderActions.SelectedItem), Function(n) COrderUtils.OrderActionToString(n), oTPOrder.OrderAction)
        End If
        If IsNumeric(txtQuantity.Text) Then oTPOrder.QuantityPercent = CSng(txtQuantity.Text)

        oTPOrder.OrderClass = GetSelectedClass()
        nLegID = GetSelectedLegID()
        If nLegID >= 0 Then oTPOrder.LegID = nLegID

        ' The types were listed in the order GetOrderTypes gives them for the class's symbol type
        ' (SetValues and cmdOrderAdvanced_Click make the same choice).
        If oTPOrder.OrderClass = enuOrderClass.EquityUnit OrElse oTPOrder.OrderClass = enuOrderClass.Contract Then
            nSymbolType = moTradePlan.SymbolType
        Else
            nSymbolType = enuSymbolType.IndexOption
        End If
        moOrderSupport.GetOrderTypes(nSymbolType, anOrderTypes)
        If anOrderTypes IsNot Nothing AndAlso cmbOrderTypes.SelectedIndex >= 0 AndAlso cmbOrderTypes.SelectedIndex < anOrderTypes.Length Then
            oTPOrder.OrderType = anOrderTypes(cmbOrderTypes.SelectedIndex)
        End If
        If cmbOrderTIFs.SelectedIndex >= 0 Then
            oTPOrder.OrderTIF = FromText(Of IOrder.enuTimeInForce)(CStr(cmbOrderTIFs.SelectedItem), Function(n) COrderUtils.OrderTIFToString(n), oTPOrder.OrderTIF)
        End If

        ' Option row
        If IsNumeric(txtOptionRoll.Text) Then oTPOrder.OptionRoll = CInt(txtOptionRoll.Text)
        If cmbOptionExpiration.SelectedIndex >= 0 Then oTPOrder.OptionExpiration = cmbOptionExpiration.SelectedIndex
        oTPOrder.OptionITM = (cmbOptionITM.SelectedIndex = 0)
        If cmbOptionOffset.SelectedIndex >= 0 Then oTPOrder.OptionOffsetAmount = cmbOptionOffset.SelectedIndex
        oTPOrder.UseWeeklyOptions = chkUseWeeklyOptions.Checked

        ' Stop row
        If IsNumeric(txtStopLevel.Text) Then oTPOrder.StopOffset = CDbl(txtStopLevel.Text)
        oItem = cmbStopUnits.SelectedItem
        If TypeOf oItem Is modAppUtils.ListItem Then oTPOrder.StopOffsetUnit = CType(CType(oItem, modAppUtils.ListItem).oData, IOrder.enuOffsetUnit)
        If cmbStopOffsets.SelectedIndex >= 0 Then
            oTPOrder.StopOffsetDirection = FromText(Of IOrder.enuOffsetDirection)(CStr(cmbStopOffsets.SelectedItem), Function(n) COrderUtils.OffsetDirectionToString(n), oTPOrder.StopOffsetDirection)
        End If

        ' Limit row
        If IsNumeric(txtLimitLevel.Text) Then oTPOrder.LimitOffset = CDbl(txtLimitLevel.Text)
        oItem = cmbLimitUnits.SelectedItem
        If TypeOf oItem Is modAppUtils.ListItem Then oTPOrder.LimitOffsetUnit = CType(CType(oItem, modAppUtils.ListItem).oData, IOrder.enuOffsetUnit)
        If cmbLimitOffsets.SelectedIndex >= 0 Then
            oTPOrder.LimitOffsetDirection = FromText(Of IOrder.enuOffsetDirection)(CStr(cmbLimitOffsets.SelectedItem), Function(n) COrderUtils.OffsetDirectionToString(n), oTPOrder.LimitOffsetDirection)
        End If

        ' The ATR periods and time limit are shown on the limit row when the order has one, else on
        ' the stop row (SetStopParams).
        If mbLimitVisible Then
            If IsNumeric(txtLimitATRPeriods.Text) Then oTPOrder.ATRPeriods = CInt(txtLimitATRPeriods.Text)
            If IsNumeric(txtLimitTimeLimit.Text) Then oTPOrder.TimeLimit = CInt(txtLimitTimeLimit.Text)
        Else
            If IsNumeric(txtStopATRPeriods.Text) Then oTPOrder.ATRPeriods = CInt(txtStopATRPeriods.Text)
            If IsNumeric(txtStopTimeLimit.Text) Then oTPOrder.TimeLimit = CInt(txtStopTimeLimit.Text)
        End If

        ' Advanced settings
        If Not String.IsNullOrEmpty(msOrderRoute) Then oTPOrder.OrderRoute = msOrderRoute
        oTPOrder.AllorNone = mbAllOrNone
        oTPOrder.TriggerAtTime = mbTimeTrigger
        oTPOrder.TriggerTime = mdTriggerTime
    End Sub

    ''' <summary>
    ''' The value of the enum whose text (as the combos list it) is sText; nDefault when none is.
    ''' </summary>
    Private Shared Function FromText(Of T)(ByVal sText As String, ByVal fnText As Func(Of T, String), ByVal nDefault As T) As T
        For Each n As T In [Enum].GetValues(GetType(T))
            If String.Equals(fnText(n), sText, StringComparison.OrdinalIgnoreCase) Then Return n
        Next
        Return nDefault
    End Function

End Class
