Imports CallaRo
Imports CallaRo.modLocalize

''' <summary>
''' The settings of a chart's signal with stops: its stops and their parameters, on the Orders
''' form's exits page (without the execution, which the signal fixes). The tables are the
''' caller's copies; OK keeps the edits. In no folder of this part: written for this project from
''' its caller (CSignalWithStops.DoSettings).
''' </summary>
Public Class frmSignalWithStopsSettings
    Inherits CallaRo.frmBase

    Private ReadOnly ctlStops As New ctlBlockStopsExits With {.Dock = DockStyle.Fill}
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button With {.DialogResult = DialogResult.Cancel}
    Private mnExitExecution As CBlockStops.enumExitExecution
    Private mnOptimizeBy As enuCalculationType

    Public Sub New()
        MyBase.New()
        Size = New Size(480, 420)
        StartPosition = FormStartPosition.CenterParent
        Dim oButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        oButtons.Controls.AddRange(New Control() {cmdCancel, cmdOK})
        Controls.Add(ctlStops)
        Controls.Add(oButtons)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        AddHandler cmdOK.Click, AddressOf cmdOK_Click
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Signal with Stops")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    Friend Sub Initialize(ByVal oGraph As CSignalWithStops, ByVal oPicture As IOTPicture, ByVal nExitExecution As CBlockStops.enumExitExecution,
                          ByVal nOptimizeBy As enuCalculationType, ByVal dtStops As DataTable, ByVal dtParameters As DataTable, ByVal dsData As DataSet)
        mnExitExecution = nExitExecution
        mnOptimizeBy = nOptimizeBy
        ctlStops.Initialize(nExitExecution, nOptimizeBy, dtStops, dtParameters, True, False, Nothing)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Not ctlStops.ValidateInput() Then Return
        ctlStops.GetValues(mnExitExecution, mnOptimizeBy)
        DialogResult = DialogResult.OK
    End Sub

End Class
