' Asks the user which stored data to reset and confirms the choice. Initialize gets which kinds of
' data exist, then relabels and disables the box for each kind that is absent. OK builds a
' confirmation sentence and sets the OK result only when the user answers Yes. The caller then
' reads the ticked boxes through GetValues.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports CallaRo.modLocalize
Public Class frmMatrixReset

	Private mbMatrix As Boolean
	Private mbMining As Boolean
	Private mbSamples As Boolean

	Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim Message As String
        Dim bDeleteMatrix As Boolean
        Dim bDeleteStats As Boolean
        Dim bDeleteSamples As Boolean

        bDeleteMatrix = chkResetMatrices.Checked
        bDeleteStats = chkResetMining.Checked
        bDeleteSamples = chkResetSamples.Checked

        ' When nothing is ticked, the form closes without asking and without an OK result.
        If Not (bDeleteMatrix Or bDeleteStats Or bDeleteSamples) Then
            Me.Close()
            Exit Sub
        End If
        ' Joins the ticked items into a list, so all three give "trained matrices, data mining
        ' statistics and data samples".
        If bDeleteMatrix Then
            Message = TL("trained matrices")
            If bDeleteStats And bDeleteSamples Then
                Message &= TL(", ")
            ElseIf bDeleteStats Or bDeleteSamples Then
                Message &= TL(" and ")
            End If
        End If
        If bDeleteStats Then
            Message &= TL("data mining statistics")
            If bDeleteSamples Then
                Message &= TL(" and ")
            End If
        End If
        If bDeleteSamples Then
            Message &= TL("data samples")
        End If
        ' If the user answers No, the dialog stays open so the ticks can be changed.
        If MsgBox(TL("You are about to delete the ") & Message & TL(". Are you sure?"), MsgBoxStyle.YesNo, TL("Reset")) = MsgBoxResult.Yes Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

	End Sub

	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
	End Sub

	Private Sub chkResetMining_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkResetMining.CheckedChanged
		' When matrices exist, ticking mining forces matrices on and locks that box, and unticking
		' mining unlocks it.
		If Not mbMatrix Then Exit Sub
		If chkResetMining.Checked Then
			chkResetMatrices.Checked = True
		End If
		chkResetMatrices.Enabled = Not chkResetMining.Checked
	End Sub

	''' <summary>
	''' mbMatrix set here gates the mining-to-matrices link.
	''' </summary>
	Public Sub Initialize(ByVal bMatrix As Boolean, ByVal bStats As Boolean, ByVal bSamples As Boolean)
		mbMatrix = bMatrix
		mbMining = bStats
		mbSamples = bSamples
		If Not bMatrix Then
			chkResetMatrices.Text = TL("No trained matrices")
			chkResetMatrices.Enabled = False
		End If
		If Not bStats Then
			chkResetMining.Text = TL("No data mining statistics")
			chkResetMining.Enabled = False
		End If
		If Not bSamples Then
			chkResetSamples.Text = TL("No data samples")
			chkResetSamples.Enabled = False
		End If
	End Sub

	''' <summary>
	''' Returns the boxes as they were left even when the user cancelled, so only the dialog result
	''' tells whether to act on them.
	''' </summary>
	Public Sub GetValues(ByRef bDeleteMatrix As Boolean, ByRef bDeleteMining As Boolean, ByRef bDeleteSamples As Boolean)
		bDeleteMatrix = chkResetMatrices.Checked
		bDeleteMining = chkResetMining.Checked
		bDeleteSamples = chkResetSamples.Checked
	End Sub
End Class
