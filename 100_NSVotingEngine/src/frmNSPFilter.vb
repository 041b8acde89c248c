' Shows a dialog that edits a single NSP filter flag through one checkbox, whose caption and
' tooltip depend on the bNSP41 mode passed to Initialize. The caller runs Initialize before
' showing the form and reads GetValues after OK. When mbBlockReadOnly is True, the OK button is
' relabelled Cancel, returns Cancel, and the real Cancel button is hidden.
Imports CallaRo.modLocalize

Friend Class frmNSPFilter
    Inherits CallaRo.frmBase

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("NSP Settings")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        ' Setting DialogResult on a modal form closes it, so read-only mode exits returning
        ' Cancel.
        If mbBlockReadOnly = True Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmBlockConsensusSettings_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        If mbBlockReadOnly = True Then
            ' In read-only mode OK is the only button left and acts as Cancel.
            cmdOK.Text = TL("Cancel")
            cmdCancel.Visible = False
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

#Region " Custom code "
    Friend Sub Initialize(bNSPFilter As Boolean, bNSP41 As Boolean)
        If bNSP41 Then
            chkNSPFilter.Text = TL("Allow Short Signals")
            ToolTip1.SetToolTip(chkNSPFilter, TL("Generate long and short signals."))
        Else
            chkNSPFilter.Text = TL("Filter Signals")
            ToolTip1.SetToolTip(chkNSPFilter, TL("Internal filtering is disabled to allow more signals for Neural Network training."))
        End If

        ' The checkbox is set after its caption, from the caller's current value.
        chkNSPFilter.Checked = bNSPFilter

    End Sub

    Friend Sub GetValues(ByRef bNSPFilter As Boolean)
        bNSPFilter = chkNSPFilter.Checked

    End Sub
#End Region

End Class
