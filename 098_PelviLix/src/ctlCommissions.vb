' A user control for editing commission and slippage settings for stocks, funds, options and
' futures. Initialize copies an ICommissions object into text boxes, radio buttons and check
' boxes. GetValues builds a new CCommissions from those controls. ValidateInput should run before
' GetValues: GetValues converts text with CDbl and CInt, which throw on non-numeric text, and
' ValidateInput both rejects bad numbers and fills defaults into blank optional fields. The event
' handlers keep the enabled state of the optional fields tied to their check boxes, and they
' filter keystrokes in most numeric boxes.
Imports CallaRo

''' <summary>
''' The class declares no fields of its own, so between Initialize and GetValues the child controls'
''' Text and Checked values are the only copy of the settings.
''' </summary>
Public Class ctlCommissions
    'GLOBAL * COMMISSIONS AND SLIPPAGE

    Private Sub CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMaxPerTrade.CheckedChanged, chkIncremental.CheckedChanged, chkMinPerTrade.CheckedChanged
        ' One handler serves all three check boxes, and it recomputes every group through EnableUI
        ' rather than only the group that changed.
        EnableUI()
    End Sub
    Private Sub optStocksShare_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optStocksShare.CheckedChanged
        ' The incremental commission is only offered when the stock commission is per share;
        ' choosing per trade disables and unchecks it.
        chkIncremental.Enabled = optStocksShare.Checked
        ' Changing Checked here raises the check box's CheckedChanged event, which calls EnableUI,
        ' so the incremental fields follow without further code; selecting per share also turns
        ' the option on, overriding an earlier unchecked state.
        chkIncremental.Checked = optStocksShare.Checked
    End Sub

    Private Sub Numeric_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtStocks.KeyPress, txtMaxPerTrade.KeyPress, txtIncremental.KeyPress, txtIncrementalLimit.KeyPress, txtFunds.KeyPress, txtMinPerTrade.KeyPress, txtFutures.KeyPress, txtOptionsPerTrade.KeyPress, txtOptionSlippage.KeyPress, txtFutureSlippage.KeyPress, txtFundSlippage.KeyPress, txtStockSlippage.KeyPress
        ' Digits pass, control characters pass (so backspace works) and punctuation passes (so '.'
        ' and '-' can be typed); for example 'a', a space or '$' is swallowed. A typed minus sign
        ' is still rejected later by the non-negative checks in ValidateInput.
        If Char.IsDigit(e.KeyChar) = False And Char.IsControl(e.KeyChar) = False And Char.IsPunctuation(e.KeyChar) = False Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' For each enum Select Case, a value that matches no case leaves that radio group as it was.
    ''' The "0.####" format shows at most four decimals with no trailing zeros, so 7 shows as "7"
    ''' and 0.005 shows as "0.005".
    ''' </summary>
    Public Sub Initialize(ByVal oCommissions As ICommissions)
        ' Sets the values into the controls base upon the passed values

        txtStocks.Text = Format(oCommissions.CommissionStocks, "0.####")
        Select Case oCommissions.CommissionTypeStocks
            Case enuCalculationMethod.calcDollar
                optStocksDollar.Checked = True
            Case enuCalculationMethod.calcPercent
                optStocksPercent.Checked = True
        End Select
        Select Case oCommissions.CommissionReferenceStocks
            Case enuCommissionReference.comShare
                ' Checking or unchecking optStocksShare raises optStocksShare_CheckedChanged,
                ' which overwrites chkIncremental, so the stored incremental flag must be applied
                ' after this block, as the next lines do.
                optStocksShare.Checked = True
            Case enuCommissionReference.comTrade
                optStocksTrade.Checked = True
        End Select
        ' This must stay after the stock reference radio buttons; otherwise the share/trade
        ' handler would replace the loaded flag.
        chkIncremental.Checked = oCommissions.IncrementalCommissionEnabled
        Select Case oCommissions.IncrementalCommissionType
            Case enuCalculationMethod.calcDollar
                optIncrementalDollar.Checked = True
            Case enuCalculationMethod.calcPercent
                optIncrementalPercent.Checked = True
        End Select
        ' This is shown without decimal formatting because GetValues reads it back with CInt.
        txtIncrementalLimit.Text = oCommissions.IncrementalCommissionLimit.ToString
        chkMaxPerTrade.Checked = oCommissions.MaxCommissionEnabled
        txtMaxPerTrade.Text = Format(oCommissions.MaxCommission, "0.####")
        Select Case oCommissions.MaxCommissionType
            Case enuCalculationMethod.calcDollar
                optMaxDollar.Checked = True
            Case enuCalculationMethod.calcPercent
                optMaxPercent.Checked = True
        End Select
        chkMinPerTrade.Checked = oCommissions.MinCommissionEnabled
        txtMinPerTrade.Text = Format(oCommissions.MinCommission, "0.####")
        txtIncremental.Text = Format(oCommissions.IncrementalCommission, "0.####")
        txtFunds.Text = Format(oCommissions.CommissionFunds, "0.####")
        Select Case oCommissions.CommissionTypeFunds
            Case enuCalculationMethod.calcDollar
                optFundsDollar.Checked = True
            Case enuCalculationMethod.calcPercent
                optFundsPercent.Checked = True
        End Select

        txtOptionsPerContract.Text = Format(oCommissions.CommissionOptionsPerContract, "0.####")
        ' This field uses a two-decimal format, unlike the four-decimal fields around it, so a
        ' stored value with more decimals is shown rounded and is saved rounded by the next
        ' GetValues.
        txtOptionsPerTrade.Text = Format(oCommissions.CommissionOptionsPerTrade, "#0.##")

        txtFutures.Text = Format(oCommissions.CommissionFutures, "0.####")
        Select Case oCommissions.CommissionTypeFutures
            Case enuCalculationMethod.calcDollar
                optFuturesDollar.Checked = True
            Case enuCalculationMethod.calcPercent
                optFuturesPercent.Checked = True
        End Select
        Select Case oCommissions.CommissionReferenceFutures
            Case enuCommissionReference.comContract
                optFuturesContract.Checked = True
            Case enuCommissionReference.comTrade
                optFuturesTrade.Checked = True
        End Select

        txtStockSlippage.Text = Format(oCommissions.SlippageStocks, "0.####")
        Select Case oCommissions.SlippageTypeStocks
            Case enuCalculationMethod.calcDollar
                optStockSlippageDollar.Checked = True
            Case enuCalculationMethod.calcPercent
                optStockSlippagePercent.Checked = True
        End Select
        txtFundSlippage.Text = Format(oCommissions.SlippageFunds, "0.####")
        Select Case oCommissions.SlippageTypeFunds
            Case enuCalculationMethod.calcDollar
                optFundSlippageDollar.Checked = True
            Case enuCalculationMethod.calcPercent
                optFundSlippagePercent.Checked = True
        End Select
        txtOptionSlippage.Text = Format(oCommissions.SlippageOptions, "0.####")
        Select Case oCommissions.SlippageTypeOptions
            Case enuCalculationMethod.calcDollar
                optOptionSlippageDollar.Checked = True
            Case enuCalculationMethod.calcPercent
                optOptionSlippagePercent.Checked = True
        End Select
        txtFutureSlippage.Text = Format(oCommissions.SlippageFutures, "0.####")
        Select Case oCommissions.SlippageTypeFutures
            Case enuCalculationMethod.calcDollar
                optFutureSlippageDollar.Checked = True
            Case enuCalculationMethod.calcPercent
                optFutureSlippagePercent.Checked = True
        End Select

        ' Check-box events also call EnableUI while the values load, but only this final call sees
        ' every flag in its loaded state.
        EnableUI()

        tabCommissions.Visible = False
    End Sub
    ''' <summary>
    ''' Every caption and tooltip goes through TL, which receives the exact English text including
    ''' punctuation and spaces. Several radio captions are fragments, such as "$" or "% per"
    ''' followed by "Trade" or "Share", that read as a phrase next to the neighbouring controls.
    ''' </summary>
    Public Sub TranslateForm()
        ' Translates the active form

        tabComm.Text = TL("Commissions")
        tabSlip.Text = TL("Slippage")

        lblStocks.Text = TL("Stocks:")
        optStocksDollar.Text = TL("$")
        optStocksPercent.Text = TL("% per")
        optStocksTrade.Text = TL("Trade")
        optStocksShare.Text = TL("Share")
        optIncrementalDollar.Text = TL("$")
        optIncrementalPercent.Text = TL("% per Share over")
        lblIncremental.Text = TL("Shares")
        optMaxDollar.Text = TL("$")
        optMaxPercent.Text = TL("% per Trade Max")
        lblMinPerTrade.Text = TL("$ per Trade Min")
        lblFunds.Text = TL("Funds:")
        optFundsDollar.Text = TL("$")
        optFundsPercent.Text = TL("% per Trade")
        lblOptions.Text = TL("Options:")
        lblFutures.Text = TL("Futures:")
        optFuturesDollar.Text = TL("$")
        optFuturesPercent.Text = TL("% per")
        optFuturesContract.Text = TL("Contract")
        optFuturesTrade.Text = TL("Trade")

        lblStocksComm.Text = TL("Stocks:")
        lblFundsComm.Text = TL("Funds:")
        lblOptionsComm.Text = TL("Options:")
        lblFuturesComm.Text = TL("Futures:")
        lblOptionPerContract.Text = TL("per Contract")
        ' The trailing spaces and "+" are part of the text passed to TL, so any translation entry
        ' has to match them exactly.
        lblOptionsPerTrade.Text = TL("per Trade  + ")

        ToolTip1.SetToolTip(txtStocks, TL("Commissions for stocks."))
        ToolTip1.SetToolTip(txtFunds, TL("Commissions for funds."))
        ToolTip1.SetToolTip(txtFutures, TL("Commissions for futures."))
        ToolTip1.SetToolTip(txtOptionsPerTrade, TL("Commissions for options per trade."))
        ToolTip1.SetToolTip(txtOptionsPerContract, TL("Commissions for options per contract."))
        ToolTip1.SetToolTip(txtIncremental, TL("Additional commission"))
        ToolTip1.SetToolTip(txtIncrementalLimit, TL("Additional commissions is charged for trades over ..."))
        ToolTip1.SetToolTip(txtMaxPerTrade, TL("Enter the maximum commission."))
        ToolTip1.SetToolTip(txtMinPerTrade, TL("Enter the minimum commission."))
        ToolTip1.SetToolTip(optStocksDollar, TL("Commission is a net amount."))
        ToolTip1.SetToolTip(optStocksPercent, TL("Commissions is a percentage."))
        ToolTip1.SetToolTip(optStocksTrade, TL("Commission is specified per trade."))
        ToolTip1.SetToolTip(optStocksShare, TL("Commission is specified per share."))
        ToolTip1.SetToolTip(optIncrementalDollar, TL("Commission is a net amount."))
        ToolTip1.SetToolTip(optIncrementalPercent, TL("Commissions is a percentage."))
        ToolTip1.SetToolTip(optMaxDollar, TL("Maximum commissions is a net amount."))
        ToolTip1.SetToolTip(optMaxPercent, TL("Maximum commissions is a percentage."))
        ToolTip1.SetToolTip(optFundsDollar, TL("Commission is a net amount."))
        ToolTip1.SetToolTip(optFundsPercent, TL("Commissions is a percentage."))
        ToolTip1.SetToolTip(optFuturesDollar, TL("Commission is a net amount."))
        ToolTip1.SetToolTip(optFuturesPercent, TL("Commissions is a percentage."))
        ToolTip1.SetToolTip(optFuturesContract, TL("Commission is specified per contract."))
        ToolTip1.SetToolTip(optFuturesTrade, TL("Commission is specified per trade."))
    End Sub

    ''' <summary>
    ''' The ByRef parameter is replaced with a new CCommissions, so the object the caller passed in
    ''' is never modified. A property keeps the CCommissions default when neither of its radio
    ''' buttons is checked. Fields disabled by an unchecked box are still read, so their values are
    ''' saved alongside an Enabled flag of False.
    ''' </summary>
    Public Sub GetValues(ByRef oCommissions As ICommissions)
        ' Returns a commissions object that contains the current settings

        oCommissions = New CCommissions
        ' CDbl throws on blank or non-numeric text, which is why ValidateInput must succeed first.
        oCommissions.CommissionStocks = CDbl(txtStocks.Text)
        If optStocksDollar.Checked Then oCommissions.CommissionTypeStocks = enuCalculationMethod.calcDollar
        If optStocksPercent.Checked Then oCommissions.CommissionTypeStocks = enuCalculationMethod.calcPercent
        If optStocksShare.Checked Then oCommissions.CommissionReferenceStocks = enuCommissionReference.comShare
        If optStocksTrade.Checked Then oCommissions.CommissionReferenceStocks = enuCommissionReference.comTrade

        oCommissions.MaxCommission = CDbl(txtMaxPerTrade.Text)
        If optMaxDollar.Checked Then oCommissions.MaxCommissionType = enuCalculationMethod.calcDollar
        If optMaxPercent.Checked Then oCommissions.MaxCommissionType = enuCalculationMethod.calcPercent
        ' The value is stored even when the limit is switched off, so it survives a later
        ' Initialize and re-enable.
        oCommissions.MaxCommissionEnabled = chkMaxPerTrade.Checked
        oCommissions.MinCommission = CDbl(txtMinPerTrade.Text)
        oCommissions.MinCommissionEnabled = chkMinPerTrade.Checked
        oCommissions.IncrementalCommission = CDbl(txtIncremental.Text)
        If optIncrementalDollar.Checked Then oCommissions.IncrementalCommissionType = enuCalculationMethod.calcDollar
        If optIncrementalPercent.Checked Then oCommissions.IncrementalCommissionType = enuCalculationMethod.calcPercent
        ' ValidateInput checks this value with CSng, so decimal text passes, and CInt then rounds
        ' it; for example "500.7" becomes 501.
        oCommissions.IncrementalCommissionLimit = CInt(txtIncrementalLimit.Text)
        oCommissions.IncrementalCommissionEnabled = chkIncremental.Checked
        oCommissions.CommissionFunds = CDbl(txtFunds.Text)
        If optFundsDollar.Checked Then oCommissions.CommissionTypeFunds = enuCalculationMethod.calcDollar
        If optFundsPercent.Checked Then oCommissions.CommissionTypeFunds = enuCalculationMethod.calcPercent

        oCommissions.CommissionOptionsPerContract = CDbl(txtOptionsPerContract.Text)
        oCommissions.CommissionOptionsPerTrade = CDbl(txtOptionsPerTrade.Text)

        oCommissions.CommissionFutures = CDbl(txtFutures.Text)
        If optFuturesDollar.Checked Then oCommissions.CommissionTypeFutures = enuCalculationMethod.calcDollar
        If optFuturesPercent.Checked Then oCommissions.CommissionTypeFutures = enuCalculationMethod.calcPercent
        If optFuturesContract.Checked Then oCommissions.CommissionReferenceFutures = enuCommissionReference.comContract
        If optFuturesTrade.Checked Then oCommissions.CommissionReferenceFutures = enuCommissionReference.comTrade

        oCommissions.SlippageStocks = CDbl(txtStockSlippage.Text)
        If optStockSlippageDollar.Checked Then oCommissions.SlippageTypeStocks = enuCalculationMethod.calcDollar
        If optStockSlippagePercent.Checked Then oCommissions.SlippageTypeStocks = enuCalculationMethod.calcPercent
        oCommissions.SlippageFunds = CDbl(txtFundSlippage.Text)
        If optFundSlippageDollar.Checked Then oCommissions.SlippageTypeFunds = enuCalculationMethod.calcDollar
        If optFundSlippagePercent.Checked Then oCommissions.SlippageTypeFunds = enuCalculationMethod.calcPercent
        oCommissions.SlippageOptions = CDbl(txtOptionSlippage.Text)
        If optOptionSlippageDollar.Checked Then oCommissions.SlippageTypeOptions = enuCalculationMethod.calcDollar
        If optOptionSlippagePercent.Checked Then oCommissions.SlippageTypeOptions = enuCalculationMethod.calcPercent
        oCommissions.SlippageFutures = CDbl(txtFutureSlippage.Text)
        If optFutureSlippageDollar.Checked Then oCommissions.SlippageTypeFutures = enuCalculationMethod.calcDollar
        If optFutureSlippagePercent.Checked Then oCommissions.SlippageTypeFutures = enuCalculationMethod.calcPercent
    End Sub
    ''' <summary>
    ''' Fields are checked in screen order. The first failure shows a translated message and returns
    ''' False, leaving later fields unchecked, and True is returned only when every field passes. As
    ''' a side effect, blank optional fields whose check box is off are filled with default values,
    ''' which GetValues then reads.
    ''' </summary>
    Public Function ValidateInput() As Boolean
        ' Verify the validity of user input
        Const strBlank = " "
        ' Validation is always done of required values.  
        ' Set the default values for optional values.

        ' Stocks commission is a required value
        If Not IsNumeric(txtStocks.Text) OrElse CSng(txtStocks.Text) < 0 Then
            ' OrElse short-circuits, so CSng only runs on text that IsNumeric accepted; empty text
            ' fails IsNumeric and lands here.
            MsgBox(TL("The stocks commission value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Stocks Commission"))
            Return False
        End If

        ' Incremental commission if specified must be a non-negative numeric
        If chkIncremental.Checked = False And txtIncremental.Text.Trim(strBlank).Length = 0 Then
            ' With incremental commission off, an empty box gets "0.005" so that the numeric check
            ' below and CDbl in GetValues succeed. With it on, an empty box is not filled and
            ' fails the check below.
            txtIncremental.Text = "0.005"
        End If
        If Not IsNumeric(txtIncremental.Text) OrElse CSng(txtIncremental.Text) < 0 Then
            MsgBox(TL("The incremental commission value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Incremental Commission"))
            Return False
        End If
        If chkIncremental.Checked = False And txtIncrementalLimit.Text.Trim(strBlank).Length = 0 Then
            ' This uses the same rule as the incremental amount: only a blank box with the option
            ' switched off gets the default of 500 shares.
            txtIncrementalLimit.Text = "500"
        End If
        If Not IsNumeric(txtIncrementalLimit.Text) OrElse CSng(txtIncrementalLimit.Text) < 0 Then
            MsgBox(TL("The number of shares limit for the incremental commission must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Incremental Commission Limit"))
            Return False
        End If

        ' Maximum Commission per trade is a required value
        If chkMaxPerTrade.Checked = False And txtMaxPerTrade.Text.Trim(strBlank).Length = 0 Then
            ' A blank maximum gets 10 only while the maximum is switched off; when it is on, the
            ' user must supply a number.
            txtMaxPerTrade.Text = "10"
        End If
        If Not IsNumeric(txtMaxPerTrade.Text) OrElse CSng(txtMaxPerTrade.Text) < 0 Then
            MsgBox(TL("The maximum commission per trade value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Max Commission"))
            Return False
        End If

        ' Minimum Commission per trade is a required value
        If chkMinPerTrade.Checked = False And txtMinPerTrade.Text.Trim(strBlank).Length = 0 Then
            ' A blank minimum gets 1 only while the minimum is switched off.
            txtMinPerTrade.Text = "1"
        End If
        If Not IsNumeric(txtMinPerTrade.Text) OrElse CSng(txtMinPerTrade.Text) < 0 Then
            MsgBox(TL("The minimum commission per trade value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Min Commission"))
            Return False
        End If

        ' Funds Commission is a required value
        If Not IsNumeric(txtFunds.Text) OrElse CSng(txtFunds.Text) < 0 Then
            ' Funds, options, futures and slippage have no check box and no default, so a blank
            ' box here always fails.
            MsgBox(TL("The funds commission value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Funds Commission"))
            Return False
        End If

        ' Options Commission is a required value
        If Not IsNumeric(txtOptionsPerTrade.Text) OrElse CSng(txtOptionsPerTrade.Text) < 0 Then
            MsgBox(TL("The options commission per trade value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Options Commission"))
            Return False
        End If
        If Not IsNumeric(txtOptionsPerContract.Text) OrElse CSng(txtOptionsPerContract.Text) < 0 Then
            ' Both options fields must pass, because GetValues converts both of them with CDbl.
            MsgBox(TL("The options commission per contract value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Options Commission"))
            Return False
        End If

        ' Futures Commission is a required value
        If Not IsNumeric(txtFutures.Text) OrElse CSng(txtFutures.Text) < 0 Then
            MsgBox(TL("The futures commission value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Futures Commission"))
            Return False
        End If

        ' Slippage are required values
        If Not IsNumeric(txtStockSlippage.Text) OrElse CSng(txtStockSlippage.Text) < 0 Then
            ' Each slippage box is checked the same way as the commissions. The dollar or percent
            ' choice needs no check because GetValues reads it from the radio buttons.
            MsgBox(TL("The stocks slippage value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Stocks Slippage"))
            Return False
        End If
        If Not IsNumeric(txtFundSlippage.Text) OrElse CSng(txtFundSlippage.Text) < 0 Then
            MsgBox(TL("The funds slippage value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Funds Slippage"))
            Return False
        End If
        If Not IsNumeric(txtOptionSlippage.Text) OrElse CSng(txtOptionSlippage.Text) < 0 Then
            MsgBox(TL("The options slippage value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Options Slippage"))
            Return False
        End If
        If Not IsNumeric(txtFutureSlippage.Text) OrElse CSng(txtFutureSlippage.Text) < 0 Then
            MsgBox(TL("The futures slippage value must be a non-negative numeric value."), _
                   MsgBoxStyle.Information, _
                   TL("Invalid Futures Slippage"))
            Return False
        End If

        ' Reaching this line means every box now holds non-negative numeric text, including any
        ' defaults filled above, so GetValues can convert all of them.
        Return True
    End Function

    ''' <summary>
    ''' Each optional field's Enabled mirrors its check box. The minimum has only a text box and no
    ''' dollar/percent choice, so nothing else follows chkMinPerTrade. Disabling a field keeps its
    ''' text, which ValidateInput and GetValues still use.
    ''' </summary>
    Private Sub EnableUI()
        ' Enable-Disable fields as appropriate

        ' Incremental Commission
        txtIncremental.Enabled = chkIncremental.Checked
        optIncrementalDollar.Enabled = chkIncremental.Checked
        optIncrementalPercent.Enabled = chkIncremental.Checked
        txtIncrementalLimit.Enabled = chkIncremental.Checked
        ' Maximum Commission
        txtMaxPerTrade.Enabled = chkMaxPerTrade.Checked
        optMaxDollar.Enabled = chkMaxPerTrade.Checked
        optMaxPercent.Enabled = chkMaxPerTrade.Checked
        ' Minimum Commission
        txtMinPerTrade.Enabled = chkMinPerTrade.Checked
    End Sub

End Class
