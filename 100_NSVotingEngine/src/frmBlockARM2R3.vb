' Single-button dialog around ctlBlockARM2R31, with its title and caption localized through
' CallaRo.modLocalize.TL. OK is the only button, and it closes the form with DialogResult.OK only
' after the control's own validation passes.
Option Strict Off
Option Explicit On
Friend Class frmBlockARM2R3
    Inherits CallaRo.frmBase

#Region "Form Initialization"

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockARM2R31.SetControlSize(lblctlBlockARM2R31)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = CallaRo.modLocalize.TL("ARM2 Release 3")

        Me.cmdOK.Text = CallaRo.modLocalize.TL("&OK")

        Me.ToolTip1.SetToolTip(Me.cmdOK, CallaRo.modLocalize.TL("Close the form"))
    End Sub

#End Region

#Region "Form Events"
    ''' <summary>
    ''' With invalid input the form stays open, because there is no Cancel button to leave it
    ''' another way.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If ValidateInput() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub


#End Region

#Region "Form Private Methods"
    Private Function ValidateInput() As Boolean
        ValidateInput = ctlBlockARM2R31.ValidateInput()
    End Function
#End Region
End Class
