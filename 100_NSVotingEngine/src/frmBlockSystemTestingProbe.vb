' Shows a ctlBlockSystemTestingProbe in a dialog sized to its label and closed by OK.
Imports CallaRo.modLocalize

Friend Class frmBlockSystemTestingProbe

	Dim ctlBlockSystemTestingProbe1 As ctlBlockSystemTestingProbe = New ctlBlockSystemTestingProbe

	Public Sub New(ByRef ctlBlockSystemTestingProbe As ctlBlockSystemTestingProbe)
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
		' Add any initialization after the InitializeComponent() call

		ctlBlockSystemTestingProbe = ctlBlockSystemTestingProbe1

	End Sub

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockSystemTestingProbe1.SetControlSize(lblctlBlockSystemTestingProbe1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Trading Systems Vote Probe")
        cmdOK.Text = TL("&OK")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

End Class
