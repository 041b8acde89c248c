' Dialog that hosts a ctlAllocation control, titled Option Calculator or Trade Calculator
' depending on the mode passed to Initialize. Initialize hands every input to the control and, in
' option mode, sizes the form to fit the control's method frame. Save stores the default
' allocation in option mode only and closes with OK. Terminate writes settings only after OK, and
' GetValues reads the chosen quantity and spread ratio back from the control. The control is sized
' to the placeholder label lblctlAllocation on setup and on every resize.
Imports CallaRo
Imports PelviLix

Friend Class frmAllocation
    Inherits CallaRo.frmBase

    Dim ctlAllocation As New ctlAllocation
    Dim mbOption As Boolean

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        If mbOption Then
            ctlAllocation.SetDefaultAllocation()
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub
    Private Sub frmAllocation_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ctlAllocation.SetControlSize(lblctlAllocation)

    End Sub
    Protected Overrides Sub TranslateForm()
        If mbOption Then
            Me.Text = TL("Option Calculator")
        Else
            Me.Text = TL("Trade Calculator")
        End If

        cmdCancel.Text = TL("&Cancel")
        cmdSave.Text = TL("&Save")
    End Sub
    Protected Overrides Sub InitializeNSComponents()
        ctlAllocation.SetControlSize(lblctlAllocation)
    End Sub
    Friend Sub Initialize(oDP As CNSDPBase, oTradePlan As ITradePlan, oTradeSize As CTradeSize, tTradeSizeParams As CTradeSize.TypeTradeSizeParameters, fSpreadRatio As Single, oBrokerageIni As CIni, bOptionCalculator As Boolean)
        mbOption = bOptionCalculator
        Me.ctlAllocation.Initialize(oDP, oTradePlan, oTradeSize, tTradeSizeParams, fSpreadRatio, oBrokerageIni, bOptionCalculator)
        If bOptionCalculator Then
            Me.Width = Me.ctlAllocation.fraVTMethods.Width + 24
            ' Height is the method frame plus the default button, its label, the Save button and a
            ' fixed 70 px margin.
            Me.Height = Me.ctlAllocation.fraVTMethods.Height + Me.ctlAllocation.cmdVTSetDefault.Height + Me.ctlAllocation.lblDefaultMethod.Height + Me.cmdSave.Height + 70
        End If
    End Sub
    ''' <summary>
    ''' Settings are persisted only when the dialog was closed with Save; a cancelled dialog leaves
    ''' both files untouched.
    ''' </summary>
    Friend Sub Terminate(oBrokerageIni As CIni, oProfileIni As CIni)
        If Me.DialogResult = DialogResult.OK Then
            Call Me.ctlAllocation.Terminate(oBrokerageIni, oProfileIni)
        End If
    End Sub
    Friend Sub GetValues(ByRef fQuantity As Single, ByRef fSpreadRatio As Single)
        Me.ctlAllocation.GetValues(fQuantity, fSpreadRatio)
    End Sub
    Public WriteOnly Property DP() As CNSDPBase
        Set(Value As CNSDPBase)
            ctlAllocation.DP = Value
        End Set
    End Property

End Class
