' A dialog that hosts a voting probe control and an ARM2 R2 probe control, and gives both
' instances back to the caller through its constructor's ByRef parameters so the caller can drive
' them while the form is shown. Each control is passed its matching label placeholder, and OK only
' closes the form.
Imports CallaRo.IBlock
Imports CallaRo.modLocalize
Imports System.Windows.Forms

Friend Class frmBlockClassicARM2R2Probe
    Inherits CallaRo.frmBase

#Region " Windows Form Designer generated code "

    Public Sub New(ByRef oVotingProbe As ctlBlockVotingProbe, ByRef oArm2R2Probe As ctlBlockARM2R2Probe)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Field initializers have already created both controls by this point, so the caller
        ' receives the live instances that this form displays.
        oVotingProbe = ctlBlockVotingProbe1
        oArm2R2Probe = ctlBlockARM2R2Probe1
        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region


    Private WithEvents ctlBlockVotingProbe1 As ctlBlockVotingProbe = New ctlBlockVotingProbe()
    Private WithEvents ctlBlockARM2R2Probe1 As ctlBlockARM2R2Probe = New ctlBlockARM2R2Probe()

    Protected Overrides Sub InitializeNSComponents()
        Me.ctlBlockVotingProbe1.SetControlSize(Me.lblctlBlockVotingProbe1)
        Me.ctlBlockARM2R2Probe1.SetControlSize(Me.lblctlBlockARM2R2Probe1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.cmdOK.Text = TL("&OK")
        Me.Text = TL("Arm2 R2 Vote Probe")
    End Sub

    ''' <summary>
    ''' No DialogResult is set, so closing reports no accept or cancel outcome.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub
End Class
