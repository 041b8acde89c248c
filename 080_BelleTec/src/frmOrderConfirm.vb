#Region " frmOrderConfirm "
Option Strict On
Option Explicit On

Public Class frmOrderConfirm
    Inherits CallaRo.frmBase

#Region " Shared "

#End Region

#Region " Public Properties "

#End Region

#Region " Public Functions "

    Protected Overrides Sub TranslateForm()

        Me.Text = CallaRo.TL("Confirm Order")
        fraConfirmDetails.Text = CallaRo.TL("Confirm Order Details")
        lblSymbol.Text = CallaRo.TL("Symbol:")
        lblFillDate.Text = CallaRo.TL("Fill Date:")
        lblFill.Text = CallaRo.TL("Fill Price:")
        cmdCancel.Text = CallaRo.TL("&Cancel")
        cmdConfirm.Text = CallaRo.TL("&Confirm")

        ' The tooltips are only set here, not in the designer.
        ttMain.SetToolTip(txtDate, CallaRo.TL("Date of fill for the order."))
        ttMain.SetToolTip(txtFillPrice, CallaRo.TL("Fill price of the order."))
        ttMain.SetToolTip(cmdCancel, CallaRo.TL("Cancel order confirmation."))
        ttMain.SetToolTip(cmdConfirm, CallaRo.TL("Confirm order was filled."))

    End Sub

#End Region

#Region " Private Classes "

#End Region

#Region " Private Properties "

#End Region

#Region " Private Functions "

    Private Sub cmdConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConfirm.Click

		If ValidateInput() = True Then

			' Setting DialogResult on a form shown with ShowDialog closes it, so invalid input
			' keeps the dialog open for correction.
			Me.DialogResult = System.Windows.Forms.DialogResult.OK

		End If

	End Sub

	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

	End Sub

	Private Sub frmOrderConfirm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        'If the Enter key has been pressed, validate the input and
		'close the form if the input is valid.
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then

            If ValidateInput() = True Then

                Me.DialogResult = DialogResult.OK

            End If

        End If

    End Sub

	Private Sub Numeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFillPrice.KeyPress

        'Allows the user to enter digits, decimal digits, or negative symbol only.
		If Char.IsDigit(e.KeyChar) = False And Char.IsControl(e.KeyChar) = False And Char.IsPunctuation(e.KeyChar) = False Then

			' Handled drops the keystroke. Punctuation passes so "." and "-" can be typed, but
			' pasted text is not filtered, so ValidateInput still checks the value.
			e.Handled = True

		End If

	End Sub

#End Region

#Region " Public Methods "

    Public Sub Initialize(ByVal sSymbol As String, ByVal dOrderDate As DateTime)

        'Populate the fields on the form.
        lblConfirmSymbol.Text = sSymbol
        ' ToString uses the current culture, which IsDate and CDate also parse with, so the
        ' prefilled date validates unchanged.
        txtDate.Text = dOrderDate.ToString

    End Sub

    Public Sub GetValues(ByRef dOrderDate As DateTime, ByRef dFillPrice As Double)

        'Populate the references with the current values of the fields.
        dOrderDate = CDate(txtDate.Text)
        ' Call only after the dialog returns OK. CDate and CDbl throw on text that ValidateInput
        ' would reject, such as an empty fill price.
        dFillPrice = CDbl(txtFillPrice.Text)

    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure, so the user sees one message at a
    ''' time.
    ''' </summary>
    Private Function ValidateInput() As Boolean

        'Use this variable for tests with the Trim function.
        Dim sEmpty As Char = " "c
        Dim dCheckDate As DateTime = Now

        'Make sure a Date entered exists.
        If txtDate.Text.Length = 0 OrElse txtDate.Text.Trim(sEmpty).Length = 0 Then

            MsgBox(CallaRo.TL("You must enter a date/time.  Please re-enter."), MsgBoxStyle.Information, CallaRo.TL("Invalid Date/Time"))
            Return (False)

        End If

        'Make sure a date entered is a valid date.
        If IsDate(txtDate.Text) = False Then

            MsgBox(CallaRo.TL("The date/time is not in the correct format.  Please re-enter."), MsgBoxStyle.Information, CallaRo.TL("Invalid Date/Time"))
            Return (False)

        End If

        'Make sure a Fill Price entered exists.
        If txtFillPrice.Text.Length = 0 OrElse txtFillPrice.Text.Trim(sEmpty).Length = 0 Then

            MsgBox(CallaRo.TL("You must enter a valid stop price.  Please re-enter."), MsgBoxStyle.Information, CallaRo.TL("Invalid Stop Price"))
            Return (False)

		End If

		'Make sure a Fill Price entered is a number.
		If IsNumeric(txtFillPrice.Text) = False OrElse CDbl(txtFillPrice.Text) < 0 Then

			MsgBox(CallaRo.TL("The stop price must be a positive numeric value.  Please re-enter."), MsgBoxStyle.Information, CallaRo.TL("Invalid Stop Price"))
			Return (False)

        End If

        ' Both fields now convert without error, and a fill price of zero is accepted.
        Return (True)

    End Function

#End Region

End Class
#End Region
