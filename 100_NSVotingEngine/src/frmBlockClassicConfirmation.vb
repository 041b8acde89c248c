Imports CallaRo

Friend Class frmBlockClassicConfirmation
    Inherits CallaRo.frmBase

    Friend WithEvents ctlBlockSystemTesting1 As New ctlBlockSystemTesting
    Friend ctlBlockConfirmation1 As New ctlBlockConfirmation


#Region " Windows Form Designer generated code "
            
    '********************************************************************************
    '**
    '**  Description: New
    '**
    '**  Parameters: None
    '**
    '**  Returns: None
    '**
    '********************************************************************************
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    Protected Overrides Sub InitializeNSComponents()

        ctlBlockSystemTesting1.SetControlSize(lblctlBlockSystemTesting1)
        ctlBlockConfirmation1.SetControlSize(lblctlBlockConfirmation1)
    End Sub


    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Confirm")

        ' A non-Nothing mdelAddParam means a test is in progress. OK then only closes the form and
        ' Cancel is hidden, which matches cmdOK_Click returning Cancel in that state.
        If ctlBlockSystemTesting1.mdelAddParam Is Nothing Then
            Me.cmdOK.Text = TL("&OK")
            Me.cmdCancel.Text = TL("&Cancel")

            ToolTip1.SetToolTip(Me.cmdOK, TL("Accept the changes."))
            ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel any changes made."))
        Else
            Me.cmdOK.Text = TL("&Close")
            Me.cmdCancel.Visible = False

            ToolTip1.SetToolTip(Me.cmdOK, TL("Closes the form."))
            ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel any changes made."))
        End If

    End Sub

    Private Sub frmSystemTestingBlock_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        ' Closed fires however the form is closed, so the testing control is always terminated,
        ' including mid-test.
        ctlBlockSystemTesting1.Terminate()

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        If mbBlockReadOnly Then
            ' if block is read-only, and the user closes form, act as a cancel
            Me.DialogResult = DialogResult.Cancel
            Return
        End If

        ' Navigating the tabs of the frmSystemsTesting
        ' could cause this function dead if the test
        ' is in progress. So ignore the OK button when
        ' it is in progress.
        If Not ctlBlockSystemTesting1.mdelAddParam Is Nothing Then
            ' Nothing is validated or kept while a test runs.
            Me.DialogResult = DialogResult.Cancel
            Exit Sub
        End If

        ' validate the two blocks

        If ctlBlockSystemTesting1.ValidateInput() And ctlBlockConfirmation1.ValidateInput() Then
            ' And, unlike AndAlso, runs both checks, so each block reports its own problems even
            ' when the other fails. If either fails, DialogResult stays None and the form stays
            ' open.
            Me.DialogResult = DialogResult.OK
        End If

    End Sub

    Private Sub frmBlockClassicConfirmation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A read-only block can only be dismissed, and dismissing it acts as Cancel.
        If mbBlockReadOnly Then
            cmdOK.Text = TL("Cancel")
            cmdCancel.Visible = False
        End If
    End Sub


    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub


    Private Sub ctlBlockSystemTesting1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlBlockSystemTesting1.Click

        'commandButtons and option groups don't automatically get focus when
        'you click on them.
        ctlBlockSystemTesting1.Select()

    End Sub

    Private Sub ctlBlockSystemTesting1_TimeframeChanged(ByVal nNewTimeframe As Integer) Handles ctlBlockSystemTesting1.TimeframeChanged

        ' when the user changes the test timeframe, change the item displayed in the selection grid
        ctlBlockConfirmation1.UpdateToleranceUI(nNewTimeframe)

    End Sub

    Private Function ValidateInput() As Boolean

        Return ctlBlockSystemTesting1.ValidateInput

    End Function
End Class
