' Edits one cash transaction (a deposit, withdrawal or fee) in a dialog. The caller first calls
' Initialize, which loads either an existing transaction or defaults for a new one and stores the
' amount, open date and opening-balance flag. ValidateInput later checks dates against those
' stored values, so Initialize must run before the user confirms. After an OK result, GetValues
' copies the controls back into the caller's transaction record.
#Region "Imported Namespaces"
Imports CallaRo
#End Region

Public Class frmCash
    Inherits CallaRo.frmBase

#Region "Private members"
    ''' <summary>
    ''' Amount set by Initialize; it is put back into txtAmount when the fee option is unchecked.
    ''' </summary>
    Private mdAmount As Double
    ''' <summary>
    ''' Account open date: the earliest allowed date for ordinary transactions and the latest
    ''' allowed date for an opening balance.
    ''' </summary>
    Private mdOpenDate As Date
    ''' <summary>
    ''' True when the transaction is the opening balance, which forces a deposit and reverses the
    ''' date rule.
    ''' </summary>
    Private mbOpeningBalance As Boolean
#End Region

    'overrides TranslateForm in frmBase
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Cash Transaction")
        fraType.Text = TL("Transaction Type")
        fraDetails.Text = TL("Transaction Details")
        lblAmount.Text = TL("Amount:")
        lblDate.Text = TL("Date:")
        lblMemo.Text = TL("Memo:")
        cmdCancel.Text = TL("&Cancel")
        cmdOk.Text = TL("&OK")
    End Sub

#Region "Form Event Handlers"
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' The dialog result is set only when validation passes, so after a rejected entry the form
    ''' stays open behind the message box.
    ''' </summary>
    Private Sub cmdDeposit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If ValidateInput() Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub frmCash_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                Me.DialogResult = DialogResult.OK
        End Select
    End Sub

    ''' <summary>
    ''' Unchecking fires when another option is chosen, so switching from fee back to deposit or
    ''' withdrawal replaces any typed amount with the Initialize amount.
    ''' </summary>
    Private Sub optFee_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFee.CheckedChanged
        'dont want to assume that we restore the original amount
        'might want them to update an amount that's not necessarily the cash balance
        If optFee.Checked Then
            'just default to 25 for a fee
            txtAmount.Text = "25"
        Else
            'default to what it was set to in Initialize
            txtAmount.Text = mdAmount
        End If
    End Sub
#End Region

#Region "Private Helper Functions and Methods"
    ''' <summary>
    ''' Digits, control keys such as backspace, and punctuation such as the decimal point are let
    ''' through; any other key is dropped by marking it handled.
    ''' </summary>
    Private Sub Numeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAmount.KeyPress
        If Char.IsDigit(e.KeyChar) Or
           Char.IsControl(e.KeyChar) Or
           Char.IsPunctuation(e.KeyChar) Then
        Else
            e.Handled = True
        End If
    End Sub

#End Region


#Region "Member Functions"

    ''' <summary>
    ''' dCurrentCash is used only for a new transaction; when editing, the controls are filled from
    ''' tTransaction.
    ''' </summary>
    Public Sub Initialize(ByVal tTransaction As IAccount.TypeAccountTransaction, ByVal dCurrentCash As Double, ByVal bEdit As Boolean, ByVal bOpeningBalance As Boolean, ByVal dOpenDate As Date)
        mbOpeningBalance = bOpeningBalance
        mdOpenDate = dOpenDate

        If bEdit Then
            If bOpeningBalance Then
                optDeposit.Checked = True
                ' Locking the type frame keeps an opening balance a deposit.
                fraType.Enabled = False
            Else
                optDeposit.Checked = (tTransaction.nTransType = IAccount.enuTransactionType.trDeposit)
                optWithdrawal.Checked = (tTransaction.nTransType = IAccount.enuTransactionType.trWithdraw)
                optFee.Checked = (tTransaction.nTransType = IAccount.enuTransactionType.trFee)
            End If
            mdAmount = tTransaction.dAmount
            txtAmount.Text = mdAmount
            txtDate.Text = tTransaction.dTransDate
            txtMemo.Text = tTransaction.sMemo
        Else
            ' The default is half the absolute cash, rounded to cents: cash of -75.5 gives 37.75,
            ' and 200 gives 100.
            mdAmount = System.Math.Round(Math.Abs(dCurrentCash * 0.5), 2)
            optDeposit.Checked = True
            txtAmount.Text = mdAmount
            txtDate.Text = Now()
        End If
    End Sub

    ''' <summary>
    ''' Call only after validation passes, because CDbl and CDate throw on text that ValidateInput
    ''' would reject.
    ''' </summary>
    Public Sub GetValues(ByRef tTransaction As IAccount.TypeAccountTransaction)
        tTransaction.dAmount = CDbl(txtAmount.Text)
        ' Select Case True takes the first option that is checked.
        Select Case True
            Case optDeposit.Checked
                tTransaction.nTransType = IAccount.enuTransactionType.trDeposit
            Case optWithdrawal.Checked
                tTransaction.nTransType = IAccount.enuTransactionType.trWithdraw
            Case optFee.Checked
                tTransaction.nTransType = IAccount.enuTransactionType.trFee
            Case Else
                Debug.Assert(False)
        End Select

        tTransaction.dTransDate = CDate(txtDate.Text)
        tTransaction.sMemo = txtMemo.Text
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure, showing one message: the amount must
    ''' be non-blank, numeric and greater than zero, then the date must be non-blank and parseable,
    ''' then within range.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Const sSPACE As Char = " "c
        Dim lNow As Date = Now

        ' Only spaces are trimmed, so "blank" means empty or made up only of spaces.
        If txtAmount.Text.Length = 0 OrElse txtAmount.Text.Trim(sSPACE).Length = 0 Then
            MsgBox(TL("You must enter an amount for this cash transaction.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Amount"))
            Return False
        End If

        If Not IsNumeric(txtAmount.Text) OrElse CSng(txtAmount.Text) <= 0 Then
            MsgBox(TL("The cash transaction amount must be a positive numeric value."), MsgBoxStyle.Information, TL("Invalid Amount"))
            Return False
        End If

        If txtDate.Text.Length = 0 OrElse txtDate.Text.Trim(sSPACE).Length = 0 Then
            MsgBox(TL("You must enter a date/time.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Date/Time"))
            Return False
        End If

        If Not IsDate(txtDate.Text) Then
            MsgBox(TL("The date/time is not in the correct format.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Date/Time"))
            Return False
        End If

        ' With an open date of 1 March and today 10 March, an entry dated 5 March passes for an
        ' ordinary transaction but fails for an opening balance. The opening balance must fall on
        ' or before both the open date and now.
        If mbOpeningBalance Then
            'in this case make sure the date entered is equal to or earlier than the open date passed in
            If CDate(txtDate.Text) > mdOpenDate Or CDate(txtDate.Text) > lNow Then
                MsgBox(TL("The opening balance must be the first transaction on the account.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Opening Balance Date"))
                Return False
            End If
        Else
            'make sure they aren't entering a bogus date
            If CDate(txtDate.Text) > lNow Or CDate(txtDate.Text) < mdOpenDate Then
                MsgBox(TL("You cannot enter cash transactions into the future or prior to the opening balance.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Transaction Date"))
                Return False
            End If
        End If

        Return True
    End Function

#End Region
End Class
