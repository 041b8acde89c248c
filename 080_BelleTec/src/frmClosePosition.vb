' Runs a modal dialog that closes a position. The caller first calls Initialize, which fills in
' the exit date, the last price rounded to 2 places and the memo, and stores the entry date. Then
' the caller shows the form. OK closes it only after ValidateInput passes, while Cancel closes it
' at once. On an OK result the caller calls GetValues to write the exit date, exit price and memo
' back to the position.
Imports CallaRo.modLocalize
Imports CallaRo

Public Class frmClosePosition
    Inherits CallaRo.frmBase
    ''' <summary>
    ''' Set only by Initialize; if Initialize was never called it keeps the Date default, so no exit
    ''' date fails the order check.
    ''' </summary>
    Private mdEntryDate As Date

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Close Position")
        fraPositionDetails.Text = TL("Position Details")
        lblExitDate.Text = TL("Exit Date:")
        lblExitPrice.Text = TL("Exit Price:")
        lblMemo.Text = TL("Memo:")

        cmdCancel.Text = TL("&Cancel")
        cmdSave.Text = TL("&OK")
    End Sub
#Region "Form Code"
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel

        Me.Close()
    End Sub
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        If ValidateInput() = True Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Passes digits, control keys such as Backspace, and punctuation such as "." and "-"; pasted
    ''' text skips this check, so ValidateInput checks the price again.
    ''' </summary>
    Private Sub Numeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtExitPrice.KeyPress
        If Char.IsDigit(e.KeyChar) = False _
                And Char.IsControl(e.KeyChar) = False _
                And Char.IsPunctuation(e.KeyChar) = False Then

            e.Handled = True
        End If

    End Sub

#End Region
    Public Sub Initialize(ByVal oPosition As IPosition, ByVal dCurrentDate As Date)
        'note the entry date is needed for validation purposes
        Me.mdEntryDate = oPosition.EntryDate

        ' Formatted with the current culture, which IsDate and CDate then read back in the same
        ' culture.
        txtExitDate.Text = dCurrentDate.ToString
        txtExitPrice.Text = FormatNumber(oPosition.LastPrice, 2)
        txtMemo.Text = oPosition.Memo
    End Sub
    ''' <summary>
    ''' Expects ValidateInput to have passed; CDate and CDbl raise an exception on text they cannot
    ''' parse.
    ''' </summary>
    Public Sub GetValues(ByRef oPosition As IPosition)
        oPosition.ExitDate = CDate(txtExitDate.Text)
        oPosition.ExitPrice = CDbl(txtExitPrice.Text)
        oPosition.Memo = txtMemo.Text
    End Sub

    Private Function ValidateInput() As Boolean

        'check for invalid dates
        Dim dCurrentDate As Date = Now

        If IsDate(txtExitDate.Text) = False Then
            MsgBox(TL("The given entry date is invalid.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Exit Date"))
            Return False
        Else
            Dim dExitDate As Date = CDate(txtExitDate.Text)

            ' An exit date equal to the entry date passes, because only a strictly earlier date is
            ' rejected.
            If dExitDate < mdEntryDate Then 'entry\exit dates are out of order
                MsgBox(TL("The exit date must occur after the entry date.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Entry\Exit Dates"))
                Return False
            ElseIf CDate(txtExitDate.Text) > dCurrentDate Then
                MsgBox(TL("The exit date cannot be in the future.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Exit Date"))
                Return False
            End If
        End If

        'check the input for 0 prices (i.e. someone tries to assign an exit price 
        ' of 0 in order to circumvent NOD restrictions
        If IsNumeric(txtExitPrice.Text) = False OrElse CSng(txtExitPrice.Text) <= 0 Then
            MsgBox(TL("The given exit price is invalid.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Exit Price"))
            Return False
        End If

        Return True

    End Function
End Class
