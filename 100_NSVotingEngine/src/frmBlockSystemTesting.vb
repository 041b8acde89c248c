' Shows the ctlBlockSystemTesting control in a dialog whose buttons depend on the mode. When the
' control's mdelAddParam is set, the dialog only closes. When mbBlockReadOnly is set, it only
' cancels. Otherwise OK validates the control's input before accepting. When the form closes, it
' calls Terminate on the control.
Imports CallaRo.modLocalize
Imports NSVotingEngine.modGlobal

Friend Class frmBlockSystemTesting
	Inherits CallaRo.frmBase

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockSystemTesting1.SetControlSize(lblctlBlockSystemTesting)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Systems")
        ' When mdelAddParam is set, the form only closes: OK reads Close and Cancel is hidden.
        If ctlBlockSystemTesting1.mdelAddParam Is Nothing Then
            cmdOK.Text = TL("&OK")
            cmdCancel.Text = TL("&Cancel")
            ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
            ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        Else
            cmdOK.Text = TL("&Close")
            cmdCancel.Visible = False
            ToolTip1.SetToolTip(cmdOK, TL("Closes the form."))
            ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        End If
    End Sub

	''' <summary>
	''' This runs after the form has closed, whichever button or window action closed it.
	''' </summary>
	Private Sub frmSystemTestingBlock_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
		ctlBlockSystemTesting1.Terminate()
	End Sub

	Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' Read-only and close-only modes return Cancel before any validation, so input is checked
        ' only in editable mode. If ValidateInput fails, DialogResult stays unset and the dialog
        ' remains open.
        If mbBlockReadOnly Then
            Me.DialogResult = DialogResult.Cancel
        ElseIf Not ctlBlockSystemTesting1.mdelAddParam Is Nothing Then
            Me.DialogResult = DialogResult.Cancel
        ElseIf Not ctlBlockSystemTesting1.ValidateInput Then
            'Do Nothing
        Else
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub frmBlockSystemTesting_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' In read-only mode, OK is relabelled Cancel and the real Cancel button is hidden;
        ' cmdOK_Click then returns Cancel.
        If mbBlockReadOnly Then cmdOK.Text = TL("Cancel") : cmdCancel.Visible = False
    End Sub

    Private Function ValidateInput() As Boolean
        Return ctlBlockSystemTesting1.ValidateInput()
    End Function

End Class
