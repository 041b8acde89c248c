' A modal voting dialog around ctlBlockVoting1: OK closes the form with DialogResult.OK only when
' the control's ValidateInput returns True, and Cancel closes it without setting a result.
' Captions and tooltips are set in the TranslateForm override, and the control is sized against
' its label in InitializeNSComponents.
Imports CallaRo.modLocalize

Friend Class frmBlockVoting
    Inherits CallaRo.frmBase

#Region "Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region "Events"
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' On a failed check the form stays open and DialogResult stays unset.
        If ValidateInput() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Closing a modal form without setting DialogResult makes ShowDialog return Cancel.
        Me.Close()
    End Sub
#End Region

#Region "Control initialization"
    Protected Overrides Sub InitializeNSComponents()

        ctlBlockVoting1.SetControlSize(Me.lblctlBlockVoting1)
    End Sub
#End Region

#Region "Language Translation"
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Vote")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))

    End Sub
#End Region

    Private Function ValidateInput() As Boolean
        Return ctlBlockVoting1.ValidateInput
    End Function

End Class
