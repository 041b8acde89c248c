' Dialog for strategy voting settings, with two signal check boxes and two embedded block
' controls. A caller loads the check boxes with SetValues, shows the form, and reads them back
' with GetValues once it closes with OK. OK closes the form only when both block controls pass
' validation.
Option Strict On
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports CallaRo
Imports NSEditor.HelperFunctions

Friend Class frmStrategyManager
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Both embedded controls are validated on OK and sized from their placeholder labels in
    ''' InitializeNSComponents.
    ''' </summary>
    Friend ctlBlockSystemRanking1 As ctlBlockSystemRanking = New ctlBlockSystemRanking
    Friend ctlBlockVoting1 As ctlBlockVoting = New ctlBlockVoting

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' On failed validation the form stays open and DialogResult is not set to OK.
        If Not ValidateInput() Then Exit Sub

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Sub SetValues(bExitOnReversingSignals As Boolean, bExitOnReinforcingSignals As Boolean)
        chkExitOnReversingSignals.Checked = bExitOnReversingSignals
        chkExitOnReinforcingSignals.Checked = bExitOnReinforcingSignals
    End Sub

    ''' <summary>
    ''' Returns the check box states through the ByRef parameters, so it mirrors SetValues.
    ''' </summary>
    Sub GetValues(ByRef bExitOnReversingSignals As Boolean, ByRef bExitOnReinforcingSignals As Boolean)
        bExitOnReversingSignals = chkExitOnReversingSignals.Checked
        bExitOnReinforcingSignals = chkExitOnReinforcingSignals.Checked
    End Sub

    ''' <summary>
    ''' Ranking is validated first, and if it fails the voting control is never checked. Exit
    ''' Function returns the Boolean default, False.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        If Not ctlBlockSystemRanking1.ValidateInput() Then
            Exit Function
        End If

        If Not ctlBlockVoting1.ValidateInput() Then
            Exit Function
        End If

        Return True
    End Function

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("All Strategy Voting")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

        ' signal options
        fraExitGeneration.Text = TL("Signal Options")
        chkExitOnReversingSignals.Text = TL("Use Reversing Signals")
        chkExitOnReinforcingSignals.Text = TL("Use Reinforcing Signals")

        ' Tooltips
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ' Each control takes its size from its matching label.
        ctlBlockSystemRanking1.SetControlSize(lblctlBlockSystemRanking1)
        ctlBlockVoting1.SetControlSize(lblctlBlockVoting1)

    End Sub


End Class
