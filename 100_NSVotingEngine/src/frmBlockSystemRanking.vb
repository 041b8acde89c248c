' Hosts a ctlBlockSystemRanking control and makes the OK button either commit, close or cancel,
' depending on two states. In read-only mode OK is relabelled Cancel and returns Cancel. When the
' control's mdelAddParam is set, OK becomes Close and returns Cancel without validating. Otherwise
' OK is returned only after the control accepts its input.
Option Strict Off
Option Explicit On
Imports CallaRo.modLocalize
Friend Class frmBlockSystemRanking
    Inherits CallaRo.frmBase

    Friend ctlBlockSystemRanking1 As New ctlBlockSystemRanking

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        If mbBlockReadOnly Then
            ' For a modal form, setting DialogResult alone ends the dialog, so no Close call is
            ' needed here.
            DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            If ctlBlockSystemRanking1.mdelAddParam IsNot Nothing Then
                ' The control is flagged before Close so it can tell that its parent form is
                ' shutting down.
                ctlBlockSystemRanking1.ParentFormClosing = True
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
                Exit Sub
            End If

            ' If validation fails, no result is set and the dialog stays open for correction.
            If ctlBlockSystemRanking1.ValidateInput Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub frmBlockSystemRanking_Load(sender As Object, e As EventArgs) Handles Me.Load
        If mbBlockReadOnly Then
            cmdOK.Text = TL("Cancel")
            ' With Cancel hidden, the relabelled OK button is the only button left.
            cmdCancel.Visible = False
        End If
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        'set the size of the ctlBlockRanking according to the size of the label
        ctlBlockSystemRanking1.SetControlSize(lblctlBlockSystemRanking1)
    End Sub
    Protected Overrides Sub TranslateForm()
        Text = TL("Performance")

        If ctlBlockSystemRanking1.mdelAddParam Is Nothing Then 'hide the OK and Cancel in the Callibration System details
            cmdOK.Text = TL("&OK")
            cmdCancel.Text = TL("&Cancel")
        Else
            cmdOK.Text = TL("&Close")
            cmdCancel.Visible = False
        End If

        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub


End Class
