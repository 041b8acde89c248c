Imports CallaRo

Friend Class frmBlockClassicConfirmationProbe
    Inherits CallaRo.frmBase

    Private ctlBlockConfirmationProbe1 As New ctlBlockConfirmationProbe

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' The ByRef argument is set to this form's probe control, so the caller can drive the probe
    ''' that the form displays.
    ''' </summary>
    Public Sub New(ByRef oConfirmationProbe As ctlBlockConfirmationProbe)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        oConfirmationProbe = ctlBlockConfirmationProbe1
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockConfirmationProbe1.SetControlSize(lblctlBlockConfirmationProbe1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Confirmation Vote Probe")
        Me.cmdOK.Text = TL("&OK")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub
End Class
