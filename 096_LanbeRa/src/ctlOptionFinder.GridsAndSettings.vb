Imports C1.Win.C1TrueDBGrid

''' <summary>
''' The rest of ctlOptionFinder (in no file; written for this project from the control's other
''' parts): its settings, the tables and grids of the plans (a row a template, with its result),
''' the positions of the selected result and their prices, ranking by the chosen objective, the
''' layout kept in the ini, and the handlers of its buttons, boxes and grids that nothing joined.
''' </summary>
Partial Public Class ctlOptionFinder

    Private moSettings As COptionFinderSettings

#Region " Tables and grids "

    ''' <summary>A row a template: whether it is tested, and its result's figures.</summary>
    Private Sub InitPlanData()
        mdtPlans = New DataTable("Plans")
        mdtPlans.Columns.Add("Test", GetType(Boolean))
        mdtPlans.Columns.Add("Template", GetType(String))
        mdtPlans.Columns.Add("Side", GetType(String))
        For Each sColumn As String In {"Margin", "TotalValue", "GainDollar", "GainPercent", "RiskDollar", "RiskPercent", "RewardRisk"}
            mdtPlans.Columns.Add(sColumn, GetType(Double))
        Next
        mdtPlans.Columns.Add("Rank", GetType(Integer))
        mdvPlans = New DataView(mdtPlans)
    End Sub

    ''' <summary>The positions of each result (the plan's template is their key).</summary>
    Private Sub InitPositionsData()
        mdtPositions = New DataTable("Positions")
        mdtPositions.Columns.Add("Template", GetType(String))
        mdtPositions.Columns.Add("Symbol", GetType(String))
        mdtPositions.Columns.Add("Quantity", GetType(Single))
        mdtPositions.Columns.Add("Price", GetType(Single))
        mdvPositions = New DataView(mdtPositions)
    End Sub

    ''' <summary>The positions shown in the price grid: one row each, and a total row at the end.</summary>
    Private Sub InitPricesData()
        mdtPrices = New DataTable("Prices")
        mdtPrices.Columns.Add("Position", GetType(String))
        mdtPrices.Columns.Add("Trade", GetType(Integer))
        mdtPrices.Columns.Add("Expiration", GetType(Date))
        mdtPrices.Columns.Add("Strike", GetType(Single))
        mdtPrices.Columns.Add("Call", GetType(Boolean))
        For Each sColumn As String In {"Bid", "Ask", "Last", "Theo Last", "Delta", "Theta", "Gamma", "Vega", "IV"}
            mdtPrices.Columns.Add(sColumn, GetType(Single))
        Next
    End Sub

    Private Sub InitPlanGrid(ByVal oIni As CIni)
        CGrid.InitGrid(tdbPlans)
        tdbPlans.SetDataBinding(mdvPlans, "", True)
        CGrid.LoadGrid(oIni, tdbPlans, 80)
        moGridPlans = New CGrid(tdbPlans, CGrid.enuMultiSelect.One, False)
        tdbPlans.Splits(0).DisplayColumns("Rank").Visible = False
    End Sub

    Private Sub InitPositionsGrid(ByVal oIni As CIni)
        CGrid.InitGrid(tdbPositions)
        tdbPositions.SetDataBinding(mdvPositions, "", True)
        CGrid.LoadGrid(oIni, tdbPositions, 80)
        moGridPositions = New CGrid(tdbPositions, CGrid.enuMultiSelect.One, False)
        tdbPositions.Splits(0).DisplayColumns("Template").Visible = False
    End Sub

    Private Sub InitPriceGrid(ByVal oIni As CIni)
        CGrid.InitGrid(tdbPrices)
        tdbPrices.SetDataBinding(mdtPrices, "", True)
        CGrid.LoadGrid(oIni, tdbPrices, 80)
        moGridPrices = New CGrid(tdbPrices, CGrid.enuMultiSelect.One, False)
    End Sub

    ''' <summary>The option templates, each tested unless the ini says otherwise.</summary>
    Private Sub LoadTemplates(ByVal listTemplates As List(Of ITradePlanTemplate))
        Dim bTest As Boolean
        Using oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            mdtPlans.Rows.Clear()
            For Each oTemplate As ITradePlanTemplate In listTemplates
                bTest = oIni.LoadData(INI_SECTION_UI, INI_ITEM_TEST & oTemplate.TemplateName, True)
                mdtPlans.Rows.Add(bTest, oTemplate.TemplateName, "", DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value)
            Next
        End Using
    End Sub

    ''' <summary>The results into the plan rows and their positions into the positions table.</summary>
    Private Sub LoadPositions(ByVal listResults As List(Of COptionFinderResult))
        mdtPositions.Rows.Clear()
        For Each oRow As DataRow In mdtPlans.Rows
            For Each sColumn As String In {"Side", "Margin", "TotalValue", "GainDollar", "GainPercent", "RiskDollar", "RiskPercent", "RewardRisk", "Rank"}
                oRow(sColumn) = DBNull.Value
            Next
        Next
        If listResults Is Nothing Then Exit Sub
        For Each oResult As COptionFinderResult In listResults
            Dim oRows() As DataRow = mdtPlans.Select("[Template] = '" & modDBUtils.SQLFixup(oResult.Template.TemplateName) & "'")
            If oRows.Length = 0 Then Continue For
            With oRows(0)
                .Item("Side") = If(oResult.LongPlan, TL("Long"), TL("Short"))
                .Item("Margin") = Math.Round(oResult.Margin, 2)
                .Item("TotalValue") = Math.Round(oResult.TotalValue, 2)
                .Item("GainDollar") = Math.Round(oResult.GainDollar, 2)
                .Item("GainPercent") = Math.Round(oResult.GainPercent, 2)
                .Item("RiskDollar") = Math.Round(oResult.RiskDollar, 2)
                .Item("RiskPercent") = Math.Round(oResult.RiskPercent, 2)
                .Item("RewardRisk") = Math.Round(oResult.RewardRisk, 2)
            End With
            For Each oPosition As CPositionInfo In oResult.Positions
                mdtPositions.Rows.Add(oResult.Template.TemplateName, oPosition.Symbol, oPosition.Quantity, oPosition.EntryPrice)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Ranks the results by the objective chosen (cmbRankBy, in enum order): the plan rows are
    ''' sorted by rank, the untested and resultless ones last (or hidden unless all are shown).
    ''' </summary>
    Private Sub RankResults()
        Dim nObjective As IOptionSearchSettings.enuOptionSearchObjective = CType(Math.Max(cmbRankBy.SelectedIndex, 0), IOptionSearchSettings.enuOptionSearchObjective)
        If mlistResults Is Nothing Then Exit Sub
        mlistResults = COptionFinder.Rank(mlistResults, nObjective)
        For nIndex As Integer = 0 To mlistResults.Count - 1
            Dim oRows() As DataRow = mdtPlans.Select("[Template] = '" & modDBUtils.SQLFixup(mlistResults(nIndex).Template.TemplateName) & "'")
            If oRows.Length > 0 Then oRows(0)("Rank") = nIndex + 1
        Next
        mdvPlans.RowFilter = If(chkPlansShow.Checked, "", "[Rank] IS NOT NULL")
        mdvPlans.Sort = "[Rank] Asc"
    End Sub

    ''' <summary>The result of the selected plan row.</summary>
    Private Function GetSelectedResult() As COptionFinderResult
        If mlistResults Is Nothing OrElse tdbPlans.SelectedRows.Count = 0 Then Return Nothing
        Dim nRow As Integer = tdbPlans.SelectedRows(0)
        If nRow < 0 OrElse nRow >= mdvPlans.Count Then Return Nothing
        Dim sTemplate As String = CStr(mdvPlans(nRow)("Template"))
        Return mlistResults.FirstOrDefault(Function(r) String.Compare(r.Template.TemplateName, sTemplate, True) = 0)
    End Function

    Private Function GetSelectedTemplate() As String
        If tdbPlans.SelectedRows.Count = 0 OrElse tdbPlans.SelectedRows(0) >= mdvPlans.Count Then Return ""
        Return CStr(mdvPlans(tdbPlans.SelectedRows(0))("Template"))
    End Function

    Private Sub UpdatePositionGridRowSize()
        tdbPositions.Refresh()
    End Sub

    Private Sub KeepSelectedRowsInView()
        If tdbPlans.SelectedRows.Count > 0 AndAlso tdbPlans.SelectedRows(0) < tdbPlans.RowCount Then tdbPlans.FirstDisplayedScrollingRowIndex = Math.Max(tdbPlans.SelectedRows(0), 0)
    End Sub

    ''' <summary>
    ''' The price grid: a row a position of mcolAllPositions (the last nNewPositions are the ones
    ''' picked on the chain), its contract's quotes and greeks, and a total row.
    ''' </summary>
    Private Sub DisplayPrices(ByVal oDP As CNSDPBase, ByVal nNewPositions As Integer)
        mnNewPositions = nNewPositions
        mdtPrices.Rows.Clear()
        If mcolAllPositions Is Nothing Then Exit Sub
        For Each oPosition As CPositionInfo In mcolAllPositions
            Dim oRow As DataRow = mdtPrices.NewRow
            oRow("Position") = oPosition.Symbol
            If oPosition.Contract IsNot Nothing Then
                Dim oContract As IOptionContract = If(oDP.OptionData Is Nothing, Nothing, oDP.OptionData.GetOptionContract(oPosition.Contract.Symbol))
                oRow("Trade") = CInt(oPosition.Quantity / Math.Max(oPosition.Contract.Unit, 1))
                oRow("Expiration") = oPosition.Contract.ExpirationDate
                oRow("Strike") = oPosition.Contract.StrikePrice
                oRow("Call") = oPosition.Contract.Call
                If oContract IsNot Nothing Then
                    oRow("Bid") = oContract.Bid : oRow("Ask") = oContract.Ask : oRow("Last") = oContract.Last : oRow("Theo Last") = oContract.TheoreticalLast(oDP)
                    oRow("Delta") = oContract.Delta : oRow("Theta") = oContract.Theta : oRow("Gamma") = oContract.Gamma : oRow("Vega") = oContract.Vega : oRow("IV") = oContract.IV
                End If
            Else
                oRow("Trade") = CInt(oPosition.Quantity)
                oRow("Last") = oPosition.EntryPrice
            End If
            mdtPrices.Rows.Add(oRow)
        Next
        mdtPrices.Rows.Add(mdtPrices.NewRow)
    End Sub

    ''' <summary>
    ''' The target graph on the chart: the chart is the host's and is not rebuilt here, so a graph
    ''' the host gave is only refreshed.
    ''' </summary>
    Private Sub InitGraph(ByRef oGraph As IOTGraph, ByVal nTargetType As IOptionFinderSettings.enuOptionTargetType)
        If oGraph IsNot Nothing Then oGraph.Refresh()
    End Sub

    ''' <summary>The loss levels of the target start at the settings' loss amount.</summary>
    Private Sub UpdateLossLevel(ByVal bReset As Boolean)
        If moSettings Is Nothing Then Exit Sub
        If bReset Then
            moSettings.AdjustedLossAmount1 = moSettings.LossAmount
            moSettings.AdjustedLossAmount2 = moSettings.LossAmount
        End If
    End Sub

    ''' <summary>The rank-by choice, the check boxes and the grids' layout from the ini.</summary>
    Private Sub LoadUISettings(ByVal oIni As CIni)
        mbInit = True
        cmbRankBy.SelectedIndex = Math.Min(oIni.LoadData(INI_SECTION_UI, INI_ITEM_RANKBY, CInt(IOptionSearchSettings.enuOptionSearchObjective.ExpectedProfit)), cmbRankBy.Items.Count - 1)
        chkPlansShow.Checked = oIni.LoadData(INI_SECTION_UI, INI_ITEM_SHOW_TEST, False)
        chkAutoRun.Checked = oIni.LoadData(INI_SECTION_UI, INI_ITEM_AUTO_RUN, False)
        chkAutoSelect.Checked = oIni.LoadData(INI_SECTION_UI, INI_ITEM_AUTO_SELECT, True)
        Select Case CType(oIni.LoadData(INI_SECTION_UI, INI_ITEM_DIRECTION, CInt(IOptionFinderSettings.enuOptionFinderDirection.Bullish)), IOptionFinderSettings.enuOptionFinderDirection)
            Case IOptionFinderSettings.enuOptionFinderDirection.Bearish : optBearish.Checked = True
            Case IOptionFinderSettings.enuOptionFinderDirection.Neutral : optNeutral.Checked = True
            Case Else : optBullish.Checked = True
        End Select
    End Sub

    Private Sub SaveUISettings(ByVal oIni As CIni)
        oIni.SaveData(INI_SECTION_UI, INI_ITEM_RANKBY, cmbRankBy.SelectedIndex)
        oIni.SaveData(INI_SECTION_UI, INI_ITEM_SHOW_TEST, chkPlansShow.Checked)
        oIni.SaveData(INI_SECTION_UI, INI_ITEM_AUTO_RUN, chkAutoRun.Checked)
        oIni.SaveData(INI_SECTION_UI, INI_ITEM_AUTO_SELECT, chkAutoSelect.Checked)
        oIni.SaveData(INI_SECTION_UI, INI_ITEM_DIRECTION, CInt(GetUserDirection()))
        If mdtPlans IsNot Nothing Then
            For Each oRow As DataRow In mdtPlans.Rows
                oIni.SaveData(INI_SECTION_UI, INI_ITEM_TEST & CStr(oRow("Template")), CBool(oRow("Test")))
            Next
        End If
        CGrid.SaveGrid(oIni, tdbPlans)
        CGrid.SaveGrid(oIni, tdbPositions)
        CGrid.SaveGrid(oIni, tdbPrices)
    End Sub

#End Region

#Region " Handlers that nothing joined "

    Private Sub ctlOptionFinder_Load(sender As Object, e As EventArgs) Handles Me.Load
        AddHandler ctlOptionChain.SelectedContract, AddressOf ctlOptionChain_SelectedContract
    End Sub

    Private Sub ctlOptionFinder_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If tdbPlans IsNot Nothing Then KeepSelectedRowsInView()
    End Sub

    ''' <summary>Filters on or off: the finder runs again where it runs by itself.</summary>
    Private Sub chkApplyFilters_CheckedChanged(sender As Object, e As EventArgs) Handles chkApplyFilters.CheckedChanged
        If mbInit OrElse moSettings Is Nothing Then Exit Sub
        moSettings.ApplyFilters = chkApplyFilters.Checked
        EnableFinderUI(False)
        If chkAutoRun.Checked Then RunFinder(mbAutoDirection, mnDirection)
    End Sub

    ''' <summary>Shows every template or only those with a result.</summary>
    Private Sub chkPlansShow_CheckedChanged(sender As Object, e As EventArgs) Handles chkPlansShow.CheckedChanged
        If mdvPlans Is Nothing Then Exit Sub
        RankResults()
    End Sub

    ''' <summary>Another objective: the results are ranked again and the best is selected.</summary>
    Private Sub cmbRankBy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbRankBy.SelectedIndexChanged
        If mbInit OrElse mlistResults Is Nothing Then Exit Sub
        RankResults()
        If moGridPlans IsNot Nothing Then
            tdbPlans.SelectedRows.Clear()
            moGridPlans.SelectRow(0)
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click, cmdCancelGrid.Click
        RaiseEvent OnCancel()
    End Sub

    ''' <summary>Trades the selected plan (the trade manager shows it first).</summary>
    Private Sub cmdTrade_Click(sender As Object, e As EventArgs) Handles cmdTrade.Click, cmdTradeGrid.Click
        Dim bCopyLong As Boolean
        Dim oPlan As ITradePlan = GetPlan(bCopyLong)
        If oPlan Is Nothing Then Exit Sub
        oPlan.TradePlanBase = "Custom"
        RaiseEvent OnTrade(oPlan, bCopyLong)
    End Sub

    ''' <summary>Opens the selected plan in the plan editor.</summary>
    Private Sub cmdTradePlan_Click(sender As Object, e As EventArgs) Handles cmdTradePlan.Click
        Dim bCopyLong As Boolean
        Dim oPlan As ITradePlan = GetPlan(bCopyLong)
        If oPlan Is Nothing Then Exit Sub
        RaiseEvent OnTradePlan(oPlan, bCopyLong)
    End Sub

    Private Sub tdbPlans_DoubleClick(sender As Object, e As EventArgs) Handles tdbPlans.DoubleClick
        If cmdTrade.Enabled Then cmdTrade_Click(cmdTrade, e)
    End Sub

    ''' <summary>Digits, the decimal point and backspace only.</summary>
    Private Sub NumericBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtMaxMargin.KeyPress, txtMaxRisk.KeyPress, txtUnderlierQuantity.KeyPress
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "."c AndAlso e.KeyChar <> ControlChars.Back Then e.Handled = True
    End Sub

    ''' <summary>A new limit: checked, kept in the settings, and the risk recalculated.</summary>
    Private Sub LimitBox_Leave(sender As Object, e As EventArgs) Handles txtMaxMargin.Leave, txtMaxRisk.Leave
        If mbInit OrElse moSettings Is Nothing Then Exit Sub
        If ValidateControls() Then RecalcRisk()
    End Sub

#End Region

End Class
