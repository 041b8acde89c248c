Imports CallaRo
Imports CallaRo.modLocalize

''' <summary>
''' The Orders form's Exits page: how exits are executed, what the exits are optimized by, and the
''' stops (enable, optimize, unit, close prices, entry calculation) with the parameters of the stop
''' selected (linked to the stops by their Stop name). The tables are the form's copies; edits go
''' into them. With a parameter delegate (the Strategy Wizard) the page is read-only. In no folder
''' of this part: written for this project from its callers (frmBlockStops).
''' </summary>
Friend Class ctlBlockStopsExits
    Inherits CallaRo.ctlBase

    Friend WithEvents tdbStops As New C1.Win.C1TrueDBGrid.C1TrueDBGrid With {.Name = "tdbStops", .Dock = DockStyle.Fill}
    Friend WithEvents tdbParameters As New C1.Win.C1TrueDBGrid.C1TrueDBGrid With {.Name = "tdbParameters", .Dock = DockStyle.Fill}
    Friend mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Private ReadOnly fraExecution As New GroupBox With {.Dock = DockStyle.Top, .Height = 96}
    Private ReadOnly aoptExecution() As RadioButton = {New RadioButton, New RadioButton, New RadioButton, New RadioButton, New RadioButton}
    Private ReadOnly manExecution() As CBlockStops.enumExitExecution = {CBlockStops.enumExitExecution.enuMarketOnClose, CBlockStops.enumExitExecution.enuMarketOnOpen,
        CBlockStops.enumExitExecution.enuStopMarket, CBlockStops.enumExitExecution.enuMarketOnCloseThruStop, CBlockStops.enumExitExecution.enuMarketReversal}
    Private ReadOnly lblOptimizeBy As New Label With {.AutoSize = True}
    Private ReadOnly cmbOptimizeBy As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 150}
    Private mdvStops As DataView
    Private mdvParameters As DataView

    Public Sub New()
        MyBase.New()
        Dim oFlow As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoSize = True}
        oFlow.Controls.AddRange(aoptExecution)
        For Each opt As RadioButton In aoptExecution
            opt.AutoSize = True
        Next
        oFlow.Controls.Add(lblOptimizeBy)
        oFlow.Controls.Add(cmbOptimizeBy)
        fraExecution.Controls.Add(oFlow)
        Dim oSplit As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        oSplit.Panel1.Controls.Add(tdbStops)
        oSplit.Panel2.Controls.Add(tdbParameters)
        Controls.Add(oSplit)
        Controls.Add(fraExecution)
        Size = New Size(460, 340)
        ' The grids' layouts, as the designer gave a grid its saved layout
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(ctlBlockStopsExits))
        tdbStops.PropBag = resources.GetString("tdbStops.PropBag")
        tdbParameters.PropBag = resources.GetString("tdbParameters.PropBag")
    End Sub

    Protected Overrides Sub TranslateForm()
        fraExecution.Text = TL("Execution")
        Dim asText() As String = {"Market on close", "Market on open", "Stop market", "Market on close through stop", "Market reversal"}
        For n As Integer = 0 To aoptExecution.Length - 1
            aoptExecution(n).Text = TL(asText(n))
        Next
        lblOptimizeBy.Text = TL("Optimize by:")
    End Sub

    ''' <summary>bAdvancedStrategies and bShowExecution are kept as the form hands them (every option is offered)</summary>
    Friend Sub Initialize(ByVal nExitExecution As CBlockStops.enumExitExecution, ByVal nOptimizeExitsBy As enuCalculationType, ByVal dtStops As DataTable,
                          ByVal dtParameters As DataTable, ByVal bAdvancedStrategies As Boolean, ByVal bShowExecution As Boolean,
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam
        fraExecution.Visible = bShowExecution
        For n As Integer = 0 To manExecution.Length - 1
            aoptExecution(n).Checked = (manExecution(n) = nExitExecution)
        Next
        ctlOptimizationMetrics.SetOptimizeByComboBox(cmbOptimizeBy, nOptimizeExitsBy)
        mdvStops = New DataView(dtStops)
        mdvParameters = New DataView(dtParameters)
        tdbStops.SetDataBinding(mdvStops, "", True)
        tdbParameters.SetDataBinding(mdvParameters, "", True)
        Dim bReadOnly As Boolean = delAddParam IsNot Nothing
        tdbStops.ReadOnly = bReadOnly
        tdbParameters.ReadOnly = bReadOnly
        fraExecution.Enabled = Not bReadOnly
        If tdbStops.RowCount > 0 Then tdbStops.Row = 0
        ShowParameters()
    End Sub

    Friend Sub GetValues(ByRef nExitExecution As CBlockStops.enumExitExecution, ByRef nOptimizeExitsBy As enuCalculationType)
        tdbStops.UpdateData()
        tdbParameters.UpdateData()
        For n As Integer = 0 To manExecution.Length - 1
            If aoptExecution(n).Checked Then nExitExecution = manExecution(n)
        Next
        nOptimizeExitsBy = ctlOptimizationMetrics.GetOptimizeByComboBoxValue(cmbOptimizeBy)
    End Sub

    ''' <summary>Each optimized parameter's range runs upwards by a positive step</summary>
    Friend Function ValidateInput() As Boolean
        If mdvParameters Is Nothing Then Return True
        tdbParameters.UpdateData()
        For Each oRow As DataRow In mdvParameters.Table.Rows
            If oRow.RowState = DataRowState.Deleted OrElse Not CBool(oRow("Optimize")) Then Continue For
            If CSng(oRow("MinValue")) > CSng(oRow("MaxValue")) OrElse CSng(oRow("Increment")) <= 0 Then
                MsgBox(TL("The optimized parameter '%1' of '%2' needs a minimum below its maximum and a positive increment!", oRow("ParameterName"), oRow("Stop")), MsgBoxStyle.Exclamation)
                Return False
            End If
        Next
        Return True
    End Function

    ' The parameters of the stop in the current row
    Private Sub ShowParameters()
        If mdvParameters Is Nothing Then Return
        Dim sStop As String = If(tdbStops.RowCount > 0 AndAlso tdbStops.Row >= 0, CStr(tdbStops.Columns("Stop").CellValue(tdbStops.Row)), "")
        mdvParameters.RowFilter = "[Stop] = '" & PelviLix.modDBUtils.SQLFixup(sStop) & "'"
    End Sub

    Private Sub tdbStops_RowColChange(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles tdbStops.RowColChange
        ShowParameters()
    End Sub

End Class
