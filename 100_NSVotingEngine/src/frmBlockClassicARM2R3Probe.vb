Imports CallaRo.IBlock
Imports CallaRo.modLocalize

Friend Class frmBlockClassicARM2R3Probe
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Both panels are created in each constructor before InitializeComponent, so they exist when
    ''' InitializeNSComponents runs.
    ''' </summary>
    Private ctlBlockVotingProbe1 As ctlBlockVotingProbe
    Private ctlBlockARM2R3Probe1 As ctlBlockARM2R3Probe

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' This overload keeps the panels private to the form.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ctlBlockVotingProbe1 = New ctlBlockVotingProbe()
        ctlBlockARM2R3Probe1 = New ctlBlockARM2R3Probe()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    ''' <summary>
    ''' The ByRef arguments receive the form's own panels, so the caller fills what the dialog
    ''' shows.
    ''' </summary>
    Public Sub New(ByRef oBlockVotingProbe As ctlBlockVotingProbe, ByRef oArm2R3Probe As ctlBlockARM2R3Probe)
        MyBase.New()

        ctlBlockVotingProbe1 = New ctlBlockVotingProbe()
        ctlBlockARM2R3Probe1 = New ctlBlockARM2R3Probe()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        oBlockVotingProbe = ctlBlockVotingProbe1
        oArm2R3Probe = ctlBlockARM2R3Probe1
        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Sub InitializeNSComponents()
        Me.ctlBlockVotingProbe1.SetControlSize(Me.lblctlBlockVotingProbe1)
        Me.ctlBlockARM2R3Probe1.SetControlSize(Me.lblctlBlockARM2R3Probe1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.cmdOK.Text = TL("&OK")
        Me.Text = TL("Arm2 R3 Vote Probe")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub
End Class
