' Confirmation dialog built around one ctlBlockConfirmation, which is sized in
' InitializeNSComponents and captioned in TranslateForm. OK returns DialogResult.OK only when the
' control's ValidateInput passes. With mbBlockReadOnly set, Load turns OK into a Cancel button and
' hides Cancel.
Imports CallaRo

Friend Class frmBlockConfirmation
    Inherits CallaRo.frmBase

    Friend ctlBlockConfirmation1 As ctlBlockConfirmation = New ctlBlockConfirmation

#Region "Initialization"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockConfirmation1.SetControlSize(lblctlBlockConfirmation1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Confirm")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub

    Private Sub frmBlockClassicConfirmation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If mbBlockReadOnly Then
            Me.cmdOK.Text = TL("Cancel")
            Me.cmdCancel.Visible = False
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' This check comes before validation, so a read-only block is never validated or accepted.
        If mbBlockReadOnly Then
            Me.DialogResult = DialogResult.Cancel
            Exit Sub
        End If

        ' On failure no DialogResult is set and the dialog stays open.
        If ctlBlockConfirmation1.ValidateInput Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

End Class
