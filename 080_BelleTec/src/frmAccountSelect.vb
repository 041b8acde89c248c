' A dialog for choosing an account and then one of that account's folios from two index-aligned
' arrays. Initialize stores the arrays and lists each distinct account. It then selects the first
' account, which raises cmbAccount_SelectedIndexChanged, and that handler refills the folio list
' with the folios paired with that account. The OK button or the Enter key closes the dialog with
' OK, and GetValues then reads back the two chosen texts.
Imports CallaRo

Public Class frmAccountSelect
	Inherits CallaRo.frmBase

	''' <summary>
	''' Paired by index with masAccounts: entry i is a folio belonging to the account at
	''' masAccounts(i).
	''' </summary>
	Private masFolios() As String
	Private masAccounts() As String

	Protected Overrides Sub TranslateForm()
		Me.Text = TL("Select Account and Folio")
		fraDetails.Text = TL("Import Details")
		cmdCancel.Text = TL("&Cancel")
		cmdOk.Text = TL("&OK")
	End Sub
	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub

	Private Sub cmdDeposit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub

	Private Sub frmAccountSelect_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		If e.KeyCode = Keys.Enter Then
			Me.DialogResult = System.Windows.Forms.DialogResult.OK
		End If
	End Sub

	Private Sub cmbAccount_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAccount.SelectedIndexChanged
		Dim sAccount As String
		Dim Counter As Integer

		sAccount = cmbAccount.Text
		cmbFolio.Items.Clear()

		' Bounded by masFolios but also indexes masAccounts, so both arrays must be at least this
		' long.
		For Counter = 0 To UBound(masFolios)
			If sAccount = masAccounts(Counter) Then
				If Not cmbFolio.Items.Contains(masFolios(Counter)) Then
					cmbFolio.Items.Add(masFolios(Counter))
				End If
			End If
		Next

		' set index and bail
		cmbFolio.SelectedIndex = 0
	End Sub

	Public Sub Initialize(ByVal asAccounts() As String, ByVal asFolios() As String)
		Dim iCounter As Integer

		' simply fill the combo boxes with unique values
		masFolios = asFolios
		masAccounts = asAccounts

		cmbAccount.Items.Clear()
		cmbFolio.Items.Clear()

		' fill the combobox with unique account strings
		For iCounter = 0 To UBound(masAccounts)
			' Skips repeats, so accounts A, B, A list as A, B.
			If Not cmbAccount.Items.Contains(masAccounts(iCounter)) Then
				cmbAccount.Items.Add(masAccounts(iCounter))
			End If
		Next

		' set the selected item
		cmbAccount.SelectedIndex = 0
	End Sub

	''' <summary>
	''' Returns displayed texts, not indexes, via ByRef arguments.
	''' </summary>
	Public Sub GetValues(ByRef sAccount As String, ByRef sFolio As String)
		sAccount = cmbAccount.Text
		sFolio = cmbFolio.Text
	End Sub
End Class
