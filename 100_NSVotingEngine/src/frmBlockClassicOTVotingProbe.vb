' Form that displays a voting probe control and an advisor-filtering probe control, and hands both
' to its creator through the constructor's ByRef parameters. OK only closes the form, and no
' validation or DialogResult is involved.
Imports CallaRo

Friend Class frmBlockClassicOTVotingProbe
    Inherits CallaRo.frmBase


#Region "Private variables"
    Private ctlBlockVotingProbe1 As New ctlBlockVotingProbe
    Private ctlBlockAdvisorFilteringProbe1 As New ctlBlockAdvisorFilteringProbe

#End Region

#Region "Initialization"

    'Form Initialization:      Advisor Filtering objects are
    '                          initialized.
    Public Sub New(ByRef oVotingProbe As ctlBlockVotingProbe, ByRef oAdvisorFilterProbe As ctlBlockAdvisorFilteringProbe)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Whatever the caller passed is overwritten, so the caller's variables now refer to the
        ' same control instances this form shows.
        oAdvisorFilterProbe = ctlBlockAdvisorFilteringProbe1

        oVotingProbe = ctlBlockVotingProbe1

    End Sub

#End Region

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockAdvisorFilteringProbe1.SetControlSize(lblctlBlockAdvisorFilteringProbe1)
        ctlBlockVotingProbe1.SetControlSize(lblctlBlockVotingProbe1)
    End Sub

    Protected Overrides Sub TranslateForm()
        cmdOK.Text = TL("&OK")
    End Sub


    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

End Class
