' Shows a grid of open trading positions for one position manager and keeps its prices current
' from live quotes. DisplayPositions rebuilds the table: it drops the previous rows' quote
' subscriptions, adds a row and a cached CPositionData entry per open position, subscribes each
' instrument, and appends a totals row for two or more positions. NotifyTick and
' UpdatePositionsFromChain write quotes into that cache, then UpdatePosition recomputes values in
' place, rebuilding when rows no longer match the manager. Clicks raise selection events carrying
' the labels' Tag. Initialize must run first because it creates the shared collections; Terminate
' removes the subscriptions.
Imports CallaRo
Imports PelviLix
Imports NSIndicators

''' <summary>
''' Host control for the positions grid; it receives quote callbacks through IOTDataNotify once
''' Initialize has registered it with the data manager.
''' </summary>
Public Class ctlTradePositions
    Inherits ctlBase
    Implements IOTDataNotify

#Region "Events"
    ''' <summary>
    ''' Raised with the IPosition stored in the Tag of a clicked position row.
    ''' </summary>
    Public Event OnPositionSelected(ByVal oPosition As IPosition)
    ''' <summary>
    ''' Raised when the totals row is clicked, whose labels carry the position manager instead of a
    ''' single position.
    ''' </summary>
    Public Event OnPositionManagerSelected(ByVal oPositionManager As IPositionManager)
    ''' <summary>
    ''' Raised after UpdatePositionData has rewritten a row's last, bid and ask cells; those labels
    ''' auto-size, so their widths can change.
    ''' </summary>
    Public Event OnLayoutUpdate()
#End Region

#Region "Classes"
    ''' <summary>
    ''' Per-instrument cache of the latest quotes and the display index of the row showing it. One
    ''' entry exists per key built by Key; AddPositionRow creates it and NotifyTick and
    ''' UpdatePositionsFromChain update it in place.
    ''' </summary>
    Private Class CPositionData
        ''' <summary>
        ''' After creation, Bid, Ask and Last are only overwritten by positive quote values.
        ''' </summary>
        Public Bid As Double
        ''' <summary>
        ''' The timestamps are compared with the optionable's LastUpdated in AddPositionRow; a new
        ''' instance starts at the default Date, so any later LastUpdated replaces the zero bid and
        ''' ask.
        ''' </summary>
        Public BidLastUpdated As Date
        Public Ask As Double
        Public AskLastUpdated As Date
        ''' <summary>
        ''' Last is seeded from the position's last price when the row is built.
        ''' </summary>
        Public Last As Double
        Public LastLastUpdated As Date
        Public Margin As Double
        Public AggregateQuantity As Single
        Public Symbol As String
        Public Country As String
        Public Exchange As String
        Public OptionContract As IOption
        Public SymbolType As enuSymbolType
        ''' <summary>
        ''' Zero-based display index among open positions, not the index into the manager's list; it
        ''' is the numeric suffix of this row's label names, such as lblLastPrice0.
        ''' </summary>
        Public Position As Integer

        Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPosition As Integer, ByVal fAggregateQuantity As Single, ByVal dMargin As Double, ByVal oOptionContract As IOption)
            Symbol = sSymbol
            Country = sCountry
            Exchange = sExchange
            SymbolType = nSymbolType
            Position = nPosition
            AggregateQuantity = fAggregateQuantity
            Margin = dMargin
            OptionContract = oOptionContract
        End Sub
    End Class
#End Region

    ''' <summary>
    ''' Eleven columns in this order: side, quantity, symbol, entry price, entry value, last, bid,
    ''' ask, value, gain and gain percent.
    ''' </summary>
    Private Const POSITION_COL_COUNT As Short = 11

    Private moDataManager As IDataManager
    Private moPositionManager As IPositionManager

    ''' <summary>
    ''' Quote cache keyed by Key; cleared and refilled on every full rebuild, and its entries mirror
    ''' the instruments this control has subscribed with the data manager.
    ''' </summary>
    Private mcolPositionData As Dictionary(Of String, CPositionData)
    ''' <summary>
    ''' Manager indexes of the positions that were open at the last rebuild, in display order;
    ''' UpdatePosition walks these to find each shown position again.
    ''' </summary>
    Private mlistIndexes As List(Of Integer)
    ''' <summary>
    ''' Quote callbacks refresh the table only when the current manager's AccountName matches this
    ''' name.
    ''' </summary>
    Private msAccountName As String

    Private mnTradePeriod As enuPeriodicity
    Private mnTradeCompression As Short
    ''' <summary>
    ''' Number of rows counted by the last rebuild; zero after DisplayNoPositions.
    ''' </summary>
    Private mnNumPositions As Integer


    Protected Overrides Sub TranslateForm()
        fraPositions.Text = TL("Current Positions")
    End Sub

    ''' <summary>
    ''' Handles clicks that land on the panel rather than on a label. The click's Y is turned into a
    ''' row by subtracting each row height in turn until the remainder falls inside a row; e.g.
    ''' heights 20, 18, 18 and Y = 45 give 45 - 20 = 25, then 25 - 18 = 7 &lt; 18, so row 2. Row 0
    ''' is the header and is ignored. The control in column 0 of the hit row supplies the Tag.
    ''' </summary>
    Private Sub tlpPositions_MouseDown(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            Dim oPanel As TableLayoutPanel = TryCast(sender, TableLayoutPanel)
            If oPanel IsNot Nothing Then
                Dim oControl As Control
                Dim lY As Integer = e.Y
                Dim nRowSelected As Integer = -1
                Dim anHeights() As Integer = oPanel.GetRowHeights
                Dim nRow As Integer
                For nRow = 0 To anHeights.Length - 1
                    If (lY < anHeights(nRow)) Then
                        nRowSelected = nRow
                        Exit For
                    Else
                        lY -= anHeights(nRow)
                    End If
                Next
                If nRowSelected >= 1 Then
                    oControl = oPanel.GetControlFromPosition(0, nRowSelected)
                    Dim oPositionMgr As IPositionManager = TryCast(oControl.Tag, IPositionManager)
                    ' An IPosition Tag wins over a manager Tag; position rows carry IPosition and
                    ' the totals row carries the manager.
                    Dim oPosition As IPosition = TryCast(oControl.Tag, IPosition)
                    If oPosition IsNot Nothing Then
                        RaiseEvent OnPositionSelected(oPosition)
                    ElseIf oPositionMgr IsNot Nothing Then
                        RaiseEvent OnPositionManagerSelected(oPositionMgr)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles clicks on any data label, which receives the mouse event instead of the panel
    ''' beneath it; the label's own Tag decides which selection event fires, and labels not parented
    ''' to a TableLayoutPanel are ignored.
    ''' </summary>
    Private Sub lblPositions_MouseDown(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            Dim oControl As Control
            oControl = TryCast(sender, Control)
            If oControl IsNot Nothing Then
                Dim oPanel As TableLayoutPanel = TryCast(oControl.Parent, TableLayoutPanel)
                If oPanel IsNot Nothing Then
                    Dim oPositionMgr As IPositionManager = TryCast(oControl.Tag, IPositionManager)
                    Dim oPosition As IPosition = TryCast(oControl.Tag, IPosition)
                    If oPosition IsNot Nothing Then
                        RaiseEvent OnPositionSelected(oPosition)
                    ElseIf oPositionMgr IsNot Nothing Then
                        RaiseEvent OnPositionManagerSelected(oPositionMgr)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Grows the table by one auto-sized row and advances the caller's counter through ByRef; e.g.
    ''' nRow 3 becomes 4, RowCount becomes 4 and the style at index 3 is set to AutoSize. A literal
    ''' argument such as 1 only changes a temporary, so nothing in the caller changes.
    ''' </summary>
    Private Sub AddRow(ByVal oTable As TableLayoutPanel, ByRef nRow As Integer)
        nRow += 1
        oTable.RowStyles.Add(New RowStyle)
        oTable.RowCount = nRow
        oTable.RowStyles(nRow - 1).SizeType = SizeType.AutoSize
    End Sub

#Region "Public"

    ''' <summary>
    ''' Must run before DisplayPositions, DisplayNoPositions or any notification, because it creates
    ''' the cache and index list those methods use and registers this control with the data manager.
    ''' </summary>
    Public Sub Initialize(ByVal oDataManager As IDataManager, ByVal sAccountName As String, nTradePeriod As enuPeriodicity, nTradeCompression As Short)

        mlistIndexes = New List(Of Integer)

        mcolPositionData = New Dictionary(Of String, CPositionData)
        moDataManager = oDataManager
        msAccountName = sAccountName

        mnTradePeriod = nTradePeriod
        mnTradeCompression = nTradeCompression

        '-put onto data manager so quotes will be flowing 
        moDataManager.AddNotify(Me)

    End Sub


    ''' <summary>
    ''' Unsubscribes every cached instrument and then the control itself; returns early when
    ''' Initialize never ran. The cache keeps its entries; only the index list is cleared.
    ''' </summary>
    Public Sub Terminate()
        Dim oPositionData As CPositionData

        If mcolPositionData Is Nothing Then Exit Sub
        If moDataManager Is Nothing Then Exit Sub

        ' Each cached instrument was subscribed by DisplayPositions, so each gets a matching
        ' UnNotify before the control itself is removed.
        For Each oPositionData In mcolPositionData.Values
            With oPositionData
                moDataManager.UnNotify(.Symbol, .Country, .Exchange, .SymbolType, Me)
            End With
        Next

        moDataManager.RemoveNotify(Me)

        mlistIndexes.Clear()

    End Sub

    ''' <summary>
    ''' Full rebuild of the table. The header is recreated, old subscriptions are dropped, each open
    ''' position gets a row and a cache entry, and the new instruments are subscribed once all rows
    ''' exist. Layout is suspended throughout and resumed in Finally, so a failure mid-build still
    ''' leaves layout running.
    ''' </summary>
    Public Sub DisplayPositions(ByVal oPositionMgr As IPositionManager)
        Dim nRow As Integer
        Dim oLabel As Label

        mnNumPositions = 0

        tlpPositions.SuspendLayout()
        Try
            InitPositionsTable()

            Dim oPositionData As CPositionData
            ' Unsubscribing has to happen before Clear, since the cache is the only record of what
            ' this control subscribed.
            For Each oPositionData In mcolPositionData.Values
                With oPositionData
                    moDataManager.UnNotify(.Symbol, .Country, .Exchange, .SymbolType, Me)
                End With
            Next
            mcolPositionData.Clear()
            mlistIndexes.Clear()

            ' A Nothing manager leads to the No Positions label, the same as a manager with no
            ' open positions.
            If oPositionMgr IsNot Nothing Then
                Dim oPositions As List(Of IPosition)
                oPositions = oPositionMgr.Positions
                If oPositions.Count > 0 Then
                    Dim nPosition As Integer
                    For nPosition = 0 To oPositions.Count - 1
                        With oPositions.Item(nPosition)
                            '-skip closed positions
                            If .AggregateQuantity <> 0 Then
                                ' nRow doubles as the display index passed to AddPositionRow, so
                                ' label suffixes run 0, 1, 2 over the open positions while
                                ' mlistIndexes records their manager indexes; e.g. open positions
                                ' at manager indexes 1 and 3 get suffixes 0 and 1 and list entries
                                ' 1 and 3.
                                Call AddPositionRow(oPositions.Item(nPosition), nRow)
                                mlistIndexes.Add(nPosition)
                                nRow += 1
                            End If
                        End With
                    Next
                End If
            End If

            ' Subscribing after the rows are built means the first tick for an instrument already
            ' has a cache entry and labels to update.
            For Each oPositionData In mcolPositionData.Values
                With oPositionData
                    moDataManager.Notify(.Symbol, .Country, .Exchange, .SymbolType, Me)
                End With
            Next

            ' nRow now equals the number of open positions shown.
            If nRow <= 0 Then
                '-no rows
                AddRow(tlpPositions, 1)
                ' Passing the literal 1 to AddRow makes RowCount 2, and this label, spanning every
                ' column, sits in row 1 under the header.
                oLabel = New Label
                oLabel.AutoSize = True
                oLabel.Name = "lblNoPositions"
                oLabel.Margin = New Padding(3, 0, 3, 0)
                oLabel.Dock = DockStyle.Fill
                oLabel.TextAlign = ContentAlignment.MiddleCenter
                oLabel.Text = TL("No Positions")
                tlpPositions.Controls.Add(oLabel, 0, 1)
                tlpPositions.SetColumnSpan(oLabel, tlpPositions.ColumnCount)
            Else
                ' A totals row is added only for two or more open positions. AddTotalsRow's own
                ' AddRow call advances nRow + 1 once more, so with three positions in rows 2 to 4
                ' the totals land in row 5.
                If nRow > 1 Then
                    AddTotalsRow(oPositionMgr, nRow + 1)
                End If
            End If
        Finally
            tlpPositions.ResumeLayout()
        End Try

        ' Stored after the table is built; NotifyTick and UpdatePositionsFromChain refresh against
        ' this manager.
        mnNumPositions = nRow
        moPositionManager = oPositionMgr

        ' Sizes the control to fit the auto-sized panel plus its vertical margins.
        Me.Height = tlpPositions.Top + tlpPositions.Height + tlpPositions.Margin.Top + tlpPositions.Margin.Bottom

    End Sub

    ''' <summary>
    ''' Shows the empty state without a manager. Clearing moPositionManager stops quote callbacks
    ''' from calling UpdatePosition until the next DisplayPositions. The cache is only touched once
    ''' Initialize has run, but the table is rebuilt either way.
    ''' </summary>
    Public Sub DisplayNoPositions()
        Dim oLabel As Label

        If mcolPositionData IsNot Nothing AndAlso moDataManager IsNot Nothing Then

            Dim oPositionData As CPositionData
            For Each oPositionData In mcolPositionData.Values
                With oPositionData
                    moDataManager.UnNotify(.Symbol, .Country, .Exchange, .SymbolType, Me)
                End With
            Next
            mcolPositionData.Clear()
            mlistIndexes.Clear()
            moPositionManager = Nothing
        End If


        tlpPositions.SuspendLayout()
        Try
            InitPositionsTable()
            AddRow(tlpPositions, 1)
            oLabel = New Label
            oLabel.AutoSize = True
            oLabel.Name = "lblNoPositions"
            oLabel.Margin = New Padding(3, 0, 3, 0)
            oLabel.Dock = DockStyle.Fill
            oLabel.TextAlign = ContentAlignment.MiddleCenter
            oLabel.Text = TL("No Positions")
            tlpPositions.Controls.Add(oLabel, 0, 1)
            tlpPositions.SetColumnSpan(oLabel, tlpPositions.ColumnCount)
        Finally
            tlpPositions.ResumeLayout()
        End Try

        mnNumPositions = 0

        Me.Height = tlpPositions.Top + tlpPositions.Height + tlpPositions.Margin.Top + tlpPositions.Margin.Bottom

    End Sub

    ''' <summary>
    ''' Refreshes the value and gain labels of the shown rows without rebuilding them, and falls
    ''' back to DisplayPositions whenever the rows no longer describe the manager's open positions.
    ''' Totals are summed here from the same per-row figures that are written to the rows.
    ''' </summary>
    Public Sub UpdatePosition(ByVal oPositionMgr As IPositionManager)
        ' Currency and percent symbols come from the en-US culture, whatever the thread's culture
        ' is.
        Dim oCIDX As Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo("en-US")
        ' A Nothing manager or an empty index list goes straight to a full rebuild, which shows
        ' the No Positions state when nothing is open.
        If oPositionMgr Is Nothing OrElse mlistIndexes.Count <= 0 Then
            DisplayPositions(oPositionMgr)
            Exit Sub
        End If

        Dim nIdx As Integer
        Dim oPosition As IPosition
        ' Any open position whose index was not recorded at the last rebuild has been opened
        ' since, so the table is rebuilt. Positions that have closed are caught in the next loop
        ' instead.
        For nIdx = 0 To oPositionMgr.NumPositions - 1
            oPosition = oPositionMgr.Positions.Item(nIdx)
            If oPosition.AggregateQuantity <> 0 Then
                If Not mlistIndexes.Contains(nIdx) Then
                    DisplayPositions(oPositionMgr)
                    Exit Sub
                End If
            End If
        Next

        Dim oPositionData As CPositionData
        Dim sKey As String

        Dim totalGain As Double
        Dim totalGainPercent As Double
        Dim totalEntryValue As Double
        Dim totalLastValue As Double
        Dim cost As Double

        For Each nIdx In mlistIndexes
            ' Recorded indexes beyond the manager's current list are skipped rather than forcing a
            ' rebuild.
            If nIdx >= 0 AndAlso nIdx < oPositionMgr.Positions.Count Then
                oPosition = oPositionMgr.Positions.Item(nIdx)

                ' A position whose key has no cache entry was not shown at the last rebuild, so
                ' the rows are rebuilt.
                sKey = Key(oPosition)
                If mcolPositionData.ContainsKey(sKey) Then
                    oPositionData = mcolPositionData.Item(sKey)
                    oPositionData.AggregateQuantity = oPosition.AggregateQuantity
                Else
                    DisplayPositions(oPositionMgr)
                    Exit Sub
                End If

                If oPosition.AggregateQuantity <> 0 Then

                    Dim oLabel As Label
                    Dim oLblEntryValue As Label
                    Dim oLblLastValue As Label
                    Dim oLblQuantity As Label
                    Dim oLblGain As Label
                    Dim oLblGainPercent As Label

                    ' Labels are found by name through the display index stored in the cache
                    ' entry, not the manager index in nIdx; a name that is not found yields
                    ' Nothing.
                    oLabel = DirectCast(tlpPositions.Controls.Item(String.Format("lblSymbol{0}", oPositionData.Position)), Label)
                    oLblQuantity = DirectCast(tlpPositions.Controls.Item(String.Format("lblQuantity{0}", oPositionData.Position)), Label)
                    oLblEntryValue = DirectCast(tlpPositions.Controls.Item(String.Format("lblEntryValue{0}", oPositionData.Position)), Label)
                    oLblLastValue = DirectCast(tlpPositions.Controls.Item(String.Format("lblLastValue{0}", oPositionData.Position)), Label)
                    oLblQuantity = DirectCast(tlpPositions.Controls.Item(String.Format("lblQuantity{0}", oPositionData.Position)), Label)
                    oLblGain = DirectCast(tlpPositions.Controls.Item(String.Format("lblGain{0}", oPositionData.Position)), Label)
                    oLblGainPercent = DirectCast(tlpPositions.Controls.Item(String.Format("lblGainPercent{0}", oPositionData.Position)), Label)

                    Dim gain As Double
                    Dim entryValue As Double
                    Dim lastValue As Double

                    Dim gainPercent As Double
                    Dim temp As Double
                    Dim nLastPrice As Double
                    Dim sSymbol As String

                    '-position has not been closed
                    If oLabel IsNot Nothing Then
                        ' Quantity is refreshed before the symbol check below, even on a pass that
                        ' then rebuilds.
                        oLblQuantity.Text = oPosition.AggregateQuantity.ToString

                        ' The expected label text is rebuilt the way AddPositionRow wrote it, with
                        ' option symbols going through the short contract description. In test
                        ' mode non-option rows read SYM, so the comparison below matches only a
                        ' symbol equal to that text ignoring case.
                        If oPosition.SymbolType = enuSymbolType.cOption Then
                            sSymbol = modOptionsUtils.OptionContractDescriptionShort(oPosition.Symbol, False, False)
                        Else
                            sSymbol = oPosition.Symbol
                        End If
                        '-position has not been closed
                        If (StrComp(sSymbol, oLabel.Text, CompareMethod.Text) = 0) Then
                            ' Reached only when the row at this display index still shows the same
                            ' instrument. Gain is CurrentPL rounded to cents, and the totals add
                            ' these rounded values.
                            gain = Math.Round(oPosition.CurrentPL, 2)
                            totalGain = totalGain + gain

                            '-update for realtime
                            If oPositionData Is Nothing Then
                                nLastPrice = oPosition.LastPrice
                            Else
                                ' Last comes from the quote cache, so live ticks feed the value
                                ' column.
                                nLastPrice = oPositionData.Last
                            End If

                            If oPosition.OptionContract Is Nothing Then
                                ' Futures, forex and currency rows show margin times quantity in
                                ' both the entry and value columns, so the two are equal; e.g.
                                ' margin 2000 and quantity -3 give -6000 in both.
                                If oPosition.SymbolType = enuSymbolType.cFutures OrElse
                                    oPosition.SymbolType = enuSymbolType.cForex OrElse
                                    oPosition.SymbolType = enuSymbolType.cCurrency Then
                                    entryValue = Math.Round(oPosition.Margin * oPosition.AggregateQuantity, 2)
                                    lastValue = Math.Round(oPosition.Margin * oPosition.AggregateQuantity, 2)
                                Else
                                    ' Other non-option rows use average entry price and cached
                                    ' last price per unit; e.g. entry 50, last 52 and quantity 10
                                    ' give 500 and 520.
                                    entryValue = Math.Round(CTradeStats.AvgEntryPrice(oPosition) * oPosition.AggregateQuantity, 2)
                                    lastValue = Math.Round((nLastPrice * oPosition.AggregateQuantity), 2)
                                End If
                            Else
                                ' Option values scale by the contract's Unit. A long position is
                                ' valued at the bid and a short one at the ask, falling back to
                                ' the last price when that quote is not positive; e.g. quantity 2,
                                ' Unit 100 and bid 1.25 give 250, and quantity -2 with ask 1.30
                                ' gives -260.
                                entryValue = Math.Round(CTradeStats.AvgEntryPrice(oPosition) * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)
                                If oPosition.AggregateQuantity > 0 Then
                                    If oPositionData.Bid > 0 Then
                                        lastValue = Math.Round(oPositionData.Bid * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)
                                    Else
                                        lastValue = Math.Round(oPositionData.Last * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)
                                    End If
                                Else
                                    If oPositionData.Ask > 0 Then
                                        lastValue = Math.Round(oPositionData.Ask * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)
                                    Else
                                        lastValue = Math.Round(oPositionData.Last * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)
                                    End If
                                End If
                            End If

                            totalEntryValue = totalEntryValue + entryValue
                            totalLastValue = totalLastValue + lastValue

                            oLblEntryValue.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(entryValue))
                            oLblLastValue.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(lastValue))

                            oLblGain.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(gain))

                            ' temp is the base for the percent: average entry price times Unit for
                            ' options, the margin for futures, forex and currency, and average
                            ' entry price times absolute quantity for other symbols.
                            If oPosition.OptionContract IsNot Nothing Then
                                temp = (CTradeStats.AvgEntryPrice(oPosition) * oPosition.OptionContract.Unit)
                            Else
                                If oPosition.SymbolType = enuSymbolType.cFutures OrElse
                                    oPosition.SymbolType = enuSymbolType.cForex OrElse
                                    oPosition.SymbolType = enuSymbolType.cCurrency Then
                                    temp = oPosition.Margin
                                Else
                                    temp = CTradeStats.AvgEntryPrice(oPosition) * Math.Abs(oPosition.AggregateQuantity)
                                End If
                            End If

                            ' Options and the margin-based kinds are divided again by absolute
                            ' quantity, which gives the same per-row percent as AddPositionRow;
                            ' e.g. a stock entered at 50, quantity 10, CurrentPL 25 gives 25 / 500
                            ' * 100 = 5%, and an option entered at 2, Unit 100, quantity 2,
                            ' CurrentPL 40 gives 40 / 200 * 100 / 2 = 10%. A zero base gives
                            ' Infinity or NaN, not an exception.
                            gainPercent = oPosition.CurrentPL / temp * 100
                            If oPosition.OptionContract IsNot Nothing OrElse
                                oPosition.SymbolType = enuSymbolType.cFutures OrElse
                                oPosition.SymbolType = enuSymbolType.cForex OrElse
                                oPosition.SymbolType = enuSymbolType.cCurrency Then
                                gainPercent = gainPercent / Math.Abs(oPosition.AggregateQuantity)
                            End If
                            ' cost sums each row's temp as computed above, so the total percent is
                            ' the rounded gain sum over these bases; e.g. gains 25 and 40 with
                            ' bases 500 and 200 give 65 / 700 * 100, about 9.29%.
                            cost = cost + temp
                            oLblGainPercent.Text = String.Format("{0}{1}", CUtility.FormatPrice(Math.Round(gainPercent, 2)), oCIDX.NumberFormat.PercentSymbol)
                        Else
                            '-more rows
                            DisplayPositions(oPositionMgr)
                            Exit Sub
                        End If
                    Else
                        ' No symbol label exists under this display index, so the rows are
                        ' rebuilt.
                        DisplayPositions(oPositionMgr)
                        Exit Sub
                    End If
                Else
                    ' A shown position whose quantity is now zero has closed, so the table is
                    ' rebuilt without it.
                    DisplayPositions(oPositionMgr)
                    Exit Sub
                End If
            End If
        Next

        ' A zero cost, including when no row was processed, shows 0% instead of dividing by zero.
        If cost = 0 Then
            totalGainPercent = 0
        Else
            totalGainPercent = (totalGain / cost) * 100
        End If

        Dim oLblTotalEntryValue As Label
        Dim oLblTotalLastValue As Label
        Dim oLblTotalGain As Label
        Dim oLblTotalGainPercent As Label

        ' The totals labels exist only when the last rebuild added a totals row, that is, with two
        ' or more open positions; without lblTotalGain the totals are computed but not shown.
        oLblTotalEntryValue = DirectCast(tlpPositions.Controls.Item("lblTotalEntryValue"), Label)
        oLblTotalLastValue = DirectCast(tlpPositions.Controls.Item("lblTotalLastValue"), Label)
        oLblTotalGain = DirectCast(tlpPositions.Controls.Item("lblTotalGain"), Label)
        oLblTotalGainPercent = DirectCast(tlpPositions.Controls.Item("lblTotalGainPercent"), Label)

        If oLblTotalGain IsNot Nothing Then
            totalEntryValue = Math.Round(totalEntryValue, 2)
            totalLastValue = Math.Round(totalLastValue, 2)
            totalGain = Math.Round(totalGain, 2)
            totalGainPercent = Math.Round(totalGainPercent, 2)
            oLblTotalEntryValue.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(totalEntryValue))
            oLblTotalLastValue.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(totalLastValue))
            oLblTotalGain.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(totalGain))
            oLblTotalGainPercent.Text = String.Format("{0}{1}", CUtility.FormatPrice(totalGainPercent), oCIDX.NumberFormat.PercentSymbol)
        End If

        ' Remembered so the next quote callback refreshes against this manager.
        moPositionManager = oPositionMgr

    End Sub

    ''' <summary>
    ''' Count of open positions shown at the last rebuild, or zero for the empty state.
    ''' </summary>
    Public ReadOnly Property NumPositions As Integer
        Get
            Return mnNumPositions
        End Get
    End Property

#End Region

#Region "Private"

    ''' <summary>
    ''' Clears the table and rebuilds the header row. The header labels are created before
    ''' CleanupPositionsTable runs, so only the old controls are disposed. Cleanup detaches the
    ''' panel's MouseDown handler and the end of this method attaches it again, so each rebuild
    ''' leaves one attachment.
    ''' </summary>
    Private Sub InitPositionsTable()
        Dim oLabel4 As Label
        Dim oLabel5 As Label
        Dim oLabel6 As Label
        Dim oLabel7 As Label
        Dim oLabel8 As Label
        Dim oLabel9 As Label
        Dim oLabel10 As Label
        Dim oLabel11 As Label
        Dim oLabel12 As Label
        Dim oLabel13 As Label
        Dim oLabel14 As Label

        '-Set up Header Row
        oLabel4 = New Label
        oLabel5 = New Label
        oLabel6 = New Label
        oLabel7 = New Label
        oLabel8 = New Label
        oLabel9 = New Label
        oLabel10 = New Label
        oLabel11 = New Label
        oLabel12 = New Label
        oLabel13 = New Label
        oLabel14 = New Label

        CleanupPositionsTable()

        ' RowCount 1 leaves room for the header only; AddRow grows it for later rows.
        tlpPositions.RowCount = 1
        tlpPositions.ColumnCount = POSITION_COL_COUNT

        Dim nRow As Integer
        Dim nCol As Integer

        For nRow = 0 To tlpPositions.RowCount - 1
            tlpPositions.RowStyles.Add(New RowStyle())
            tlpPositions.RowStyles(nRow).SizeType = SizeType.AutoSize
        Next
        ' Each of the eleven columns sizes to its widest cell.
        For nCol = 0 To tlpPositions.ColumnCount - 1
            tlpPositions.ColumnStyles.Add(New ColumnStyle())
            tlpPositions.ColumnStyles(nCol).SizeType = SizeType.AutoSize
        Next

        oLabel4.Name = "lblHeaderPosition"
        oLabel5.Name = "lblHeaderQuantity"
        oLabel6.Name = "lblHeaderSymbol"
        oLabel7.Name = "lblHeaderEntryPrice"
        oLabel8.Name = "lblHeaderEntryValue"
        oLabel9.Name = "lblHeaderLastPrice"
        oLabel10.Name = "lblHeaderLastValue"
        oLabel11.Name = "lblHeaderBid"
        oLabel12.Name = "lblHeaderAsk"
        oLabel13.Name = "lblHeaderGainLoss"
        oLabel14.Name = "lblHeaderGainLossPercent"

        oLabel4.AutoSize = True
        oLabel5.AutoSize = True
        oLabel6.AutoSize = True
        oLabel7.AutoSize = True
        oLabel8.AutoSize = True
        oLabel9.AutoSize = True
        oLabel10.AutoSize = True
        oLabel11.AutoSize = True
        oLabel12.AutoSize = True
        oLabel13.AutoSize = True
        oLabel14.AutoSize = True

        oLabel4.Margin = New Padding(3, 1, 3, 1)
        oLabel5.Margin = New Padding(3, 1, 3, 1)
        oLabel6.Margin = New Padding(3, 1, 3, 1)
        oLabel7.Margin = New Padding(3, 1, 3, 1)
        oLabel8.Margin = New Padding(3, 1, 3, 1)
        oLabel9.Margin = New Padding(3, 1, 3, 1)
        oLabel10.Margin = New Padding(3, 1, 3, 1)
        oLabel11.Margin = New Padding(3, 1, 3, 1)
        oLabel12.Margin = New Padding(3, 1, 3, 1)
        oLabel13.Margin = New Padding(3, 1, 3, 1)
        oLabel14.Margin = New Padding(3, 1, 3, 1)

        oLabel4.TextAlign = ContentAlignment.MiddleLeft
        oLabel5.TextAlign = ContentAlignment.MiddleRight
        oLabel6.TextAlign = ContentAlignment.MiddleLeft
        oLabel7.TextAlign = ContentAlignment.MiddleRight
        oLabel8.TextAlign = ContentAlignment.MiddleRight
        oLabel9.TextAlign = ContentAlignment.MiddleRight
        oLabel10.TextAlign = ContentAlignment.MiddleRight
        oLabel11.TextAlign = ContentAlignment.MiddleRight
        oLabel12.TextAlign = ContentAlignment.MiddleRight
        oLabel13.TextAlign = ContentAlignment.MiddleRight
        oLabel14.TextAlign = ContentAlignment.MiddleRight

        oLabel4.Dock = DockStyle.Fill
        oLabel5.Dock = DockStyle.Fill
        oLabel6.Dock = DockStyle.Fill
        oLabel7.Dock = DockStyle.Fill
        oLabel8.Dock = DockStyle.Fill
        oLabel9.Dock = DockStyle.Fill
        oLabel10.Dock = DockStyle.Fill
        oLabel11.Dock = DockStyle.Fill
        oLabel12.Dock = DockStyle.Fill
        oLabel13.Dock = DockStyle.Fill
        oLabel14.Dock = DockStyle.Fill

        oLabel4.Text = TL("Position")
        oLabel5.Text = TL("Quantity")
        oLabel6.Text = TL("Symbol")
        oLabel7.Text = TL("Entry Price")
        oLabel8.Text = TL("Entry Value")
        oLabel9.Text = TL("Last")
        oLabel10.Text = TL("Value")
        oLabel11.Text = TL("Bid")
        oLabel12.Text = TL("Ask")
        oLabel13.Text = TL("Gain\Loss")
        oLabel14.Text = TL("Gain\Loss %")
        ' The value header, oLabel10, goes to column 8 after bid and ask, the same column the data
        ' rows use for their value label.
        tlpPositions.Controls.Add(oLabel4, 0, 0)
        tlpPositions.Controls.Add(oLabel5, 1, 0)
        tlpPositions.Controls.Add(oLabel6, 2, 0)
        tlpPositions.Controls.Add(oLabel7, 3, 0)
        tlpPositions.Controls.Add(oLabel8, 4, 0)
        tlpPositions.Controls.Add(oLabel9, 5, 0)
        tlpPositions.Controls.Add(oLabel11, 6, 0)
        tlpPositions.Controls.Add(oLabel12, 7, 0)
        tlpPositions.Controls.Add(oLabel10, 8, 0)
        tlpPositions.Controls.Add(oLabel13, 9, 0)
        tlpPositions.Controls.Add(oLabel14, 10, 0)

        AddHandler tlpPositions.MouseDown, AddressOf tlpPositions_MouseDown
        tlpPositions.Cursor = Cursors.Hand
        tlpPositions.AutoSize = True
    End Sub

    ''' <summary>
    ''' Removes and disposes every control in the table. The controls are copied to an array first
    ''' because Controls.Clear detaches them and the dispose loop must not walk a collection that is
    ''' changing. Label MouseDown handlers are detached beforehand, and row styles and RowCount are
    ''' reset so AddRow starts counting from scratch.
    ''' </summary>
    Private Sub CleanupPositionsTable()
        Dim oControl As Control
        Dim aoControls(tlpPositions.Controls.Count - 1) As Control
        tlpPositions.Controls.CopyTo(aoControls, 0)
        For Each oControl In tlpPositions.Controls
            If TypeOf (oControl) Is Label Then
                RemoveHandler oControl.MouseDown, AddressOf lblPositions_MouseDown
            End If
        Next

        RemoveHandler tlpPositions.MouseDown, AddressOf tlpPositions_MouseDown

        tlpPositions.RowStyles.Clear()
        tlpPositions.Controls.Clear()
        For Each oControl In aoControls
            oControl.Dispose()
        Next
        tlpPositions.RowCount = 0
    End Sub

    ''' <summary>
    ''' Builds one data row and its cache entry. nPosition is the display index; the row lands at
    ''' nPosition + 2 because AddRow advances the local nRow once more, so display index 0 goes to
    ''' row 2. Every label carries the position in Tag and the click handler, so clicking any cell
    ''' selects the position.
    ''' </summary>
    Private Sub AddPositionRow(oPosition As IPosition, nPosition As Integer)
        Dim oCIDX As Globalization.CultureInfo
        oCIDX = Globalization.CultureInfo.GetCultureInfo("en-US")

        Dim oLabel As Label
        Dim oLabel1 As Label
        Dim oLabel2 As Label
        Dim oLabel3 As Label
        Dim oLabel4 As Label
        Dim oLabel5 As Label
        Dim oLabel6 As Label
        Dim oLabel7 As Label
        Dim oLabel8 As Label
        Dim oLabel9 As Label
        Dim oLabel10 As Label
        Dim oOptionable As IOptionable
        Dim oOptionContract As IOptionContract

        Dim nRow As Integer
        Dim dMargin As Double
        Dim dGainLoss As Double

        '-Add Position Row
        oLabel = New Label
        oLabel1 = New Label
        oLabel2 = New Label
        oLabel3 = New Label
        oLabel4 = New Label
        oLabel5 = New Label
        oLabel6 = New Label
        oLabel7 = New Label
        oLabel8 = New Label
        oLabel9 = New Label
        oLabel10 = New Label

        Dim oPositionData As CPositionData
        With oPosition
            ' The entry copies the position's identity, quantity and margin; bid and ask start at
            ' zero and the timestamps at the default Date.
            oPositionData = New CPositionData(.Symbol, .Country, .Exchange, .SymbolType, nPosition, .AggregateQuantity, .Margin, .OptionContract)
        End With

        Dim bIsPut As Boolean
        Dim sUnderlying As String
        Dim dtExpiration As Date
        Dim fStrikePrice As Single
        Dim sOptionSymbol As String

        nRow = nPosition + 1

        AddRow(tlpPositions, nRow)

        oLabel.Name = String.Format("lblPosition{0}", nPosition)
        oLabel1.Name = String.Format("lblQuantity{0}", nPosition)
        oLabel2.Name = String.Format("lblSymbol{0}", nPosition)
        oLabel3.Name = String.Format("lblEntry{0}", nPosition)
        oLabel4.Name = String.Format("lblEntryValue{0}", nPosition)
        oLabel5.Name = String.Format("lblLastPrice{0}", nPosition)
        oLabel6.Name = String.Format("lblLastValue{0}", nPosition)
        oLabel7.Name = String.Format("lblBid{0}", nPosition)
        oLabel8.Name = String.Format("lblAsk{0}", nPosition)
        oLabel9.Name = String.Format("lblGain{0}", nPosition)
        oLabel10.Name = String.Format("lblGainPercent{0}", nPosition)
        oLabel.Cursor = Cursors.Hand
        oLabel1.Cursor = Cursors.Hand
        oLabel2.Cursor = Cursors.Hand
        oLabel3.Cursor = Cursors.Hand
        oLabel4.Cursor = Cursors.Hand
        oLabel5.Cursor = Cursors.Hand
        oLabel6.Cursor = Cursors.Hand
        oLabel7.Cursor = Cursors.Hand
        oLabel8.Cursor = Cursors.Hand
        oLabel9.Cursor = Cursors.Hand
        oLabel10.Cursor = Cursors.Hand

        oLabel.AutoSize = True
        oLabel1.AutoSize = True
        oLabel2.AutoSize = True
        oLabel3.AutoSize = True
        oLabel4.AutoSize = True
        oLabel5.AutoSize = True
        oLabel6.AutoSize = True
        oLabel7.AutoSize = True
        oLabel8.AutoSize = True
        oLabel9.AutoSize = True
        oLabel10.AutoSize = True

        oLabel.Margin = New Padding(3, 1, 3, 1)
        oLabel1.Margin = New Padding(3, 1, 3, 1)
        oLabel2.Margin = New Padding(3, 1, 3, 1)
        oLabel3.Margin = New Padding(3, 1, 3, 1)
        oLabel4.Margin = New Padding(3, 1, 3, 1)
        oLabel5.Margin = New Padding(3, 1, 3, 1)
        oLabel6.Margin = New Padding(3, 1, 3, 1)
        oLabel7.Margin = New Padding(3, 1, 3, 1)
        oLabel8.Margin = New Padding(3, 1, 3, 1)
        oLabel9.Margin = New Padding(3, 1, 3, 1)
        oLabel10.Margin = New Padding(3, 1, 3, 1)

        oLabel.TextAlign = ContentAlignment.MiddleLeft
        oLabel1.TextAlign = ContentAlignment.MiddleRight
        oLabel2.TextAlign = ContentAlignment.MiddleLeft
        oLabel3.TextAlign = ContentAlignment.MiddleRight
        oLabel4.TextAlign = ContentAlignment.MiddleRight
        oLabel5.TextAlign = ContentAlignment.MiddleRight
        oLabel6.TextAlign = ContentAlignment.MiddleRight
        oLabel7.TextAlign = ContentAlignment.MiddleRight
        oLabel8.TextAlign = ContentAlignment.MiddleRight
        oLabel9.TextAlign = ContentAlignment.MiddleRight
        oLabel10.TextAlign = ContentAlignment.MiddleRight

        oLabel.Dock = DockStyle.Fill
        oLabel1.Dock = DockStyle.Fill
        oLabel2.Dock = DockStyle.Fill
        oLabel3.Dock = DockStyle.Fill
        oLabel4.Dock = DockStyle.Fill
        oLabel5.Dock = DockStyle.Fill
        oLabel6.Dock = DockStyle.Fill
        oLabel7.Dock = DockStyle.Fill
        oLabel8.Dock = DockStyle.Fill
        oLabel9.Dock = DockStyle.Fill
        oLabel10.Dock = DockStyle.Fill

        oLabel.Tag = oPosition
        oLabel1.Tag = oPosition
        oLabel2.Tag = oPosition
        oLabel3.Tag = oPosition
        oLabel4.Tag = oPosition
        oLabel5.Tag = oPosition
        oLabel6.Tag = oPosition
        oLabel7.Tag = oPosition
        oLabel8.Tag = oPosition
        oLabel9.Tag = oPosition
        oLabel10.Tag = oPosition

        AddHandler oLabel.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel1.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel2.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel3.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel4.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel5.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel6.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel7.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel8.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel9.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel10.MouseDown, AddressOf lblPositions_MouseDown

        ' The side comes from the sign of the quantity; DisplayPositions passes only positions
        ' with a nonzero quantity.
        If oPosition.AggregateQuantity > 0 Then
            oLabel.Text = TL("Long")
        Else
            oLabel.Text = TL("Short")
        End If

        oLabel1.Text = oPosition.AggregateQuantity.ToString

        If oPosition.SymbolType = enuSymbolType.cOption Then
            oLabel2.Text = modOptionsUtils.OptionContractDescriptionShort(oPosition.Symbol, False, False)
        Else
            ' In test mode non-option symbols are replaced by the fixed text SYM, which
            ' UpdatePosition later compares against.
            If goGlobals.Mode = enuMode.cTest Then
                oLabel2.Text = "SYM"
            Else
                oLabel2.Text = oPosition.Symbol
            End If
        End If

        ' The cache's Last starts from the position's last price passed through RoundPrice with
        ' step 0.00001, and that same value fills the last-price cell.
        oPositionData.Last = COrderUtils.RoundPrice(oPosition.LastPrice, 0.00001)
        oLabel3.Text = CUtility.FormatPrice(CTradeStats.AvgEntryPrice(oPosition))
        oLabel5.Text = CUtility.FormatPrice(oPositionData.Last)

        ' For option positions the stored contract symbol is parsed and rebuilt with
        ' BuildOptionSymbolOSI to look the contract up in its underlying's optionable. Bid and
        ' ask, rounded to 2 places, are copied only when the optionable is newer than the cached
        ' timestamps. If parsing fails or no optionable is returned, the contract stays Nothing
        ' and bid and ask stay zero.
        If oPosition.OptionContract IsNot Nothing Then
            If modOptionsUtils.ParseOptionSymbol(oPosition.OptionContract.Symbol, bIsPut, sUnderlying, dtExpiration, fStrikePrice) Then
                oOptionable = CType(goGlobals.goOptionsDataManager.LoadOptionable(oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType), IOptionable)
                If oOptionable IsNot Nothing Then
                    sOptionSymbol = modOptionsUtils.BuildOptionSymbolOSI(bIsPut, sUnderlying, dtExpiration, fStrikePrice)
                    oOptionContract = oOptionable.GetOptionContract(sOptionSymbol)
                End If
            End If

            If oOptionContract IsNot Nothing Then
                If oOptionable.LastUpdated > oPositionData.BidLastUpdated Then
                    oPositionData.Bid = Math.Round(CDbl(oOptionContract.Bid), 2)
                    oPositionData.BidLastUpdated = oOptionable.LastUpdated
                End If
                If oOptionable.LastUpdated > oPositionData.AskLastUpdated Then
                    oPositionData.Ask = Math.Round(CDbl(oOptionContract.Ask), 2)
                    oPositionData.AskLastUpdated = oOptionable.LastUpdated
                End If
            End If
        End If


        ' Non-option rows show zero bid and ask here until a quote arrives; UpdatePositionData
        ' then shows - for any value still not positive.
        oLabel7.Text = CUtility.FormatPrice(oPositionData.Bid)
        oLabel8.Text = CUtility.FormatPrice(oPositionData.Ask)

        ' Entry value and value follow the same rules as UpdatePosition, so a later refresh
        ' changes them only when quotes move.
        If oPosition.OptionContract Is Nothing Then
            If oPosition.SymbolType = enuSymbolType.cFutures OrElse
                oPosition.SymbolType = enuSymbolType.cForex OrElse
                oPosition.SymbolType = enuSymbolType.cCurrency Then
                oLabel4.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(oPosition.Margin * oPosition.AggregateQuantity, 2)))
                oLabel6.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(oPosition.Margin * oPosition.AggregateQuantity, 2)))
            Else
                oLabel4.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(CTradeStats.AvgEntryPrice(oPosition) * oPosition.AggregateQuantity, 2)))
                oLabel6.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(oPositionData.Last * (oPosition.AggregateQuantity), 2)))
            End If
        Else
            oLabel4.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(CTradeStats.AvgEntryPrice(oPosition) * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)))
            If oPosition.AggregateQuantity > 0 Then
                If oPositionData.Bid > 0 Then
                    oLabel6.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(oPositionData.Bid * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)))
                Else
                    oLabel6.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(oPositionData.Last * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)))
                End If
            Else
                If oPositionData.Ask > 0 Then
                    oLabel6.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(oPositionData.Ask * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)))
                Else
                    oLabel6.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(oPositionData.Last * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)))
                End If
            End If
        End If

        oLabel9.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(oPosition.CurrentPL, 2)))

        ' dMargin is the per-unit base: entry price times Unit per option contract, the margin for
        ' futures, forex and currency, and the average entry price otherwise.
        If oPosition.OptionContract IsNot Nothing Then
            dMargin = (CTradeStats.AvgEntryPrice(oPosition) * oPosition.OptionContract.Unit)
        Else
            If oPosition.SymbolType = enuSymbolType.cFutures OrElse
                oPosition.SymbolType = enuSymbolType.cForex OrElse
                oPosition.SymbolType = enuSymbolType.cCurrency Then
                dMargin = oPosition.Margin
            Else
                dMargin = CTradeStats.AvgEntryPrice(oPosition)
            End If
        End If

        ' Gain per unit of quantity over that base; e.g. CurrentPL 25 on 10 shares entered at 50
        ' gives 2.5 / 50 * 100 = 5%. A zero base yields Infinity or NaN rather than an exception.
        dGainLoss = oPosition.CurrentPL / Math.Abs(oPosition.AggregateQuantity)
        dGainLoss = dGainLoss / dMargin * 100

        oLabel10.Text = String.Format("{0}{1}", CUtility.FormatPrice(Math.Round(dGainLoss, 2)), oCIDX.NumberFormat.PercentSymbol)

        ' Column order matches the header: bid and ask, oLabel7 and oLabel8, sit in columns 6 and
        ' 7, and value, oLabel6, in column 8.
        tlpPositions.Controls.Add(oLabel, 0, nRow)
        tlpPositions.Controls.Add(oLabel1, 1, nRow)
        tlpPositions.Controls.Add(oLabel2, 2, nRow)
        tlpPositions.Controls.Add(oLabel3, 3, nRow)
        tlpPositions.Controls.Add(oLabel4, 4, nRow)
        tlpPositions.Controls.Add(oLabel5, 5, nRow)
        tlpPositions.Controls.Add(oLabel7, 6, nRow)
        tlpPositions.Controls.Add(oLabel8, 7, nRow)
        tlpPositions.Controls.Add(oLabel6, 8, nRow)
        tlpPositions.Controls.Add(oLabel9, 9, nRow)
        tlpPositions.Controls.Add(oLabel10, 10, nRow)

        ' Dictionary.Add throws if two open positions share symbol, country, exchange and type,
        ' because they map to the same key.
        mcolPositionData.Add(Key(oPosition), oPositionData)

    End Sub

    ''' <summary>
    ''' Builds the totals row from every open position in the manager. Its sums use EntryPrice, and
    ''' for non-option rows the manager's LastPrice and entry price times quantity, rather than the
    ''' average entry price, margin figures and cached quotes the rows use. The first UpdatePosition
    ''' rewrites these labels from the row figures.
    ''' </summary>
    Private Sub AddTotalsRow(oPositionManager As IPositionManager, nRow As Integer)
        Dim oCIDX As Globalization.CultureInfo
        oCIDX = Globalization.CultureInfo.GetCultureInfo("en-US")

        Dim oLabel As Label
        Dim oLabel1 As Label
        Dim oLabel2 As Label
        Dim oLabel3 As Label
        Dim oLabel4 As Label

        Dim oPosition As IPosition
        Dim nIdx As Integer
        Dim dTotalEntryValue As Double
        Dim dTotalLastValue As Double
        Dim dPerc As Double
        Dim dGain As Double
        Dim dCost As Double
        Dim dTemp As Double
        Dim oPositionData As CPositionData
        Dim sKey As String

        AddRow(tlpPositions, nRow)

        oLabel = New Label
        oLabel1 = New Label
        oLabel2 = New Label
        oLabel3 = New Label
        oLabel4 = New Label

        oLabel.Name = "lblTotal"
        oLabel1.Name = "lblTotalEntryValue"
        oLabel2.Name = "lblTotalLastValue"
        oLabel3.Name = "lblTotalGain"
        oLabel4.Name = "lblTotalGainPercent"
        oLabel.Cursor = Cursors.Hand
        oLabel1.Cursor = Cursors.Hand
        oLabel2.Cursor = Cursors.Hand
        oLabel3.Cursor = Cursors.Hand
        oLabel4.Cursor = Cursors.Hand

        oLabel.AutoSize = True
        oLabel1.AutoSize = True
        oLabel2.AutoSize = True
        oLabel3.AutoSize = True
        oLabel4.AutoSize = True

        oLabel.Margin = New Padding(3, 1, 3, 1)
        oLabel1.Margin = New Padding(3, 1, 3, 1)
        oLabel2.Margin = New Padding(3, 1, 3, 1)
        oLabel3.Margin = New Padding(3, 1, 3, 1)
        oLabel4.Margin = New Padding(3, 1, 3, 1)

        oLabel.TextAlign = ContentAlignment.MiddleLeft
        oLabel1.TextAlign = ContentAlignment.MiddleRight
        oLabel2.TextAlign = ContentAlignment.MiddleRight
        oLabel3.TextAlign = ContentAlignment.MiddleRight
        oLabel4.TextAlign = ContentAlignment.MiddleRight

        oLabel.Dock = DockStyle.Fill
        oLabel1.Dock = DockStyle.Fill
        oLabel2.Dock = DockStyle.Fill
        oLabel3.Dock = DockStyle.Fill
        oLabel4.Dock = DockStyle.Fill

        ' Totals labels carry the manager, so clicking one raises OnPositionManagerSelected.
        oLabel.Tag = oPositionManager
        oLabel1.Tag = oPositionManager
        oLabel2.Tag = oPositionManager
        oLabel3.Tag = oPositionManager
        oLabel4.Tag = oPositionManager

        AddHandler oLabel.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel1.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel2.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel3.MouseDown, AddressOf lblPositions_MouseDown
        AddHandler oLabel4.MouseDown, AddressOf lblPositions_MouseDown

        For nIdx = 0 To oPositionManager.NumPositions - 1
            oPosition = oPositionManager.Positions.Item(nIdx)
            If oPosition.AggregateQuantity <> 0 Then
                If oPosition.OptionContract Is Nothing Then
                    dTotalEntryValue = dTotalEntryValue + Math.Round(oPosition.EntryPrice * oPosition.AggregateQuantity, 2)
                    dTotalLastValue = dTotalLastValue + Math.Round((oPosition.LastPrice * oPosition.AggregateQuantity), 2)
                Else
                    ' Option rows read bid and ask from the cache entry that AddPositionRow
                    ' created in the same rebuild; the indexer throws if that key is absent.
                    sKey = Key(oPosition)
                    oPositionData = mcolPositionData(sKey)
                    dTotalEntryValue = dTotalEntryValue + Math.Round(oPosition.EntryPrice * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)
                    If oPosition.AggregateQuantity > 0 Then
                        If oPositionData.Bid > 0 Then
                            dTotalLastValue = dTotalLastValue + Math.Round(oPositionData.Bid * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)
                        Else
                            dTotalLastValue = dTotalLastValue + Math.Round(oPositionData.Last * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)
                        End If
                    Else
                        If oPositionData.Ask > 0 Then
                            dTotalLastValue = dTotalLastValue + Math.Round(oPositionData.Ask * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)
                        Else
                            dTotalLastValue = dTotalLastValue + Math.Round(oPositionData.Last * (oPosition.AggregateQuantity * oPosition.OptionContract.Unit), 2)
                        End If
                    End If
                End If
                ' Gain sums unrounded CurrentPL, and cost adds a base of the same kind as
                ' UpdatePosition's but built from EntryPrice.
                dGain = dGain + oPosition.CurrentPL
                If oPosition.OptionContract IsNot Nothing Then
                    dTemp = oPosition.EntryPrice * oPosition.OptionContract.Unit
                Else
                    If oPosition.SymbolType = enuSymbolType.cFutures OrElse
                        oPosition.SymbolType = enuSymbolType.cForex OrElse
                        oPosition.SymbolType = enuSymbolType.cCurrency Then
                        dTemp = oPosition.Margin
                    Else
                        dTemp = oPosition.EntryPrice * Math.Abs(oPosition.AggregateQuantity)
                    End If
                End If
                dCost = dCost + dTemp
            End If
        Next

        ' A zero cost shows 0% instead of dividing by zero.
        If dCost = 0 Then
            dPerc = 0
        Else
            dPerc = (dGain / dCost) * 100
        End If

        oLabel.Text = TL("Totals")
        oLabel1.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(dTotalEntryValue, 2)))
        oLabel2.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(dTotalLastValue, 2)))
        oLabel3.Text = String.Format("{0}{1}", oCIDX.NumberFormat.CurrencySymbol, CUtility.FormatPrice(Math.Round(dGain, 2)))
        oLabel4.Text = String.Format("{0}{1}", CUtility.FormatPrice(Math.Round(dPerc, 2)), oCIDX.NumberFormat.PercentSymbol)

        ' Only columns 0, 4, 8, 9 and 10 get labels: the caption and the entry value, value, gain
        ' and percent totals.
        tlpPositions.Controls.Add(oLabel, 0, nRow)
        tlpPositions.Controls.Add(oLabel1, 4, nRow)
        tlpPositions.Controls.Add(oLabel2, 8, nRow)
        tlpPositions.Controls.Add(oLabel3, 9, nRow)
        tlpPositions.Controls.Add(oLabel4, 10, nRow)
    End Sub


    ''' <summary>
    ''' Writes the cached last, bid and ask into the row's price cells, showing - for any value that
    ''' is not positive; e.g. a bid of 0 before the first quote shows -. When the row's last-price
    ''' label is not found, nothing is written and no layout event is raised.
    ''' </summary>
    Private Sub UpdatePositionData(ByVal oPositionData As CPositionData)
        Dim oCIDX As Globalization.CultureInfo
        oCIDX = Globalization.CultureInfo.GetCultureInfo("en-US")

        Dim oLabelLast As Label
        Dim oLabelBid As Label
        Dim oLabelAsk As Label

        oLabelLast = DirectCast(tlpPositions.Controls.Item(String.Format("lblLastPrice{0}", oPositionData.Position)), Label)
        oLabelBid = DirectCast(tlpPositions.Controls.Item(String.Format("lblBid{0}", oPositionData.Position)), Label)
        oLabelAsk = DirectCast(tlpPositions.Controls.Item(String.Format("lblAsk{0}", oPositionData.Position)), Label)

        If oLabelLast IsNot Nothing Then
            If oPositionData.Last > 0 Then
                oLabelLast.Text = CUtility.FormatPrice(COrderUtils.RoundPrice(oPositionData.Last, 0.00001))
            Else
                oLabelLast.Text = "-"
            End If
            If oPositionData.Bid > 0 Then
                oLabelBid.Text = CUtility.FormatPrice(COrderUtils.RoundPrice(oPositionData.Bid, 0.00001))
            Else
                oLabelBid.Text = "-"
            End If
            If oPositionData.Ask > 0 Then
                oLabelAsk.Text = CUtility.FormatPrice(COrderUtils.RoundPrice(oPositionData.Ask, 0.00001))
            Else
                oLabelAsk.Text = "-"
            End If
            RaiseEvent OnLayoutUpdate()
        End If
    End Sub

    ''' <summary>
    ''' All three Key overloads join symbol, country, exchange and symbol-type name with hyphens, so
    ''' a position, a tick and a chain contract for the same instrument reach the same cache entry;
    ''' e.g. X1, C1, E1 and cOption give X1-C1-E1-cOption.
    ''' </summary>
    Private Function Key(ByVal oPosition As IPosition) As String
        Return oPosition.Symbol & "-" & oPosition.Country & "-" & oPosition.Exchange & "-" & oPosition.SymbolType.ToString
    End Function

    Private Function Key(ByVal oRTData As IOTRTData) As String
        Return oRTData.Symbol & "-" & oRTData.Country & "-" & oRTData.Exchange & "-" & oRTData.SymbolType.ToString
    End Function

    ''' <summary>
    ''' Used by the chain update, which passes the contract symbol with the chain source's country
    ''' and exchange and the option type.
    ''' </summary>
    Private Function Key(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType.ToString
    End Function

#End Region

#Region "Implements IOTDataNotify"
    ''' <summary>
    ''' Fixed name this control reports to the data manager.
    ''' </summary>
    Private ReadOnly Property NotifyName As String Implements IOTDataNotify.Name
        Get
            Return "TradePlanEngine.ctlTradePositions"
        End Get
    End Property
    ''' <summary>
    ''' Reports that this subscriber is not a chart.
    ''' </summary>
    Private ReadOnly Property IsChart As Boolean Implements IOTDataNotify.IsChart
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Bar notifications change nothing in this table; only ticks and chain updates move its
    ''' prices.
    ''' </summary>
    Public Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements IOTDataNotify.NotifyBars

    End Sub
    ''' <summary>
    ''' Data-change notifications likewise leave the table as it is.
    ''' </summary>
    Public Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTDataNotify.NotifyChange

    End Sub

    ''' <summary>
    ''' Updates the cache entry for the ticked instrument and refreshes the table. Refreshing runs
    ''' only while a manager is shown and its AccountName matches the name given to Initialize in a
    ''' case-sensitive compare. UpdatePosition may rebuild the whole table before UpdatePositionData
    ''' rewrites the price cells.
    ''' </summary>
    Public Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements IOTDataNotify.NotifyTick
        Dim sKey As String
        Dim oPositionData As CPositionData
        Dim bChanged As Boolean
        Dim dLast As Double
        Dim dAsk As Double
        Dim dBid As Double

        sKey = Key(oRTData)

        ' Ticks for instruments not in the cache, e.g. ones a rebuild has dropped, are ignored.
        If mcolPositionData.ContainsKey(sKey) Then
            oPositionData = mcolPositionData.Item(sKey)

            dLast = oRTData.GetRTFieldDouble(enuField.Last)
            dAsk = oRTData.GetRTFieldDouble(enuField.Ask)
            dBid = oRTData.GetRTFieldDouble(enuField.Bid)


            ' The change test covers all three quotes, but only positive values are stored below,
            ' so a tick whose changed field is zero still triggers a refresh without altering the
            ' cache. CompareTo treats NaN as equal to NaN, so a field that stays NaN does not
            ' count as a change.
            bChanged = (oPositionData.Last.CompareTo(dLast) <> 0 OrElse
                        oPositionData.Ask.CompareTo(dAsk) <> 0 OrElse
                        oPositionData.Bid.CompareTo(dBid) <> 0)
            If bChanged Then
                If dLast > 0 Then
                    oPositionData.Last = dLast
                End If
                If dAsk > 0 Then
                    oPositionData.Ask = dAsk
                End If
                If dBid > 0 Then
                    oPositionData.Bid = dBid
                End If

                If moPositionManager IsNot Nothing AndAlso
                    String.Compare(moPositionManager.AccountName, msAccountName) = 0 Then
                    UpdatePosition(moPositionManager)
                    UpdatePositionData(oPositionData)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies option prices from a chain data source to cached option positions, using the same
    ''' change test, positive-only rule and account check as NotifyTick. A refresh inside the loop
    ''' may rebuild the table and refill the cache, so later contracts are looked up in the rebuilt
    ''' cache.
    ''' </summary>
    Friend Sub UpdatePositionsFromChain(oDP As CNSDPBase)
        Dim dLast As Double
        Dim dAsk As Double
        Dim dBid As Double
        Dim oPositionData As CPositionData
        Dim bChanged As Boolean
        Dim sKey As String

        For Each oContract In oDP.OptionData.Chain(True)
            ' Country and exchange come from the data source rather than the contract, so only
            ' positions stored with those values match.
            sKey = Key(oContract.Contract.Symbol, oDP.Country, oDP.Exchange, enuSymbolType.cOption)
            If mcolPositionData.ContainsKey(sKey) Then
                oPositionData = mcolPositionData.Item(sKey)

                dLast = oContract.Last
                dAsk = oContract.Ask
                dBid = oContract.Bid

                bChanged = (oPositionData.Last.CompareTo(dLast) <> 0 OrElse
                            oPositionData.Ask.CompareTo(dAsk) <> 0 OrElse
                            oPositionData.Bid.CompareTo(dBid) <> 0)
                If bChanged Then
                    If dLast > 0 Then
                        oPositionData.Last = dLast
                    End If
                    If dAsk > 0 Then
                        oPositionData.Ask = dAsk
                    End If
                    If dBid > 0 Then
                        oPositionData.Bid = dBid
                    End If

                    If moPositionManager IsNot Nothing AndAlso
                        String.Compare(moPositionManager.AccountName, msAccountName) = 0 Then
                        UpdatePosition(moPositionManager)
                        UpdatePositionData(oPositionData)
                    End If
                End If
            End If
        Next
        ' Second pass over the Chain(False) list, handled the same way as the first.
        For Each oContract In oDP.OptionData.Chain(False)
            sKey = Key(oContract.Contract.Symbol, oDP.Country, oDP.Exchange, enuSymbolType.cOption)
            If mcolPositionData.ContainsKey(sKey) Then
                oPositionData = mcolPositionData.Item(sKey)

                dLast = oContract.Last
                dAsk = oContract.Ask
                dBid = oContract.Bid

                bChanged = (oPositionData.Last.CompareTo(dLast) <> 0 OrElse
                            oPositionData.Ask.CompareTo(dAsk) <> 0 OrElse
                            oPositionData.Bid.CompareTo(dBid) <> 0)
                If bChanged Then
                    If dLast > 0 Then
                        oPositionData.Last = dLast
                    End If
                    If dAsk > 0 Then
                        oPositionData.Ask = dAsk
                    End If
                    If dBid > 0 Then
                        oPositionData.Bid = dBid
                    End If

                    If moPositionManager IsNot Nothing AndAlso
                        String.Compare(moPositionManager.AccountName, msAccountName) = 0 Then
                        UpdatePosition(moPositionManager)
                        UpdatePositionData(oPositionData)
                    End If
                End If
            End If
        Next
    End Sub

#End Region

End Class
