' Runs a modal dialog for placing or editing a stock open order. Initialize must be called first.
' It loads the supported order types, actions, routes and time-in-force values into parallel
' arrays and combo boxes, and copies the existing order into the controls when editing. OK or
' Enter runs ValidateInput and sets DialogResult to OK only when every check passes. The caller
' then reads the choices back through GetValues, which maps each combo's SelectedIndex into its
' array. In virtual-broker mode the date field is hidden and the order is stamped with the current
' time; in notification mode the future-date confirmation is skipped.
Option Strict Off
Option Explicit On

Imports CallaRo.modLocalize
Imports CallaRo.NSConstants.NSAppSettings.Standard
Imports CallaRo.NSConstants
Imports PelviLix
Imports PelviLix.GlobalUtils

Public Class frmOrderSetup
	Inherits CallaRo.frmBase

	''' <summary>
	''' Set by Initialize; when true the fields are prefilled from the order, the symbol is locked
	''' and the title reads "Edit".
	''' </summary>
	Private mbEditing As Boolean
	''' <summary>
	''' When true, ValidateInput returns success before it asks about a future date.
	''' </summary>
	Private mbNotification As Boolean
	''' <summary>
	''' When true, the date row is hidden, date validation is skipped and GetValues stamps the order
	''' with Now.
	''' </summary>
	Private mbVirtualBroker As Boolean

	''' <summary>
	''' These four arrays run parallel to the combo boxes: item i of each combo is the display text
	''' of element i, so a SelectedIndex maps straight back to the enum or route value.
	''' </summary>
	Private manOrderActions() As CallaRo.IOrder.enuOrderAction
	Private masOrderRoutes() As String
	Private manOrderTypes() As CallaRo.IOrder.enuOrderType
	Private manOrderTIFs() As CallaRo.IOrder.enuTimeInForce

	Protected Overrides Sub TranslateForm()
		fraDetails.Text = TL("Order Details")
		lblSymbol.Text = TL("Symbol:")
		lblDateTime.Text = TL("Date:")
		lblOrder.Text = TL("Order Action:")
		lblRoute.Text = TL("Order Route:")
		lblType.Text = TL("Order Type:")
		lblStop.Text = TL("Stop Price:")
		lblLimitPrice.Text = TL("Limit Price:")
		lblTime.Text = TL("Time in Force:")
		lblQuantity.Text = TL("Quantity:")

		cmdCancel.Text = TL("&Cancel")
		cmdOk.Text = TL("&OK")
	End Sub

    ''' <summary>
    ''' DialogResult stays unset on a failed check, so the modal dialog remains open and the user
    ''' can correct the field named in the message box.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If ValidateInput() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

	Private Sub frmOrderSetup_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		If e.KeyCode = Keys.Enter Then
            If ValidateInput() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        End If
	End Sub

    ''' <summary>
    ''' Enables only the price boxes the selected type uses and clears any box it disables, so a
    ''' stale price is not left behind when the type changes.
    ''' </summary>
    Private Sub cmbType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbType.SelectedIndexChanged
        Select Case manOrderTypes(cmbType.SelectedIndex)
            Case CallaRo.IOrder.enuOrderType.epcBuyLimit
                txtLimitPrice.Enabled = True
                txtStopPrice.Text = ""
                txtStopPrice.Enabled = False
            Case CallaRo.IOrder.enuOrderType.epcBuyMarket, CallaRo.IOrder.enuOrderType.epcSellMarket, CallaRo.IOrder.enuOrderType.epcSessionClose, CallaRo.IOrder.enuOrderType.epcOptionsStrategy
                txtLimitPrice.Text = ""
                txtLimitPrice.Enabled = False
                txtStopPrice.Text = ""
                txtStopPrice.Enabled = False
            Case CallaRo.IOrder.enuOrderType.epcBuyStopLimit
                txtLimitPrice.Enabled = True
                txtStopPrice.Enabled = True
            Case CallaRo.IOrder.enuOrderType.epcBuyStopMarket
                txtLimitPrice.Text = ""
                txtLimitPrice.Enabled = False
                txtStopPrice.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Lets through digits, control keys such as Backspace, and punctuation such as the decimal
    ''' point or minus sign, and swallows every other key. Pasted text skips this filter, so
    ''' ValidateInput still checks IsNumeric.
    ''' </summary>
    Private Sub Numeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLimitPrice.KeyPress, txtQuantity.KeyPress, txtStopPrice.KeyPress
        If Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar) Or Char.IsPunctuation(e.KeyChar)) Then e.Handled = True
    End Sub

    Public Sub Initialize(ByVal oOrder As CallaRo.IOrder, ByVal oOrderSupport As CallaRo.IOrderSupport, ByVal bEdit As Boolean, ByVal bNotification As Boolean, ByVal bVirtualBroker As Boolean)
        Dim anOrderTypes() As CallaRo.IOrder.enuOrderType
        Dim nCount As Integer
        Dim nIdx As Integer
        Dim bEditable As Boolean
        Dim sDateFormat As String

        oOrderSupport.GetOrderTypes(CallaRo.enuSymbolType.epcStock, anOrderTypes)
        ' Actions, routes and time-in-force values are read for the buy-market type only, and
        ' those same lists serve whichever type is chosen.
        oOrderSupport.GetOrderTypeSupport(CallaRo.enuSymbolType.epcStock, CallaRo.IOrder.enuOrderType.epcBuyMarket, manOrderActions, masOrderRoutes, manOrderTIFs, bEditable)

        ' The array is first sized to the full list and trimmed after filtering. For example, 6
        ' types that include one options strategy copy 5 entries and end with ReDim to upper bound
        ' 4. If every type is filtered out, ReDim to -1 leaves an empty array.
        ReDim Preserve manOrderTypes(anOrderTypes.Length - 1)

        'eliminate options strategies orders
        nCount = 0
        For nIdx = 0 To anOrderTypes.Length - 1
            If anOrderTypes(nIdx) <> CallaRo.IOrder.enuOrderType.epcOptionsStrategy Then
                manOrderTypes(nCount) = anOrderTypes(nIdx)
                nCount = nCount + 1
            End If
        Next nIdx
        ReDim Preserve manOrderTypes(nCount - 1)

        ' Each combo is filled in array order to keep its indexes matched to its array.
        cmbOrder.Items.Clear()
        For nIdx = 0 To manOrderActions.Length - 1
            cmbOrder.Items.Add(COrderUtils.OrderActionToString(manOrderActions(nIdx)))
        Next nIdx

        cmbOrderRoutes.Items.Clear()
        For nIdx = 0 To masOrderRoutes.Length - 1
            cmbOrderRoutes.Items.Add(masOrderRoutes(nIdx))
        Next nIdx

        cmbType.Items.Clear()
        For nIdx = 0 To manOrderTypes.Length - 1
            cmbType.Items.Add(COrderUtils.OrderTypeToString(manOrderTypes(nIdx)))
        Next nIdx

        cmbTime.Items.Clear()
        For nIdx = 0 To manOrderTIFs.Length - 1
            cmbTime.Items.Add(COrderUtils.OrderTIFToString(manOrderTIFs(nIdx)))
        Next nIdx

        mbEditing = bEdit
        mbNotification = bNotification
        mbVirtualBroker = bVirtualBroker

        lblDateTime.Visible = Not mbVirtualBroker
        txtDateTime.Visible = Not mbVirtualBroker
        ' Shrinks the form to account for the hidden date row.
        If mbVirtualBroker Then
            Me.Height = 280
        End If

        If mbEditing Then
            With oOrder
                txtSymbol.Text = .Symbol
                txtQuantity.Text = .Quantity

                cmbOrder.SelectedItem = COrderUtils.OrderActionToString(.OrderAction)
                cmbOrderRoutes.SelectedItem = oOrder.Route
                ' Setting the type fires cmbType_SelectedIndexChanged, which clears the disabled
                ' price boxes. The prices are therefore written after this line so they are not
                ' erased.
                cmbType.SelectedItem = COrderUtils.OrderTypeToString(.OrderType)

                If COrderUtils.IsLimitOrder(.OrderType) Then
                    txtLimitPrice.Text = FormatNumber(.LimitPrice, 2, TriState.UseDefault)
                End If

                If COrderUtils.IsStopOrder(.OrderType) Then
                    txtStopPrice.Text = FormatNumber(.StopPrice, 2, TriState.UseDefault)
                End If

                cmbTime.SelectedItem = COrderUtils.OrderTIFToString(.TimeInForce)

                ' Inserts ".fff" after the seconds field so milliseconds survive the round trip;
                ' for example, "h:mm:ss tt" becomes "h:mm:ss.fff tt". ":ss" is tried before ":s"
                ' so a two-digit seconds field is not split.
                sDateFormat = System.Globalization.DateTimeFormatInfo.CurrentInfo.FullDateTimePattern
                sDateFormat = System.Text.RegularExpressions.Regex.Replace(sDateFormat, "(:ss|:s)", "$1.fff")
                txtDateTime.Text = .OrderDate.ToString(sDateFormat)
            End With
            txtSymbol.Enabled = False
        Else
            ' A new order defaults to the first action, the support object's default route,
            ' buy-market and day. If a default is absent, IndexOf returns -1 and nothing is
            ' selected; ValidateInput reports this for the route and time in force.
            cmbOrder.SelectedIndex = 0
            cmbOrderRoutes.SelectedIndex = Array.IndexOf(masOrderRoutes, oOrderSupport.DefaultRoute)
            cmbType.SelectedIndex = Array.IndexOf(manOrderTypes, CallaRo.IOrder.enuOrderType.epcBuyMarket)
            cmbTime.SelectedIndex = Array.IndexOf(manOrderTIFs, CallaRo.IOrder.enuTimeInForce.epcDay)
        End If

        Me.Text = TL(CStr(IIf(mbEditing, "Edit", "Place")) & " Open Order")
    End Sub

    ''' <summary>
    ''' Call only after the dialog returns OK. The date, quantity and prices are assigned from text
    ''' through implicit conversion under Option Strict Off, and a price the order type does not use
    ''' is set to zero.
    ''' </summary>
    Public Sub GetValues(ByRef oOrder As CallaRo.IOrder)
        With oOrder
            .Symbol = txtSymbol.Text.ToUpper()
            If Not mbVirtualBroker Then
                .OrderDate = txtDateTime.Text
            Else
                .OrderDate = Now
            End If
            .Quantity = txtQuantity.Text
            .OrderAction = manOrderActions(cmbOrder.SelectedIndex)
            .Route = masOrderRoutes(cmbOrderRoutes.SelectedIndex)
            .OrderType = manOrderTypes(cmbType.SelectedIndex)
            If COrderUtils.IsLimitOrder(.OrderType) Then
                .LimitPrice = txtLimitPrice.Text
            Else
                .LimitPrice = 0.0R
            End If
            If COrderUtils.IsStopOrder(.OrderType) Then
                .StopPrice = txtStopPrice.Text
            Else
                .StopPrice = 0.0R
            End If
            .TimeInForce = manOrderTIFs(cmbTime.SelectedIndex)
        End With
    End Sub

    ''' <summary>
    ''' Checks run in this order; the first failure shows a message box and returns False.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Dim sSpace As Char = " "
        Dim nOrderType As CallaRo.IOrder.enuOrderType
        Dim dtNow As Date

        dtNow = Now

        If txtSymbol.Text.Length = 0 Then
            MsgBox(TL("You must enter a symbol.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Symbol"))
            Return False
        End If
        ' Trim(sSpace) strips only space characters, so a symbol made of tabs passes this check.
        If txtSymbol.Text.Trim(sSpace).Length = 0 Then
            MsgBox(TL("Your symbol must not only contain empty spaces.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Symbol"))
            Return False
        End If

        If Not mbVirtualBroker Then
            If txtDateTime.Text.Length = 0 OrElse txtDateTime.Text.Trim(sSpace).Length = 0 Then
                MsgBox(TL("You must enter a date/time.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Date/Time"))
                Return False
            End If
            ' The text must parse as a date no earlier than 1 January 1970; the same text is
            ' converted again by GetValues.
            If Not IsDate(txtDateTime.Text) OrElse CDate(txtDateTime.Text) < #1/1/1970# Then
                MsgBox(TL("The date/time is not in the correct format or is invalid.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Date/Time"))
                Return False
            End If
        End If

        If cmbOrderRoutes.SelectedIndex < 0 Then
            MsgBox(TL("You must select an order route.  Please re-select."), MsgBoxStyle.Information, TL("Invalid Order Route"))
            Return False
        End If

        If cmbTime.SelectedIndex < 0 Then
            MsgBox(TL("You must select a time in force.  Please re-select."), MsgBoxStyle.Information, TL("Invalid Time in Force"))
            Return False
        End If

        nOrderType = manOrderTypes(cmbType.SelectedIndex)
        If COrderUtils.IsStopOrder(nOrderType) Then
            If txtStopPrice.Text.Length = 0 OrElse txtStopPrice.Text.Trim(sSpace).Length = 0 Then
                MsgBox(TL("You must enter a valid stop price.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Stop Price"))
                Return False
            End If
            ' The string-to-double comparison converts implicitly. Only negative values are
            ' rejected, so zero passes.
            If Not IsNumeric(txtStopPrice.Text) OrElse txtStopPrice.Text < 0.0R Then
                MsgBox(TL("The stop price must be a positive numeric value.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Stop Price"))
                Return False
            End If
        End If

        If COrderUtils.IsLimitOrder(nOrderType) Then
            If txtLimitPrice.Text.Length = 0 OrElse txtLimitPrice.Text.Trim(sSpace).Length = 0 Then
                MsgBox(TL("You must enter valid limit price to save an order.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Limit Price"))
                Return False
            End If
            If Not IsNumeric(txtLimitPrice.Text) OrElse txtLimitPrice.Text < 0.0R Then
                MsgBox(TL("The limit price must be a positive numeric value.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Limit Price"))
                Return False
            End If
        End If

        If txtQuantity.Text.Length = 0 OrElse txtQuantity.Text.Trim(sSpace).Length = 0 Then
            MsgBox(TL("You must enter a quantity.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Quantity"))
            Return False
        End If
        ' Quantity is checked as a Single, so fractional values are accepted and zero passes.
        If Not IsNumeric(txtQuantity.Text) OrElse CSng(txtQuantity.Text) < 0.0F Then
            MsgBox(TL("The order quantity must be a positive numeric value.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Quantity"))
            Return False
        End If

        If mbNotification Then
            Return True
        End If


        If Not mbVirtualBroker Then
            ' dtNow is captured at the start of validation, and the answer to the prompt becomes
            ' the result: Yes accepts the future-dated order, No keeps the dialog open.
            If CDate(txtDateTime.Text) > dtNow Then
                Return (MsgBox(TL("You are entering an order with a date into the future.  Are you sure?"), MsgBoxStyle.YesNo, TL("Future Date")) = MsgBoxResult.Yes)
            End If
        End If

        Return True
    End Function

End Class
