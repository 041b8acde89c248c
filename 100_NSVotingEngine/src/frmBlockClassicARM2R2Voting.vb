' An accept/cancel dialog that hosts an ARM2 Release 2 block control beside a generic voting block
' control. Both controls are passed their label placeholders, and the captions are translated
' through TL. OK succeeds only when both controls validate. In read-only mode the Load handler
' turns OK into a Cancel button and hides the real one, and OK then ends with Cancel without
' validating.
Imports CallaRo.IBlock
Imports System.Windows.Forms
Imports CallaRo.modLocalize

Friend Class frmBlockClassicARM2R2Voting
    Inherits CallaRo.frmBase

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Friend WithEvents ctlBlockARM2R21 As ctlBlockARM2R2 = New ctlBlockARM2R2()
    Friend WithEvents ctlBlockVoting1 As ctlBlockVoting = New ctlBlockVoting()

    Protected Overrides Sub InitializeNSComponents()
        Me.ctlBlockARM2R21.SetControlSize(Me.lblctlBlockARM2R21)
        Me.ctlBlockVoting1.SetControlSize(Me.lblctlBlockVoting1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("ARM2 Release 2")
        Me.cmdOK.Text = TL("&OK")
        Me.cmdCancel.Text = TL("&Cancel")
        Me.ToolTip1.SetToolTip(Me.cmdOK, TL("Accept the changes."))
        Me.ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel any changes made."))
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' A read-only block cannot be changed, so any input is discarded and validation is
        ' skipped.
        If (Me.mbBlockReadOnly) Then
            ' Handle read only condition
            Me.DialogResult = DialogResult.Cancel
            Exit Sub
        End If
        ' When validation fails, DialogResult stays unset and the form remains open for
        ' correction.
        If ValidateInput() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub frmBlockClassicARM2R2Voting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If (Me.mbBlockReadOnly) Then
            Me.cmdOK.Text = TL("Cancel")
            Me.cmdCancel.Visible = False
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The result starts as False and becomes True only when both checks pass. The voting control
    ''' is checked first, and if it fails the ARM2 R2 control is never validated.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        ValidateInput = False

        If Me.ctlBlockVoting1.ValidateInput Then
            If ctlBlockARM2R21.ValidateInput Then
                ValidateInput = True
            Else
                Exit Function
            End If
        Else
            Exit Function
        End If

    End Function
End Class
