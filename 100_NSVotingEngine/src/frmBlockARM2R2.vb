' Dialog around an embedded ctlBlockARM2R21 control, with OK and Cancel buttons. Its title, button
' captions and tooltips are localized through CallaRo.modLocalize.TL. OK leaves validation to the
' control and closes with DialogResult.OK only when that validation passes.
Option Strict Off
Option Explicit On
Friend Class frmBlockARM2R2
    Inherits CallaRo.frmBase

#Region "Form Initialization"

    Protected Overrides Sub InitializeNSComponents()
        ' Sizes the embedded control using its companion label, lblctlBlockARM2R21.
        ctlBlockARM2R21.SetControlSize(lblctlBlockARM2R21)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = CallaRo.modLocalize.TL("ARM2 Release 2")

        Me.cmdOK.Text = CallaRo.modLocalize.TL("&OK")
        Me.cmdCancel.Text = CallaRo.modLocalize.TL("&Cancel")


        Me.ToolTip1.SetToolTip(Me.cmdOK, CallaRo.modLocalize.TL("Accept the changes."))
        Me.ToolTip1.SetToolTip(Me.cmdCancel, CallaRo.modLocalize.TL("Cancel any changes made."))
    End Sub

#End Region

#Region "Form Events"
    ''' <summary>
    ''' If validation fails, the dialog stays open so the user can correct the entries.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If ValidateInput() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Closing a modal dialog without setting DialogResult leaves the result as Cancel, which lets
    ''' the caller discard the changes.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
#End Region


#Region "Form Private Methods"
    Private Function ValidateInput() As Boolean
        ValidateInput = ctlBlockARM2R21.ValidateInput()
    End Function
#End Region
End Class
