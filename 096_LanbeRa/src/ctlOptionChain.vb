''' <summary>
''' The option chain of the option finder (and of the trade windows): a row for each expiration
''' and strike with the call's and the put's quotes, and a Trade column for each in which the user
''' sets the contracts to trade (positive to buy, negative to sell). A change of a Trade cell
''' raises SelectedContract with the positions so set up. The control was in no folder; it is
''' written for this project from ctlOptionFinder's calls, on a plain grid.
''' </summary>
Public Class ctlOptionChain
    Inherits CallaRo.ctlBase

    Public Event SelectedContract(ByVal colPositions As SortedList(Of String, CPositionInfo))

    Friend WithEvents dgvChain As DataGridView
    Private moDP As CNSDPBase
    Private mnRec As Integer
    Private mbLoading As Boolean
    Private ReadOnly mcolContracts As New Dictionary(Of String, IOptionContract)(StringComparer.OrdinalIgnoreCase)

    Private Shared ReadOnly masColumns() As String = {"Expiration", "Strike", "CallBid", "CallAsk", "CallLast", "CallVolume", "CallIV", "CallTrade", "PutBid", "PutAsk", "PutLast", "PutVolume", "PutIV", "PutTrade"}

    Public Sub New()
        dgvChain = New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        For Each sColumn As String In masColumns
            Dim nIndex As Integer = dgvChain.Columns.Add(sColumn, sColumn)
            dgvChain.Columns(nIndex).ReadOnly = Not sColumn.EndsWith("Trade")
        Next
        Controls.Add(dgvChain)
        TranslateForm()
    End Sub

    Protected Overrides Sub TranslateForm()
        If dgvChain Is Nothing Then Exit Sub
        Dim asHeaders() As String = {TL("Expiration"), TL("Strike"), TL("Bid"), TL("Ask"), TL("Last"), TL("Volume"), TL("IV"), TL("Trade"), TL("Bid"), TL("Ask"), TL("Last"), TL("Volume"), TL("IV"), TL("Trade")}
        For nIndex As Integer = 0 To asHeaders.Length - 1
            dgvChain.Columns(nIndex).HeaderText = asHeaders(nIndex)
        Next
    End Sub

    ''' <summary>
    ''' Shows the profile's chain at nRec; the contracts of the positions given (aoPositions, else
    ''' colAllPositions) show their contracts in the Trade columns.
    ''' </summary>
    Public Sub Initialize(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bHistorical As Boolean, ByVal nOffset As Integer, ByVal aoPositions() As CPositionInfo, ByVal colAllPositions As List(Of CPositionInfo))
        moDP = oDP
        mnRec = nRec
        LoadChain(If(aoPositions, If(colAllPositions Is Nothing, Nothing, colAllPositions.ToArray)))
    End Sub

    Public Sub RefreshChain(ByVal dQuoteTime As Date, ByVal colPositions As List(Of CPositionInfo), ByVal bSoftRefresh As Boolean)
        Dim nFirstRow As Integer = If(dgvChain.Rows.Count > 0, dgvChain.FirstDisplayedScrollingRowIndex, -1)
        LoadChain(If(colPositions Is Nothing, Nothing, colPositions.ToArray))
        If bSoftRefresh AndAlso nFirstRow >= 0 AndAlso nFirstRow < dgvChain.Rows.Count Then dgvChain.FirstDisplayedScrollingRowIndex = nFirstRow
    End Sub

    Private Sub LoadChain(ByVal aoPositions() As CPositionInfo)
        Dim colRows As New SortedDictionary(Of String, Object())
        mbLoading = True
        Try
            dgvChain.Rows.Clear()
            mcolContracts.Clear()
            If moDP Is Nothing OrElse moDP.OptionData Is Nothing OrElse Not moDP.OptionData.HasChain Then Exit Sub
            For Each bCall As Boolean In {True, False}
                For Each oContract As IOptionContract In moDP.OptionData.Chain(bCall)
                    Dim oOption As IOption = oContract.Contract
                    Dim sKey As String = oOption.ExpirationDate.ToString("yyyyMMdd") & "|" & oOption.StrikePrice.ToString("000000.000", Globalization.CultureInfo.InvariantCulture)
                    Dim aoRow() As Object = Nothing
                    If Not colRows.TryGetValue(sKey, aoRow) Then
                        aoRow = New Object(masColumns.Length - 1) {}
                        aoRow(0) = oOption.ExpirationDate.ToShortDateString
                        aoRow(1) = oOption.StrikePrice
                        colRows.Add(sKey, aoRow)
                    End If
                    Dim nBase As Integer = If(bCall, 2, 8)
                    aoRow(nBase) = oContract.Bid
                    aoRow(nBase + 1) = oContract.Ask
                    aoRow(nBase + 2) = oContract.Last
                    aoRow(nBase + 3) = oContract.Volume
                    aoRow(nBase + 4) = Math.Round(oContract.IV, 4)
                    aoRow(nBase + 5) = PositionContracts(aoPositions, oOption)
                    mcolContracts(sKey & If(bCall, "|C", "|P")) = oContract
                Next
            Next
            For Each aoRow As Object() In colRows.Values
                dgvChain.Rows.Add(aoRow)
            Next
        Finally
            mbLoading = False
        End Try
    End Sub

    Private Shared Function PositionContracts(ByVal aoPositions() As CPositionInfo, ByVal oOption As IOption) As Integer
        If aoPositions Is Nothing Then Return 0
        For Each oPosition As CPositionInfo In aoPositions
            If oPosition.Contract IsNot Nothing AndAlso String.Compare(oPosition.Contract.Symbol, oOption.Symbol, True) = 0 Then Return CInt(oPosition.Quantity / Math.Max(oOption.Unit, 1))
        Next
        Return 0
    End Function

    Private Function RowOf(ByVal dtExpiration As Date, ByVal fStrike As Single) As Integer
        For nRow As Integer = 0 To dgvChain.Rows.Count - 1
            If CStr(dgvChain.Rows(nRow).Cells(0).Value) = dtExpiration.ToShortDateString AndAlso CSng(dgvChain.Rows(nRow).Cells(1).Value) = fStrike Then Return nRow
        Next
        Return -1
    End Function

    ''' <summary>Sets the contracts to trade of one option (as the price grid's Trade column gives it).</summary>
    Public Sub UpdateOptionQuantity(ByVal dtExpiration As Date, ByVal fStrike As Single, ByVal bCall As Boolean, ByVal nQuantity As Integer)
        Dim nRow As Integer = RowOf(dtExpiration, fStrike)
        If nRow >= 0 Then dgvChain.Rows(nRow).Cells(If(bCall, "CallTrade", "PutTrade")).Value = nQuantity
    End Sub

    ''' <summary>Selects (and shows) the row of the expiration and strike.</summary>
    Public Sub SelectOption(ByVal dtExpiration As Date, ByVal fStrike As Single)
        Dim nRow As Integer = RowOf(dtExpiration, fStrike)
        If nRow < 0 Then Exit Sub
        dgvChain.ClearSelection()
        dgvChain.Rows(nRow).Selected = True
        dgvChain.FirstDisplayedScrollingRowIndex = nRow
    End Sub

    ''' <summary>The positions the Trade cells set up: a contract's units per contract traded, at its ask to buy or bid to sell.</summary>
    Public Function Positions() As SortedList(Of String, CPositionInfo)
        Dim colPositions As New SortedList(Of String, CPositionInfo)(StringComparer.OrdinalIgnoreCase)
        Dim fClose As Single = If(moDP IsNot Nothing AndAlso mnRec >= 0 AndAlso mnRec < moDP.NumRec, moDP.Close(mnRec), 0)
        For Each oRow As DataGridViewRow In dgvChain.Rows
            For Each bCall As Boolean In {True, False}
                Dim nTrade As Integer
                If Not Integer.TryParse(CStr(oRow.Cells(If(bCall, "CallTrade", "PutTrade")).Value), nTrade) OrElse nTrade = 0 Then Continue For
                Dim sKey As String = CDate(oRow.Cells(0).Value).ToString("yyyyMMdd") & "|" & CSng(oRow.Cells(1).Value).ToString("000000.000", Globalization.CultureInfo.InvariantCulture) & If(bCall, "|C", "|P")
                Dim oContract As IOptionContract = Nothing
                If Not mcolContracts.TryGetValue(sKey, oContract) Then Continue For
                Dim oPosition As New CPositionInfo(moDP, False)
                oPosition.Contract = oContract.Contract
                oPosition.Symbol = oContract.Contract.Symbol
                oPosition.SymbolType = enuSymbolType.Option
                oPosition.Country = moDP.Country
                oPosition.Exchange = moDP.Exchange
                oPosition.OrderClass = If(bCall, IOrder.enuOrderClass.enuCall, IOrder.enuOrderClass.enuPut)
                oPosition.Quantity = nTrade * oContract.Contract.Unit
                oPosition.Bid = oContract.Bid
                oPosition.Ask = oContract.Ask
                oPosition.Last = oContract.Last
                oPosition.Volume = oContract.Volume
                oPosition.EntryPrice = If(nTrade > 0, oContract.Ask, oContract.Bid)
                oPosition.StockPriceAtEntry = fClose
                colPositions(oContract.Contract.Symbol) = oPosition
            Next
        Next
        Return colPositions
    End Function

    Private Sub dgvChain_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvChain.CellValueChanged
        If mbLoading OrElse e.RowIndex < 0 OrElse Not masColumns(e.ColumnIndex).EndsWith("Trade") Then Exit Sub
        RaiseEvent SelectedContract(Positions())
    End Sub

End Class
