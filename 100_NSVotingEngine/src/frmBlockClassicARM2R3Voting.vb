Imports CallaRo

Friend Class frmBlockClassicARM2R3Voting
    Inherits CallaRo.frmBase

    Friend ctlBlockVoting1 As New ctlBlockVoting
    Friend ctlBlockARM2R31 As New ctlBlockARM2R3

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

        ctlBlockVoting1.SetControlSize(lblctlBlockVoting1)
        ctlBlockARM2R31.SetControlSize(lblctlBlockARM2R31)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("ARM2 Release 3")
        Me.cmdOK.Text = TL("&OK")
        Me.cmdCancel.Text = TL("&Cancel")

        ToolTip1.SetToolTip(Me.cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel any changes made."))
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' Setting DialogResult on a modal form closes it. A read-only block therefore leaves as
        ' Cancel, without validation, so the caller keeps nothing.
        If mbBlockReadOnly Then
            ' if block is read-only, and the user closes form, act as a cancel
            Me.DialogResult = DialogResult.Cancel
            Return
        End If

        ' The form closes only when both blocks pass; otherwise it stays open on the failing
        ' block.
        If ValidateInput() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub frmBlockClassicARM2R3Voting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' In read-only mode the OK button is the only way out and it acts as Cancel, so it is
        ' relabelled and the real Cancel is hidden.
        If mbBlockReadOnly Then
            cmdOK.Text = TL("Cancel")
            cmdCancel.Visible = False
        End If
    End Sub


    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Function ValidateInput() As Boolean

        ' validate the two voting blocks

        If ctlBlockVoting1.ValidateInput Then
            ' The ARM2R3 block is checked only after the voting block passes. On any failure the
            ' function returns the default False.
            If ctlBlockARM2R31.ValidateInput Then
                ValidateInput = True
            Else
                ' ctlBlockARM2R31 handled invalid parameters
                Exit Function
            End If
        Else
            ' ctlBlockVoting1 handled invalid parameters
            Exit Function
        End If
    End Function
End Class
