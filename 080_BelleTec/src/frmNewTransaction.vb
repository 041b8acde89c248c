' Runs a dialog for adding or editing one position transaction: order action, order type, date,
' quantity, price and commission. The caller must run Initialize first, which fills
' manOrderActions and manOrderTypes from the order support for the symbol type, fills the combo
' boxes and, when editing, loads the existing transaction. GetValues later uses those two arrays
' to turn the combo selections back into enum values, so it depends on Initialize having run. The
' dialog closes with OK only after ValidateInput has accepted every field.
Imports CallaRo.modBrokerSDK
Imports CallaRo.modLocalize
Imports PelviLix.COrderUtils
Imports PelviLix.modUtility

Friend Class frmNewTransaction
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Holds every action supported for market orders, though the combo box lists only buy and
    ''' sell, so GetValues matches by display text rather than by index.
    ''' </summary>
    Private manOrderActions As enuOrderAction()
    ''' <summary>
    ''' Each order type is added to cmbType in this order, so a combo index maps directly into this
    ''' array.
    ''' </summary>
    Private manOrderTypes As enuOrderType()

    Protected Overrides Sub TranslateForm()
        fraPositionDetails.Text = TL("Position Details")
        lblDate.Text = TL("Date:")
        lblOrder.Text = TL("Order:")
        lblType.Text = TL("Type:")
        lblQuantity.Text = TL("Quantity:")
        lblPrice.Text = TL("Price:")
        lblCommission.Text = TL("Commission:")
        cmdCancel.Text = TL("&Cancel")
        cmdSave.Text = TL("&OK")

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()

    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' On invalid input a message has already been shown and the dialog stays open.
        If ValidateInput() Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub Numeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPrice.KeyPress, txtQuantity.KeyPress, txtCommission.KeyPress

        ' Allows digits, control keys such as backspace, and punctuation such as the decimal
        ' separator or a minus sign; text can still be non-numeric, which ValidateInput rejects.
        If Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar) Or Char.IsPunctuation(e.KeyChar)) Then e.Handled = True

    End Sub

    Friend Sub Initialize(ByVal oTransaction As CallaRo.IPosition.TypePositionTransaction, ByVal bNewTransaction As Boolean, ByVal nSymbolType As CallaRo.enuSymbolType)

        With PelviLix.COrderUtils.GetBaseOrderSupport
            Dim bIsCrossOptionAvailable As Boolean

            .GetOrderTypes(nSymbolType, manOrderTypes)

            ' Actions are taken from the market order type only, whatever type the user picks
            ' later.
            .GetOrderTypeSupport(nSymbolType, enuOrderType.nMarket, manOrderActions, Nothing, Nothing, bIsCrossOptionAvailable)

        End With

        cmbOrder.Items.Clear()

        For intCount As Integer = 0 To manOrderActions.Length - 1
            ' Only plain buy and sell are offered; cover and short variants are folded into these.
            If manOrderActions(intCount) = enuOrderAction.nBuy Or manOrderActions(intCount) = enuOrderAction.nSell Then
                cmbOrder.Items.Add(OrderActionToString(manOrderActions(intCount)))
            End If
        Next

        cmbType.Items.Clear()

        For intCount As Integer = 0 To manOrderTypes.Length - 1
            cmbType.Items.Add(OrderTypeToString(manOrderTypes(intCount)))
        Next
        ' When editing, the date is locked and the original value is kept in Tag, so GetValues
        ' returns it unchanged rather than re-parsing the text.
        If Not bNewTransaction Then
            txtDate.Enabled = False
            With oTransaction
                txtDate.Tag = .dTransDate
                txtDate.Text = .dTransDate
                ' Currencies show 5 decimals and everything else shows 2, so 1.23456 stays as it
                ' is for a currency but shows as 1.23 for a stock.
                txtPrice.Text = FormatNumber(.dPrice, TIIf(nSymbolType = CallaRo.enuSymbolType.cST_Currency, 5, 2))
                ' Quantity is shown unsigned; GetValues restores the sign from the chosen action.
                txtQuantity.Text = Math.Abs(.fQuantity).ToString
                txtCommission.Text = FormatNumber(.dCommission, 2)

                ' These map cover and short actions to the buy or sell entry in the combo box, so
                ' an edited transaction comes back from GetValues as plain buy or sell.
                If .nOrderAction = enuOrderAction.nBuyCover Then .nOrderAction = enuOrderAction.nBuy
                If .nOrderAction = enuOrderAction.nSellShort Then .nOrderAction = enuOrderAction.nSell


                cmbOrder.SelectedItem = OrderActionToString(.nOrderAction)
                cmbType.SelectedItem = OrderTypeToString(.nOrderType)
            End With
        Else
            txtDate.Enabled = True
            cmbOrder.SelectedIndex = 0
            cmbType.SelectedIndex = 0
        End If

        ' The whole phrase, such as "Add Position Transaction", is joined before it is translated.
        Text = TL(CStr(IIf(bNewTransaction, "Add ", "Edit ")) & "Position Transaction")

    End Sub

    Friend Sub GetValues(ByVal oPosition As CallaRo.IPosition, ByVal oOTUtility As CallaRo.IOTUtility, ByVal oDataManager As CallaRo.IDataManager, ByRef oTransaction As CallaRo.IPosition.TypePositionTransaction)

        If txtDate.Enabled Then
            oTransaction.dTransDate = CDate(txtDate.Text)
        Else
            oTransaction.dTransDate = DirectCast(txtDate.Tag, Date)
        End If

        ' If no action's text matches the selection, Array.Find yields the enum's default value.
        oTransaction.nOrderAction = Array.Find(manOrderActions, Function(nAction As enuOrderAction) OrderActionToString(nAction) = CStr(cmbOrder.SelectedItem))
        oTransaction.nOrderType = manOrderTypes(cmbType.SelectedIndex)

        ' Buys give a positive quantity and sells a negative one, so selling 100 stores -100; any
        ' other action leaves fQuantity unchanged.
        Select Case oTransaction.nOrderAction

            Case enuOrderAction.nBuy, enuOrderAction.nBuyCover
                oTransaction.fQuantity = CSng(txtQuantity.Text)

            Case enuOrderAction.nSell, enuOrderAction.nSellShort
                oTransaction.fQuantity = -CSng(txtQuantity.Text)

        End Select


        'Set price & commission so we can calculate amount.
        oTransaction.dPrice = CDbl(txtPrice.Text)
        oTransaction.dCommission = CDbl(txtCommission.Text)

        ' Futures, currencies and options use the margin-based calculation, which also needs the
        ' position, utility and data manager; all other symbol types use the stock calculation.
        If oPosition.SymbolType = CallaRo.enuSymbolType.cST_Future OrElse
            oPosition.SymbolType = CallaRo.enuSymbolType.cST_Currency OrElse
            oPosition.SymbolType = CallaRo.enuSymbolType.cST_Option Then
            oTransaction.dAmount = CalcMarginBasedOpenPL(oPosition, oTransaction.dPrice, -oTransaction.fQuantity, oOTUtility, oDataManager)
        Else
            oTransaction.dAmount = CalcStocksOpenPL(-oTransaction.fQuantity, oTransaction.dPrice)
        End If

        ' Commission is subtracted on both buys and sells.
        oTransaction.dAmount -= oTransaction.dCommission

    End Sub

    Private Function ValidateInput() As Boolean

        'Perform validation on user input.
        Dim dTransDate As Date
        ' Now includes the time of day, so a date typed as today (midnight) passes the future
        ' check.
        Dim dToday As Date = Now

        If txtDate.Enabled Then
            If Not IsDate(txtDate.Text) Then
                MsgBox(TL("The given transaction date is invalid.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Date"))
                Return False
            End If

            dTransDate = CDate(txtDate.Text)

            If dTransDate > dToday Then
                MsgBox(TL("You cannot enter positions into the future.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Date"))
                Return False
            End If
        End If

        ' Price must be strictly positive, while the commission below may be zero.
        If Not IsNumeric(txtPrice.Text) OrElse CSng(txtPrice.Text) <= 0 Then
            MsgBox(TL("The given price is invalid.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Price"))
            Return False
        End If

        If Not IsNumeric(txtQuantity.Text) OrElse CSng(txtQuantity.Text) <= 0 Then
            MsgBox(TL("The given quantity is invalid.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Quantity"))
            Return False
        End If

        If Not IsNumeric(txtCommission.Text) OrElse CSng(txtCommission.Text) < 0 Then
            MsgBox(TL("The given commission is invalid.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Commission"))
            Return False
        End If

        ' For example, 10 shares at 5.00 allow a commission of at most 50.00.
        If CSng(txtCommission.Text) > CSng(txtQuantity.Text) * CSng(txtPrice.Text) Then
            MsgBox(TL("The given commission is greater than the gross transaction amount.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Commission"))
            Return False
        End If

        Return True

    End Function

End Class
