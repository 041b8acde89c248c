' Dialog that hosts a block-voting control and an advisor-filtering control, each sized from its
' matching designer label in InitializeNSComponents. OK accepts the dialog only when both
' controls' ValidateInput checks pass, in that order. When mbBlockReadOnly is set, Load relabels
' OK as Cancel and hides the real Cancel button, so OK closes with DialogResult.Cancel without
' validating.
Imports CallaRo

Friend Class frmBlockClassicOTVoting
    Inherits CallaRo.frmBase

#Region "Private variables"


#End Region

#Region "Initialization"

    'Form Initialization:      Advisor Filtering objects are
    '                          initialized.

    Friend ctlBlockVoting1 As ctlBlockVoting = New ctlBlockVoting
    Friend ctlAdvisorFiltering1 As ctlAdvisorFiltering = New ctlAdvisorFiltering


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockVoting1.SetControlSize(lblctlBlockVoting1)
        ctlAdvisorFiltering1.SetControlSize(lblctlAdvisorFiltering1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Vote")
        cmdCancel.Text = TL("&Cancel")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub


    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' Read-only mode skips validation and reports Cancel, which matches the relabelled button
        ' from Load.
        If mbBlockReadOnly Then
            Me.DialogResult = DialogResult.Cancel
            Exit Sub
        End If

        ' A failed check sets no DialogResult, so the form stays open for correction.
        If ValidateInput() Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub


    Private Sub frmBlockClassicOTVoting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If mbBlockReadOnly Then
            Me.cmdOK.Text = TL("Cancel")
            Me.cmdCancel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' When the form is shown modally and DialogResult is still unset, Close makes the caller
    ''' receive DialogResult.Cancel.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The advisor filter is checked only after block voting passes. Either failure leaves through
    ''' Exit Function with the default result, False.
    ''' </summary>
    Private Function ValidateInput() As Boolean

        If ctlBlockVoting1.ValidateInput Then
            If ctlAdvisorFiltering1.ValidateInput Then
                Return True
            Else
                Exit Function
            End If
        Else
            Exit Function
        End If


    End Function

End Class
