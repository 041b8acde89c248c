' Handles the events of an option-search panel: a plans grid, a positions grid filtered to the
' selected plan, a prices grid, target buttons, an IV slider, and settings and margin dialogs.
' Selecting a plan row filters the positions view by its template and reselects a position.
' Selecting a position loads that result's positions into the option chain. A chain selection or
' underlier button merges positions into mcolAllPositions and rebuilds the profit curve. Saving
' changed settings is followed by EnableFinderUI(False). Option Compare Text makes the = string
' tests and the InStr calls below case-insensitive.
Option Compare Text

#Region " Imports "

Imports C1.Win.C1TrueDBGrid
Imports CallaRo
Imports QuariRex
Imports PelviLix
Imports System.Globalization


#End Region

Partial Public Class ctlOptionFinder
    Inherits CallaRo.ctlBase


#Region " Objects "

#End Region

#Region " Controls "

#End Region

#Region " Grid Looks "

    ''' <summary>
    ''' Adds the current culture's currency symbol before Margin and TotalValue cells and appends
    ''' its percent symbol to every other column of both grids. For example, with "$" as the
    ''' currency symbol a Margin value of 250 shows as "$250", while 12.5 in any other column shows
    ''' as "12.5%". The symbol is joined to the value text as it arrives.
    ''' </summary>
    Private Sub Grids_FormatText(ByVal sender As Object, ByVal e As FormatTextEventArgs) Handles tdbPositions.FormatText, tdbPlans.FormatText

        Select Case True
            Case e.Column.DataField = "Margin"
                e.Value = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & e.Value
            Case e.Column.DataField = "TotalValue"
                e.Value = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & e.Value
            Case Else
                e.Value = e.Value & CultureInfo.CurrentCulture.NumberFormat.PercentSymbol
        End Select

    End Sub

    ''' <summary>
    ''' Commits the edited cell to the bound data as soon as a column edit ends, so the data source
    ''' holds the new value before any other handler reads it.
    ''' </summary>
    Private Sub tdbPlans_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbPlans.AfterColUpdate

        tdbPlans.UpdateData() 'Can remove when no saving occurs in this function
    End Sub

    ''' <summary>
    ''' GetSort turns the clicked column into a sort expression, and SetSortEx updates every column
    ''' header from that expression. The selection is then cleared and the same row index is
    ''' selected again through moGridPlans. The highlight therefore stays at the same position in
    ''' the re-sorted view, which may now hold a different plan.
    ''' </summary>
    Private Sub tdbPlans_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbPlans.HeadClick

        Dim nRow As Integer

        ' The view is sorted first, so that SetSortEx reads back the sort string the view actually
        ' holds.
        mdvPlans.Sort = moPlansSort.GetSort(tdbPlans.Splits(0).DisplayColumns(e.ColIndex))
        moPlansSort.SetSortEx(tdbPlans.Splits(0).DisplayColumns, mdvPlans.Sort)

        '' Bypass Filter:
        If tdbPlans.SelectedRows.Count > 0 Then
            nRow = tdbPlans.SelectedRows(0)
        Else
            ' -1 marks "nothing selected", and the bounds test below then skips reselection.
            nRow = -1
        End If

        tdbPlans.SelectedRows.Clear()
        ' The bounds check keeps a stale index from being selected when the view now has fewer
        ' rows.
        If nRow >= 0 AndAlso nRow < mdvPlans.Count Then
            moGridPlans.SelectRow(nRow)
        End If

    End Sub

    ''' <summary>
    ''' Follows the same sort-and-reselect pattern as the plans grid, with one exception for
    ''' positions. When the sort text contains "Position" after its first character, the clicked
    ''' field's bracketed name is replaced by the same name with "Sort" appended. For example,
    ''' "[Position] ASC" becomes "[PositionSort] ASC". The headers are still set from the unmodified
    ''' sSort, so the indicator stays on the visible column.
    ''' </summary>
    Private Sub tdbPositions_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbPositions.HeadClick

        Dim nRow As Integer
        Dim oColumn As C1DisplayColumn
        Dim sSort As String

        oColumn = tdbPositions.Splits(0).DisplayColumns(e.ColIndex)
        sSort = moPositionsSort.GetSort(oColumn)
        moPositionsSort.SetSortEx(tdbPositions.Splits(0).DisplayColumns, sSort)
        ' IndexOf returns the zero-based match position, so a match at index 0 is not counted. In
        ' a bracketed sort string the name starts at index 1 or later.
        If sSort.IndexOf("Position", StringComparison.CurrentCultureIgnoreCase) > 0 Then
            mdvPositions.Sort = sSort.Replace("[" & oColumn.DataColumn.DataField & "] ", "[" & oColumn.DataColumn.DataField & "Sort] ")
        Else
            mdvPositions.Sort = sSort
        End If

        '' Bypass Filter:
        If tdbPositions.SelectedRows.Count > 0 Then
            nRow = tdbPositions.SelectedRows(0)
        Else
            nRow = -1
        End If

        tdbPositions.SelectedRows.Clear()
        If nRow >= 0 AndAlso nRow < mdvPositions.Count Then
            moGridPositions.SelectRow(nRow)
        End If

    End Sub

    ''' <summary>
    ''' While cmdTrade is enabled, columns whose field name occurs in the view's sort text get a
    ''' beige background, and in those columns the selected row gets black text. While it is
    ''' disabled, every cell is light gray, which signals that the grid is not actionable.
    ''' </summary>
    Private Sub tdbPlans_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbPlans.FetchCellStyle

        Dim nCurRow As Integer

        If tdbPlans.SelectedRows.Count > 0 Then
            nCurRow = tdbPlans.SelectedRows(0)
        Else
            nCurRow = -1
        End If

        If cmdTrade.Enabled Then
            ' InStr returns a 1-based position or 0, so > 0 means the field name appears anywhere
            ' in the sort text.
            If InStr(mdvPlans.Sort, e.Column.DataColumn.DataField) > 0 Then
                e.CellStyle.BackColor = Color.Beige
                If e.Row = nCurRow Then
                    e.CellStyle.ForeColor = Color.Black
                End If
            End If
        Else
            e.CellStyle.BackColor = Color.LightGray
        End If

    End Sub

    ''' <summary>
    ''' Matches the plans styling, tested against mdvPositions.Sort. A rewritten sort such as
    ''' "[PositionSort] ASC" still contains "Position", so the Position column stays highlighted
    ''' after the header click swaps in the companion field.
    ''' </summary>
    Private Sub tdbPositions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbPositions.FetchCellStyle

        Dim nCurRow As Integer

        If tdbPositions.SelectedRows.Count > 0 Then
            nCurRow = tdbPositions.SelectedRows(0)
        Else
            nCurRow = -1
        End If

        If cmdTrade.Enabled Then
            If InStr(mdvPositions.Sort, e.Column.DataColumn.DataField) > 0 Then
                e.CellStyle.BackColor = Color.Beige
                If e.Row = nCurRow Then
                    e.CellStyle.ForeColor = Color.Black
                End If
            End If
        Else
            e.CellStyle.BackColor = Color.LightGray
        End If

    End Sub

    ''' <summary>
    ''' Pushes the Trade quantity of each priced row to the option chain, keyed by expiration,
    ''' strike and call flag. The loop stops one row before the last, so a grid with fewer than two
    ''' rows sends nothing. Rows with a null Expiration are skipped. The remaining cell values are
    ''' converted implicitly to Date, Single, Boolean and Integer.
    ''' </summary>
    Private Sub tdbPrices_AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbPrices.AfterColUpdate

        Dim sSymbol As String
        Dim dtExpiration As Date
        Dim fStrike As Single
        Dim bCall As Boolean
        Dim lQuantity As Integer
        Dim lRow As Integer

        If tdbPrices.RowCount < 2 Then Exit Sub

        For lRow = 0 To tdbPrices.RowCount - 2
            If Not IsDBNull(tdbPrices(lRow, "Expiration")) Then
                sSymbol = moDP.Symbol
                dtExpiration = tdbPrices(lRow, "Expiration")
                fStrike = tdbPrices(lRow, "Strike")
                bCall = tdbPrices(lRow, "Call")
                lQuantity = tdbPrices(lRow, "Trade")
                ctlOptionChain.UpdateOptionQuantity(dtExpiration, fStrike, bCall, lQuantity)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Serves both the positions and plans grids. A right-click shows the position menu at the
    ''' pointer, in the coordinates of the grid that raised the event.
    ''' </summary>
    Private Sub tdbPositions_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbPositions.MouseUp, tdbPlans.MouseUp

        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        mnuPosition.Show(sender, New Point(e.X, e.Y))

    End Sub

    Private Sub tdbPrices_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbPrices.MouseUp

        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        mnuPrices.Show(sender, New Point(e.X, e.Y))

    End Sub

    ''' <summary>
    ''' Trades the selected plan from a double-click on a position row. It needs trading to be
    ''' enabled, mouse arguments and a row under the pointer. Before the plan is raised through
    ''' OnTrade, the plan is cut to its first step and renamed. The busy cursor is cleared in
    ''' Finally, so it is reset even if an OnTrade handler throws.
    ''' </summary>
    Private Sub tdbPositions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbPositions.DoubleClick

        Dim oMouse As MouseEventArgs
        Dim oPlan As ITradePlan
        Dim bNewPlan As Boolean
        Dim nRow As Integer

        If Not cmdTrade.Enabled Then Exit Sub

        oMouse = TryCast(e, MouseEventArgs)
        If oMouse Is Nothing Then Exit Sub

        ' RowContaining gives a negative value when the pointer's Y is not over a data row, and
        ' the method then exits.
        nRow = tdbPositions.RowContaining(oMouse.Y)
        If nRow < 0 Then Exit Sub

        oPlan = GetPlan(bNewPlan)
        If oPlan Is Nothing Then Exit Sub

        ' Calls the slider handler directly with 0 and bFinal True. This resets the IV multiplier
        ' in the field, the calculation and the settings, calls EnableFinderUI(False), reloads the
        ' option chain and refreshes the chart, all before the plan is traded.
        ctlVolatilitySlider_IVPercentChanged(0.0F, True)

        '' Reduce Plan to one step:
        goMouse?.Busy()
        Try
            ' Removing from the end leaves only Steps(0). A plan with zero or one step is left
            ' unchanged.
            Do While oPlan.Steps.Count > 1
                oPlan.Steps.RemoveAt(oPlan.Steps.Count - 1)
            Loop

            ''Rename Plan to Custom to Prevent Scenario Issues
            oPlan.TradePlanBase = "Custom"
            RaiseEvent OnTrade(oPlan, bNewPlan)
        Finally
            goMouse?.Done()

        End Try

    End Sub

#End Region

#Region " Option Finder Settings "

    ''' <summary>
    ''' Copies moSettings into the dialog and copies the values back only on OK, so Cancel leaves
    ''' the settings untouched. The INI table in the brokerage database is written only when the
    ''' values made the settings dirty, and only then is the finder UI disabled.
    ''' </summary>
    Private Sub cmdSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSettings.Click

        Dim frmSettings As New frmOptionFinderSettings
        Dim ret As System.Windows.Forms.DialogResult

        frmSettings.Initialize("", False)
        frmSettings.SetValues(moSettings)
        ret = frmSettings.ShowDialog(Me)

        If ret = Windows.Forms.DialogResult.OK Then
            frmSettings.GetValues(moSettings)
            If moSettings.Dirty Then
                moSettings.Save(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
                EnableFinderUI(False)
            End If
        End If
    End Sub

    Private Sub cmdRunFinder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRunFinder.Click
        ' Runs the finder in the direction kept in mnDirection.
        RunFinder(True, mnDirection)
    End Sub

    ''' <summary>
    ''' Keeps three copies of the IV multiplier in step: the field, parameter 0 of the finder
    ''' multiplier calculation, and the settings. Every change reloads the option chain through
    ''' moGridPositions_SelectionChanged and refreshes the chart while the control is visible. Only
    ''' a change with bFinal set calls EnableFinderUI(False).
    ''' </summary>
    Private Sub ctlVolatilitySlider_IVPercentChanged(ByVal fIVPercent As Single, ByVal bFinal As Boolean) Handles ctlVolatilitySlider.IVPercentChanged

        mfIVMultiplier = fIVPercent
        moDP.GetDPCalculation(enuDPCalculationType.OptionFinderMultiplier, enuTerm.None, Nothing).ParameterValue(0) = mfIVMultiplier
        moSettings.IVMultiplier = mfIVMultiplier
        If bFinal Then EnableFinderUI(False)
        moGridPositions_SelectionChanged()
        If Visible Then moOTUtility.RefreshChart(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)

    End Sub

    ''' <summary>
    ''' Opens a separate, non-modal profit-curve window from the same data the embedded curve uses.
    ''' The result is built from the "Custom" template and mcolAllPositions. The loss level passed
    ''' on is capped at zero: a LossLevel of 150 becomes 0, while -150 stays -150.
    ''' </summary>
    Private Sub ctlProfitCurves_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlProfitCurves.MouseDoubleClick

        Dim frm As New frmProfitCurves
        Dim nPositions As Integer
        Dim bApplyFees As Boolean
        Dim oDP As COTDPBase
        Dim oPlan As ITradePlan
        Dim oResult As COptionFinderResult
        Dim pBaseline() As PointF
        Dim nCurrentRec As Integer

        ' Fees are applied in every mode except NoFees.
        bApplyFees = (goGlobals.Mode <> enuMode.NoFees)
        If Not mcolGridPositions Is Nothing Then nPositions = mcolGridPositions.Count

        DisplayPrices(moDP, nPositions)
        oPlan = moTradePlanManager.ActiveTradePlan(goBrokerManager.DefaultBroker.DefaultAccount.AccountName, moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)

        ' If InitGraph leaves moGraph as Nothing, pBaseline stays Nothing and is passed to
        ' BuildResult that way.
        If moGraph Is Nothing Then InitGraph(moGraph, moSettings.TargetType)
        If Not moGraph Is Nothing Then pBaseline = moGraph.GetProperties(IOTDP.enuDPGraphProperties.Graphpoly)

        '' Use moDP as the external source of the current price.  Keeps all the parameters controling
        '' how the graph is drawn consistent with what the user specified.
        oDP = moDP.GetDP(enuDPConfirmation.Confirmed, enuPeriodicity.Day, 1)

        '' Load the DP to the current time period based on the recurrence of the year, month, and day,
        '' but not necessarily the time, since we might not be able to sell at the time the prices were
        '' recorded during history.
        If goGlobals.Mode = enuMode.Replay Or goGlobals.Mode = enuMode.Review Then
            ' In Replay and Review the current record is the one matching the simulated clock.
            ' Otherwise it is the last record, NumRec - 1.
            nCurrentRec = oDP.FindRecordByDate(goGlobals.OT_Now)
        Else
            nCurrentRec = oDP.NumRec - 1
        End If

        oResult = COptionFinder.BuildResult(moTradePlanManager.TradePlanTemplate("Custom"), oDP, moDP, moSettings, pBaseline, mcolAllPositions, bApplyFees)
        frm.Initialize(oDP, nCurrentRec, mcolAllPositions, 0.0F, mfIVMultiplier, Math.Min(0, oResult.LossLevel), oResult.ProfitLevel, oResult.MultiplierDate)
        frm.Show(Me)

    End Sub

    ''' <summary>
    ''' Makes the given list the grid positions and drops closed entries from mcolAllPositions. It
    ''' then appends grid positions not already present and redraws the embedded profit curve from
    ''' the merged list. cmdUnderlier_Click calls this directly after editing mcolGridPositions.
    ''' </summary>
    Private Sub ctlOptionChain_SelectedContract(ByVal colPositions As System.Collections.Generic.SortedList(Of String, CPositionInfo))

        Dim nPositions As Integer
        Dim bApplyFees As Boolean
        Dim oDP As COTDPBase
        Dim oPlan As ITradePlan
        Dim oResult As COptionFinderResult
        Dim pBaseline() As PointF
        Dim nCurrentRec As Integer
        Dim lIndex As Integer

        bApplyFees = (goGlobals.Mode <> enuMode.NoFees)

        mcolGridPositions = colPositions
        If Not mcolGridPositions Is Nothing Then nPositions = mcolGridPositions.Count

        ''Update mcolAllPositions if contains matching symbol different strikes(update) or different symbols (add)
        If mcolAllPositions Is Nothing Then
            mcolAllPositions = New List(Of CPositionInfo)
        Else
            ' A While loop is used because RemoveAt shifts later items down. lIndex starts at 0
            ' and advances only past kept entries. For example, with [open, closed, open] the
            ' closed entry is removed and the loop ends with two items.
            Do While lIndex < mcolAllPositions.Count
                If mcolAllPositions(lIndex).Open Then
                    lIndex += 1
                Else
                    mcolAllPositions.RemoveAt(lIndex)
                End If
            Loop
        End If

        If Not mcolGridPositions Is Nothing Then
            For Each oPosition As CPositionInfo In mcolGridPositions.Values
                ' The Contains test keeps a position from being appended twice when the same
                ' objects arrive again on a later call.
                If Not mcolAllPositions.Contains(oPosition) Then
                    mcolAllPositions.Add(oPosition)
                End If
            Next
        End If

        DisplayPrices(moDP, nPositions)
        oPlan = moTradePlanManager.ActiveTradePlan(goBrokerManager.DefaultBroker.DefaultAccount.AccountName, moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)

        If moGraph Is Nothing Then InitGraph(moGraph, moSettings.TargetType)
        If Not moGraph Is Nothing Then pBaseline = moGraph.GetProperties(IOTDP.enuDPGraphProperties.Graphpoly)

        '' Use moDP as the external source of the current price.  Keeps all the parameters controling
        '' how the graph is drawn consistent with what the user specified.
        oDP = moDP.GetDP(enuDPConfirmation.Confirmed, enuPeriodicity.Day, 1)

        '' Load the DP to the current time period based on the recurrence of the year, month, and day,
        '' but not necessarily the time, since we might not be able to sell at the time the prices were
        '' recorded during history.
        If goGlobals.Mode = enuMode.Replay Or goGlobals.Mode = enuMode.Review Then
            nCurrentRec = oDP.FindRecordByDate(goGlobals.OT_Now)
        Else
            nCurrentRec = oDP.NumRec - 1
        End If

        oResult = COptionFinder.BuildResult(moTradePlanManager.TradePlanTemplate("Custom"), oDP, moDP, moSettings, pBaseline, mcolAllPositions, bApplyFees)
        ' Passes the same levels and multiplier date as the separate window, so both views of the
        ' curve agree.
        ctlProfitCurves.Initialize(oDP, nCurrentRec, mcolAllPositions, False, 0.0F, mfIVMultiplier, Math.Min(0, oResult.LossLevel), oResult.ProfitLevel, False, oResult.MultiplierDate)

        If Visible Then moOTUtility.RefreshChart(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)

    End Sub


#End Region

#Region " Targets "


    ''' <summary>
    ''' Stores the clicked target type in the settings. Point, Range and DoubleRange set bTarget,
    ''' which gates the auto-run at the end. The target graph and loss level are then updated and
    ''' the chart redrawn. Only a dirty settings object is saved, and only a save disables the
    ''' finder UI.
    ''' </summary>
    Private Sub optTarget_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoint.Click, optDouble.Click, optRange.Click

        Dim bTarget As Boolean

        With moSettings
            Select Case True
                Case sender Is optBullish
                    .OptionFinderDirection = IOptionFinderSettings.enuOptionFinderDirection.Bullish
                Case sender Is optBearish
                    .OptionFinderDirection = IOptionFinderSettings.enuOptionFinderDirection.Bearish
                Case sender Is optNeutral
                    .OptionFinderDirection = IOptionFinderSettings.enuOptionFinderDirection.Neutral
                Case sender Is optPoint
                    .TargetType = IOptionFinderSettings.enuOptionTargetType.Point
                    bTarget = True
                Case sender Is optRange
                    .TargetType = IOptionFinderSettings.enuOptionTargetType.Range
                    bTarget = True
                Case sender Is optDouble
                    .TargetType = IOptionFinderSettings.enuOptionTargetType.DoubleRange
                    bTarget = True

            End Select
        End With

        UpdateTargetGraph()
        UpdateLossLevel(True)

        moOTUtility.RefreshChart(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)


        If moSettings.Dirty Then
            moSettings.Save(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            EnableFinderUI(False)
        End If

        If chkAutoRun.Checked Then
            If bTarget Then RunFinder(True, mnDirection)
        End If

    End Sub

    ''' <summary>
    ''' Switching to an Expiration target removes any target graph from the chart and clears
    ''' moGraph. The profit-curve handlers then call InitGraph again on their next use. Unlike the
    ''' other targets, auto-run here needs only the checkbox.
    ''' </summary>
    Private Sub optExpiration_Click(ByVal sender As Object, ByVal e As EventArgs) Handles optExpiration.Click

        '' Avoid Sending events during setup:
        If mbInit Then Exit Sub

        moSettings.TargetType = IOptionFinderSettings.enuOptionTargetType.Expiration
        If Not moGraph Is Nothing Then moOTUtility.DeleteGraph(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType, moDP.Periodicity, moDP.Compression, moGraph)
        moGraph = Nothing

        UpdateLossLevel(True)
        moOTUtility.RefreshChart(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)

        If moSettings.Dirty Then
            moSettings.Save(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            EnableFinderUI(False)
        End If

        If chkAutoRun.Checked Then RunFinder(True, mnDirection)

    End Sub

#End Region

#Region " Margin Calculator "

    ''' <summary>
    ''' Opens the brokerage and current-profile INI stores and loads the option allocation
    ''' parameters for the default account. It then shows the allocation dialog modally over the
    ''' parent. OK disables the finder UI. The parameters are loaded again after Terminate has
    ''' received both stores, and the stores are then disposed.
    ''' </summary>
    Private Sub cmdMarginCalculator_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMarginCalculator.Click

        Dim oCPUIni As CIni
        Dim oProfileIni As CIni

        Dim frm As frmAllocation
        Dim ret As System.Windows.Forms.DialogResult

        oCPUIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        oProfileIni = New CIni(CDBUtils.ProfileDBPath(moOTUtility.ProfileName), CDBUtils.INITableName)

        ' With no data series, or one without records, no allocation can be computed, so the
        ' method stops here.
        If moDP Is Nothing OrElse moDP.NumRec = 0 Then Exit Sub
        moTradeSize.UpdateAccount(goBrokerManager.DefaultBroker.DefaultAccount.AccountName)
        mtTradeSizeParams = moTradeSize.LoadParameters(oProfileIni, "OptionAllocationControl", moDP)

        frm = New frmAllocation
        frm.Initialize(moDP, Nothing, moTradeSize, mtTradeSizeParams, 0.0F, oCPUIni, True)
        ret = frm.ShowDialog(Me.Parent)
        If ret = Windows.Forms.DialogResult.OK Then
            EnableFinderUI(False)
        End If

        frm.Terminate(oCPUIni, oProfileIni)
        frm = Nothing
        mtTradeSizeParams = moTradeSize.LoadParameters(oProfileIni, "OptionAllocationControl", moDP)
        oCPUIni.Dispose()
        oProfileIni.Dispose()

    End Sub

    ''' <summary>
    ''' Adds, removes or clears an underlier position keyed by the chart symbol. The quantity must
    ''' parse as a number and convert to an integer above zero. For example, "0.4" passes IsNumeric,
    ''' but CInt gives 0, so it is rejected. Sell negates the quantity. After any change the merged
    ''' positions and profit curve are rebuilt.
    ''' </summary>
    Private Sub cmdUnderlier_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdResetUnderlier.Click, cmdSellUnderlier.Click, cmdBuyUnderlier.Click

        If Not IsNumeric(txtUnderlierQuantity.Text) OrElse CInt(txtUnderlierQuantity.Text) <= 0 Then
            MsgBox(TL("The Underlier Quantity must be a positive numeric value."), MsgBoxStyle.Information, TL("Option Finder Setup Validation"))
        Else

            Dim oUnderlier As CNSDPBase
            Dim oPosition As CPositionInfo
            Dim nQty As Integer

            nQty = CInt(txtUnderlierQuantity.Text)

            'Need to invert underlier quantity on buying into a covered call.
            'Only underlier price changes are reflected in the quantity so Normal normally represents
            'a bullish view of underlier
            If sender Is cmdSellUnderlier Then
                nQty = nQty * -1
            End If

            If mcolGridPositions Is Nothing Then mcolGridPositions = New SortedList(Of String, CPositionInfo)
            ' For an existing entry the quantity is adjusted first, and the entry is then removed
            ' on Reset or when it nets to zero. For example, holding 100 and selling 100 leaves 0,
            ' so the entry goes. Reset with no entry changes nothing, but the rebuild still runs.
            If mcolGridPositions.ContainsKey(moDP.Symbol) Then
                mcolGridPositions(moDP.Symbol).Quantity += nQty
                If sender Is cmdResetUnderlier OrElse mcolGridPositions(moDP.Symbol).Quantity = 0 Then
                    mcolGridPositions.Remove(moDP.Symbol)
                End If
            ElseIf Not sender Is cmdResetUnderlier Then
                If moDP.Periodicity = enuPeriodicity.Day Then
                    oUnderlier = moDP
                Else
                    ' A non-daily chart is swapped for the daily series of the same symbol, so the
                    ' new position always rests on daily data.
                    oUnderlier = moDP.GetDPEx(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType, enuPeriodicity.Day, 1)
                End If
                oPosition = New CPositionInfo(oUnderlier, False)
                oPosition.Symbol = oUnderlier.Symbol
                oPosition.SymbolType = oUnderlier.SymbolType
                oPosition.Quantity = nQty

                '' Use the price without the bid/ask spread
                oPosition.EntryPrice = moDP.Close(CTradePlanUtils.GetLastRec(moDP))
                oPosition.StockPriceAtEntry = moDP.Close(CTradePlanUtils.GetLastRec(moDP))
                mcolGridPositions.Add(moDP.Symbol, oPosition)
            End If

            ctlOptionChain_SelectedContract(mcolGridPositions)
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Filters the positions view to the selected plan's template, with quotes escaped by SQLFixup.
    ''' When rows remain, it tries to keep the previously selected position; otherwise it selects
    ''' row 0. When the filter leaves no rows and the control is visible, the prices, profit curve
    ''' and option chain are cleared, along with the merged positions.
    ''' </summary>
    Private Sub moGridPlans_SelectionChanged()


        If tdbPlans.SelectedRows.Count <= 0 Then Exit Sub
        Dim bMatch As Boolean   'default false
        Dim nRow = tdbPlans.SelectedRows(0)

        If nRow < 0 OrElse nRow >= mdvPlans.Count Then Exit Sub

        Dim nCurPosition As Integer
        Dim sTemplate As String

        sTemplate = mdvPlans(nRow)("Template")

        '' Could be any trade plan base, but should only be filtered if this is the same base as the current

        mdvPositions.RowFilter = "[Template] = '" & modDBUtils.SQLFixup(sTemplate) & "'"

        If mdvPositions.Count > 0 Then
            UpdatePositionGridRowSize()

            ' The previous selection is kept only when auto-select is off, the plan grid's
            ' bookmark is the selected row, a position is selected, and Tag holds a list from
            ' moGridPositions_SelectionChanged. GetSelectedResult is read before the selection is
            ' cleared below.
            If Not chkAutoSelect.Checked AndAlso tdbPlans.Bookmark = nRow AndAlso tdbPositions.SelectedRows.Count > 0 Then
                If tdbPositions.Tag IsNot Nothing Then
                    Dim oPrevious As List(Of CPositionInfo) = tdbPositions.Tag
                    nCurPosition = tdbPositions.SelectedRows(0)
                    Dim oOptionResult = GetSelectedResult()
                    If oOptionResult IsNot Nothing Then
                        ' Lists match element by element. The symbol type must agree, and so must
                        ' the contract symbol for options or the symbol for anything else. The
                        ' first mismatch leaves bMatch False.
                        If oPrevious.Count = oOptionResult.Positions.Count Then
                            For lPositionIndex As Integer = 0 To oOptionResult.Positions.Count - 1
                                Dim oPosition As CPositionInfo = oOptionResult.Positions(lPositionIndex)
                                bMatch = oPosition.SymbolType = oPrevious(lPositionIndex).SymbolType
                                If bMatch Then
                                    If oPosition.SymbolType = enuSymbolType.Opt Then
                                        bMatch = oPosition.Contract.Symbol = oPrevious(lPositionIndex).Contract.Symbol
                                    Else
                                        bMatch = oPosition.Symbol = oPrevious(lPositionIndex).Symbol
                                    End If
                                End If
                                If bMatch = False Then Exit For
                            Next
                        End If
                    End If
                End If
            End If
            ''Selection will be cleared
            tdbPositions.SelectedRows.Clear()
            ' bMatch stays False when counts differ, no result exists, or both lists are empty, so
            ' any of these falls back to row 0.
            If bMatch Then
                moGridPositions.SelectRow(nCurPosition)
            Else
                moGridPositions.SelectRow(0)

            End If
            KeepSelectedRowsInView()
        ElseIf Visible Then ''Otherwise initialization
            ''Criteria filtered list of plans returned no results ... clear display
            moGridPositions.SelectRow(0)
            mdtPrices.Rows.Clear()
            ctlProfitCurves.Initialize(Nothing, 0, Nothing, False, 0.0F, 0.0F, 0.0F, 0.0F, False, Date.MinValue)

            ' The chain receives mcolAllPositions before the field is set to Nothing, so this
            ' order must be kept.
            ctlOptionChain.Initialize(moDP, moDP.NumRec - 1, False, 0, Nothing, mcolAllPositions)
            mcolAllPositions = Nothing
            mnNewPositions = 0

            moOTUtility.RefreshChart(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)
        End If

    End Sub

    ''' <summary>
    ''' Loads the selected result's positions into the option chain at the current record. It exits
    ''' quietly when no result is selected. Tag keeps the result's position list, so the next plan
    ''' selection can test whether the same positions are still chosen.
    ''' </summary>
    Private Sub moGridPositions_SelectionChanged()

        Dim nCurrentRec As Integer
        Dim oResult As COptionFinderResult
        Dim oPositions() As CPositionInfo
        Dim oDP As COTDPBase

        oResult = GetSelectedResult()
        If oResult Is Nothing Then Exit Sub

        ' ReDim to Count - 1 makes a zero-length array for an empty list, so CopyTo still works.
        ReDim oPositions(oResult.Positions.Count - 1)
        oResult.Positions.CopyTo(oPositions)

        '' Use moDP as the external source of the current price.  Keeps all the parameters controling
        '' how the graph is drawn consistent with what the user specified.
        oDP = moDP.GetDP(enuDPConfirmation.Confirmed, enuPeriodicity.Day, 1)

        '' Load the DP to the current time period based on the recurrence of the year, month, and day,
        '' but not necessarily the time, since we might not be able to sell at the time the prices were
        '' recorded during history.
        If goGlobals.Mode = enuMode.Replay Or goGlobals.Mode = enuMode.Review Then
            nCurrentRec = oDP.FindRecordByDate(goGlobals.OT_Now)
        Else
            nCurrentRec = oDP.NumRec - 1
        End If

        ctlOptionChain.Initialize(moDP, nCurrentRec, False, 0, oPositions, Nothing)
        tdbPositions.Tag = oResult.Positions

    End Sub


    ''' <summary>
    ''' Sets the captions and tooltips from TL. An ampersand marks the next letter as the control's
    ''' keyboard access key.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Option Finder")
        lblRankBy.Text = TL("Rank Positions by:")
        chkAutoSelect.Text = TL("Auto Select")
        chkApplyFilters.Text = TL("Apply Filters")
        chkAutoRun.Text = TL("Automatically Run Option Finder when Target is placed in chart.")

        cmdCancel.Text = TL("&Cancel")
        cmdTrade.Text = TL("&Trade")

        fraOptionPlans.Text = TL("Option Methods")
        fraPositions.Text = TL("Position Performance")
        cmdSettings.Text = TL("&Settings")
        cmdRunFinder.Text = TL("&Run")

        ttMain.SetToolTip(cmdCancel, TL("Click this to cancel the option finder session."))
        ttMain.SetToolTip(cmdTrade, TL("Click this to trade the selected option plan."))
        ttMain.SetToolTip(chkApplyFilters, TL("Check this to apply search filter settings."))
        ttMain.SetToolTip(cmdSettings, TL("Edit the Option Finder settings."))

    End Sub

    Protected Overrides Sub InitializeNSComponents()


    End Sub


End Class
