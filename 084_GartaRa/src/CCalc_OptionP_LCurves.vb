' Builds profit/loss curves for an options position: each curve follows, day by day across the
' position's date span, the underlying price at which the whole position is worth one fixed dollar
' value. Calculate calls FindandPlotLines, which does work only while the settings are marked
' dirty. It resolves daily data, the end date (the earliest option expiration) and the entry
' value, then PlotLines builds two 1000-point price-to-value grids through CalculateOutcome.
' PlotLines then requests curve sets for the fixed loss, fixed profit, 0% and ATR-spaced
' percentage levels. CalculateCurveSet seeds each curve with GetSeeds, walks it one day at a time
' with BackPropagate through a bracketed price search, and CloseCurves joins a failed pair.
' Results live in the parallel moCurves/moTBOs lists keyed by curve index and the mafCurveValues,
' masCurveNames, mabBold and mabRTOnly arrays, which the array and value accessors expose.
Option Strict On
Option Explicit On

Imports CallaRo
Imports PelviLix

''' <summary>
''' COM-visible under the given class and interface identifiers; the class is sealed, so every
''' override below is final.
''' </summary>
<ComClass("8C5BFBFD-B1F5-4E68-98D1-B8A4B4644DB1", "F0E69E1B-F7FC-4260-A26E-B8A2E94DB3DF")> _
Public NotInheritable Class CCalc_OptionP_LCurves     'Calculates Profit/Loss curves for an options position
    Inherits CCalculationsBase
    Implements IDisposable

    'Caption of indicator
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Option Profile/Loss Curves"
        End Get
    End Property

    ''' <summary>
    ''' The caption doubles as the identifier, so changing the caption text also changes the
    ''' UniqueID callers see.
    ''' </summary>
    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' lStartRec is not used: each call recomputes from the whole daily history, and
    ''' FindandPlotLines returns at once unless the settings are marked dirty.
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal lStartRec As Integer)
        'Performs the calculation given the oDPDaily container
        FindandPlotLines(oDP)
    End Sub

    ''' <summary>
    ''' The copy receives the settings and term; its curve collections start empty and
    ''' mfIVPercAdjustment stays at its default, so the copy builds its own curves on a later
    ''' Calculate if the copied settings are still dirty.
    ''' </summary>
    Public Overrides Function Clone() As CCalculationsBase
        Clone = New CCalc_OptionP_LCurves
        With DirectCast(Clone, CCalc_OptionP_LCurves)
            .mtSettings = mtSettings
            .mnTerm = mnTerm
        End With
    End Function

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Replaces the stored settings and marks them dirty only when something that shapes the curves
    ''' differs; an identical setting keeps the stored copy, including the dEndDate and
    ''' fPositionValueAtEntry written back by FindandPlotLines.
    ''' </summary>
    Public Overrides Property OptionCurveSettings() As TypeOptionCurvesInfo
        Get
            OptionCurveSettings = mtSettings
        End Get
        Set(ByVal tSettings As TypeOptionCurvesInfo)
            ' The Not(...) is true when no positions are stored yet, the position count differs,
            ' or any compared date, price or fixed-level field differs; a change in label
            ' justification forces replacement on its own. Fields outside these comparisons are
            ' then not copied over.
            If Not (mtSettings.colPositions IsNot Nothing AndAlso _
                    mtSettings.colPositions.Count = tSettings.colPositions.Count AndAlso _
                    mtSettings.dStartDate = tSettings.dStartDate AndAlso _
                    mtSettings.fStockPrice = tSettings.fStockPrice AndAlso _
                    mtSettings.bDrawFixedLoss = tSettings.bDrawFixedLoss AndAlso mtSettings.fFixedLoss = tSettings.fFixedLoss AndAlso _
                    mtSettings.bDrawFixedProfit = tSettings.bDrawFixedProfit AndAlso mtSettings.fFixedProfit = tSettings.fFixedProfit AndAlso _
                    mtSettings.dMultiplierDate = tSettings.dMultiplierDate) OrElse _
                    mtSettings.nOptionLabelJustify <> tSettings.nOptionLabelJustify Then
                mtSettings = tSettings
                mtSettings.bDirty = True
            Else
                ' Counts are equal here, so positions are compared pairwise by index; a reordered
                ' but otherwise identical list counts as changed. Only whether a Contract is
                ' present is compared, not its contents.
                For lLoopIndex As Integer = 0 To mtSettings.colPositions.Count - 1
                    If mtSettings.colPositions(lLoopIndex).Symbol <> tSettings.colPositions(lLoopIndex).Symbol OrElse _
                        mtSettings.colPositions(lLoopIndex).SymbolType <> tSettings.colPositions(lLoopIndex).SymbolType OrElse _
                        mtSettings.colPositions(lLoopIndex).Quantity <> tSettings.colPositions(lLoopIndex).Quantity OrElse _
                        mtSettings.colPositions(lLoopIndex).EntryPrice <> tSettings.colPositions(lLoopIndex).EntryPrice OrElse _
                        mtSettings.colPositions(lLoopIndex).StockPriceAtEntry <> tSettings.colPositions(lLoopIndex).StockPriceAtEntry OrElse _
                        (mtSettings.colPositions(lLoopIndex).Contract Is Nothing) <> (tSettings.colPositions(lLoopIndex).Contract Is Nothing) Then
                        mtSettings = tSettings
                        mtSettings.bDirty = True
                        ' Leaves at the first differing position, since the whole settings value
                        ' has already been taken over.
                        Exit Property
                    End If
                Next
                ' No position differed; the incoming dirty flag can still request a recalculation,
                ' but the existing settings are kept.
                If tSettings.bDirty Then mtSettings.bDirty = True
            End If
        End Set
    End Property

    Public Overrides Property Term() As enuTerm
        Get
            Term = mnTerm
        End Get
        Set(ByVal nTerm As enuTerm)
            mnTerm = nTerm
        End Set
    End Property

    ''' <summary>
    ''' One parameter exists, index 0; any other index raises ArgumentException in ParameterName,
    ''' ParameterValue and ParameterValueDefault.
    ''' </summary>
    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Select Case nIndex
                Case 0
                    Return "Percent IV Adjustment"
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
            End Select
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Select Case nIndex
                Case 0
                    Return mfIVPercAdjustment
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
            End Select
        End Get
        Set(ByVal fPercAdjustment As Single)
            Select Case nIndex
                Case 0
                    ' Clamps the adjustment at -1, e.g. -1.5 becomes -1, while 0.25 passes
                    ' unchanged.
                    If fPercAdjustment < -1 Then fPercAdjustment = -1
                    ' Only a real change marks the settings dirty, so setting the same value again
                    ' does not trigger a rebuild of the curves.
                    If mfIVPercAdjustment <> fPercAdjustment Then mtSettings.bDirty = True
                    mfIVPercAdjustment = fPercAdjustment
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Select Case nIndex
                Case 0
                    Return 0.0!
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
            End Select
        End Get
    End Property

    'Array Handling Routines (Single Data)
    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            ' Counts only the value curves; the TBO arrays that ArraySingleData returns for
            ' indexes past this count are not included.
            Return CShort(moCurves.Count)
        End Get
    End Property

    'Return the name of any given array
    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            ' Curves created by one CalculateCurveSet call share the same caption.
            Return masCurveNames(nArrayIndex)
        End Get
    End Property

    'The number of records in the given curve
    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Return moCurves.Item(nArrayIndex).Length
        End Get
    End Property

    ''' <summary>
    ''' Value curves and TBO arrays alike report the same array type.
    ''' </summary>
    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        Return enumCalculationArrayType.ACATOptionPriceTime
    End Function

    ''' <summary>
    ''' Indexes below moCurves.Count return a value curve; higher indexes return the TBO array of
    ''' curve (index - moCurves.Count), e.g. with 4 curves index 5 gives the TBOs of curve 1.
    ''' </summary>
    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Dim oCurve As Single()
        If nArrayIndex < moCurves.Count Then
            oCurve = moCurves.Item(nArrayIndex)
        Else 'TBO Curve
            oCurve = moTBOs.Item(nArrayIndex - moCurves.Count)
        End If

        ' Element k of a stored array is k days before dEndDate, so reversing the clone puts the
        ' earliest date first; cloning keeps the stored curve unchanged by the reversal and by the
        ' caller.
        ArraySingleData = CType(oCurve.Clone, Single())

        'Reverse to backward so that it gets returned forward again
        Array.Reverse(ArraySingleData)
    End Function

    ''' <summary>
    ''' Curves are derived only from positions and prices, so the setters here reject writes.
    ''' </summary>
    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        'Can't set these
        Throw New InvalidOperationException("Curves cannot be set!")
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Throw New InvalidOperationException("Curves cannot be set!")
        End Get
        Set(ByVal Value As Single)
            Throw New InvalidOperationException("Curves cannot be set!")
        End Set
    End Property

    ''' <summary>
    ''' Gives the target position value a curve tracks; curves built in the same CalculateCurveSet
    ''' call share it.
    ''' </summary>
    Public Function OptionCurveValue(ByVal nIndex As Integer) As Single
        Return mafCurveValues(nIndex)
    End Function

    ''' <summary>
    ''' Returns the field itself; each recalculation clears and resizes it.
    ''' </summary>
    Public Overrides ReadOnly Property OptionCurvesValues() As Single()
        Get
            Return mafCurveValues
        End Get
    End Property

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        'No integer arrays handled by this indicator
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        'No integer arrays handled by this indicator
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Integer)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        'No TrendLine arrays handled by this indicator
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
        'No TrendLine arrays handled by this indicator
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            'No TrendLine arrays handled by this indicator
            Err.Raise(E_NOTIMPL)
        End Get
    End Property

    ''' <summary>
    ''' Indexes 0 to mabBold.Length - 1 report that curve's bold flag; higher indexes report the
    ''' real-time-only flag of curve (index - mabBold.Length).
    ''' </summary>
    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Return If(nParam < mabBold.Length, _
                      mabBold(nParam), _
                      mabRTOnly(nParam - mabBold.Length))
        End Get
        Set(ByVal Value As Boolean)
            'Not used
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            ' Index 0 gives the start date; any other index gives the end date found by
            ' FindandPlotLines.
            Return If(nParam = 0, mtSettings.dStartDate, mtSettings.dEndDate)
        End Get
        Set(ByVal Value As Date)
            'Not used
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        'No Date data used by this indicator
        Err.Raise(E_NOTIMPL)
    End Function


    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        'No Date data used by this indicator
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Double)
            'Not used
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        'Point and Figure Array Data not handled by this indicator
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        'Wilder's Pivot Array Data not handled by this indicator
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Err.Raise(E_NOTIMPL)
            Return ""
        End Get
        Set(ByVal Value As String)
            'Not used
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

#Region " IDisposable Support "
    ''' <summary>
    ''' Releases the per-curve arrays and collections; the stored settings are kept.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For lLoopIndex As Integer = 0 To moCurves.Count - 1
            moCurves(lLoopIndex) = Nothing
            moTBOs(lLoopIndex) = Nothing
        Next
        moCurves.Clear()
        moCurves = Nothing
        moTBOs.Clear()
        moTBOs = Nothing
        mafCurveValues = Nothing
        masCurveNames = Nothing
    End Sub
#End Region

#Region "Private Sub Routines for Options Curves"
    ''' <summary>
    ''' Input positions and levels, plus values FindandPlotLines and PlotLines write back (dEndDate,
    ''' fPositionValueAtEntry, fStockPrice) and the bDirty flag that gates recalculation.
    ''' </summary>
    Private mtSettings As TypeOptionCurvesInfo 'Holds the positions to wind through
    ''' <summary>
    ''' Keyed by curve index from 0; element k of each array is the underlying price k days before
    ''' dEndDate, or -1 where no price was found.
    ''' </summary>
    Private moCurves As New SortedList(Of Integer, Single()) 'Holds the value of the position in option curve points
    ''' <summary>
    ''' Parallel to moCurves with the same keys; element k holds the bar position for that day, or
    ''' -1 on a miss.
    ''' </summary>
    Private moTBOs As New SortedList(Of Integer, Single()) 'Holds the value in TBOs for the same point in time for a given curve
    ''' <summary>
    ''' Target position value of each curve, indexed like the moCurves keys.
    ''' </summary>
    Private mafCurveValues As Single()
    ''' <summary>
    ''' Caption of each curve, same indexing.
    ''' </summary>
    Private masCurveNames As String()
    ''' <summary>
    ''' Bold flag of each curve, read through BooleanValue.
    ''' </summary>
    Private mabBold As Boolean()
    ''' <summary>
    ''' Real-time-only flag of each curve, read through BooleanValue after the bold flags.
    ''' </summary>
    Private mabRTOnly As Boolean()
    Private mnTerm As enuTerm
    ''' <summary>
    ''' Passed to PositionValueWithIV as the IV multiplier; ParameterValue clamps it at -1.
    ''' </summary>
    Private mfIVPercAdjustment As Single

    ''' <summary>
    ''' Returns False without drawing when no positions are set or the earliest expiration falls
    ''' before the start date; bDirty stays set then, so the next Calculate tries again.
    ''' </summary>
    Private Function FindandPlotLines(ByVal oDP As COTDPBase) As Boolean
        'This returns false if it is not a valid chart and does not have positions in it

        Dim oDailyDP As COTDPBase
        Dim colPositions As List(Of CPositionInfo) = mtSettings.colPositions
        Dim afOptionValuesAtEntry() As Single = New Single() {}
        Dim dMinExpDate As Date
        Dim dMinPositionExpDate As Date = #1/1/1970#
        Dim nCurves As Integer

        ' Clean settings leave the previous curves untouched.
        If mtSettings.bDirty = False Then Return True

        ' Curves are built on daily bars; any other periodicity or compression fetches a daily,
        ' compression-1 provider through GetDP.
        If oDP.Periodicity <> enuPeriodicity.Daily OrElse oDP.Compression <> 1 Then
            oDailyDP = DirectCast(oDP.GetDP(enuDPConfirmation.All, enuPeriodicity.Daily, 1), COTDPBase)
        Else
            oDailyDP = oDP
        End If
        ' Fresh collections each run; keys restart at 0 because nCurves starts at 0.
        moCurves = New SortedList(Of Integer, Single())
        moTBOs = New SortedList(Of Integer, Single())
        ' Clearing must happen before new curves are added: CalculateCurveSet and GetSeeds check
        ' mafCurveValues for matches, and stale values from the last run would suppress curves.
        ' ReDim Preserve later resizes the arrays to the new curve count.
        If mafCurveValues IsNot Nothing Then Array.Clear(mafCurveValues, 0, mafCurveValues.Length)
        If masCurveNames IsNot Nothing Then Array.Clear(masCurveNames, 0, masCurveNames.Length)

        'Get the dates collected
        If colPositions Is Nothing Then Return False

        'Determine the earliest Expiration Date in the portfolio
        For lLoopIndex As Integer = 0 To colPositions.Count - 1
            If colPositions.Item(lLoopIndex).SymbolType = enuSymbolType.StockOption Then
                ' The 1970 date marks that no expiration is found yet; only stock-option positions
                ' count, so a pure stock position leaves it unset.
                If dMinPositionExpDate = #1/1/1970# OrElse colPositions.Item(lLoopIndex).Contract.ExpirationDate < dMinPositionExpDate Then dMinPositionExpDate = colPositions.Item(lLoopIndex).Contract.ExpirationDate
            End If
        Next

        'Set End Dates
        If dMinPositionExpDate = #1/1/1970# Then dMinPositionExpDate = oDailyDP.Date(oDailyDP.NumRec - 1).AddMonths(1)
        ' The end date is the earliest option expiration, or one month past the last daily bar
        ' when no options are held.
        mtSettings.dEndDate = dMinPositionExpDate
        ' A start date after the end leaves no span to draw.
        If mtSettings.dEndDate < mtSettings.dStartDate Then Return False

        'Determine the Record for the start and end of curves by getting the daily date for the settings date values
        Dim lStartDailysRec As Integer = oDailyDP.FindRecordByDate(mtSettings.dStartDate)
        ' The end record is the bar for the current time, so valuations never read past existing
        ' data.
        Dim lEndDailysRec As Integer = oDailyDP.FindRecordByDate(goGlobals.OT_Now)

        'Determine Total $ gain/loss at entry, which becomes the starting point for the curves to determine % gain/loss
        mtSettings.fPositionValueAtEntry = CSng(CTradeStats.PositionValueAtEntry(colPositions))


        ' nCurves starts at 0 and each curve set advances it, so curve keys run 0, 1, 2 and so on
        ' in the order the sets are drawn.
        PlotLines(oDP, oDailyDP, colPositions, mtSettings.fPositionValueAtEntry, dMinExpDate, mfIVPercAdjustment, mtSettings.dMultiplierDate, mtSettings.fStockPrice, mtSettings.dStartDate, lStartDailysRec, lEndDailysRec, nCurves)
        ' Cleared only after a full build, so the early returns above leave the settings dirty.
        mtSettings.bDirty = False
        Return True
    End Function

    ''' <summary>
    ''' Builds the two price grids, then requests curve sets in a fixed order: fixed loss, fixed
    ''' profit, 0%, five-ATR percentage levels, then tenth-ATR levels flagged real-time-only. Order
    ''' matters because a set whose target value matches an earlier one is skipped, so the earlier
    ''' caption and bold flag win.
    ''' </summary>
    Private Sub PlotLines(ByVal oDP As COTDPBase, ByVal oDailyDP As COTDPBase, ByVal colPositions As List(Of CPositionInfo), ByVal fPositionValueAtEntry As Single, _
                        ByVal dMinExpDate As Date, ByVal fIVMultiplier As Single, ByVal dMultiplierDate As Date, _
                        ByVal fStockPriceAtEntry As Single, ByVal dEntryDate As Date, ByVal nDailyDPRec As Integer, ByVal nCurrentRec As Integer, ByRef nCurves As Integer)
        '****NOTE: Currently only is configured for ONE Single Relevant Expiration Date****
        Dim fATRFrac As Single = 5.0! 'Fractional ATR ranges
        ' fATRFrac and fVertFrac are multiples of the ATR that size the two percentage ladders,
        ' e.g. ATR 2 gives a price move of 10 for the first and 0.2 for the second.
        Dim fVertFrac As Single = 0.1! 'Vertical ATR ranges
        ' Calendar days from start to end inclusive, e.g. start on the 1st and end on the 31st of
        ' a month gives 31.
        Dim nDPRecs As Integer = (mtSettings.dEndDate - mtSettings.dStartDate).Days + 1
        Dim fMargin As Single
        Dim fATR As Single, dTickSize As Double
        Dim nNumShares As Integer
        Dim fBidAskSpread As Single
        Dim fCommissionsPaid As Single
        Dim afOptionValuesAtEntry As Single(), afOptionValuesAtMinExpiration As Single(), afPrices As Single()
        Dim bRealTimeOnly As Boolean = goGlobals.Mode <> enuMode.EndOfDay

        'Determine Total $ Margin for calculation of positions values as % relative to initial margin
        fMargin = CSng(CTradeStats.Margin(colPositions, 1.0!))
        ' Percentages are taken relative to margin, so a zero or negative margin draws nothing.
        If fMargin <= 0 Then Return

        ' ATR at the start-date record scales the price moves behind the percentage ladders.
        fATR = oDailyDP.ATR(nDailyDPRec)
        dTickSize = oDailyDP.TickSize
        ' A zero tick size falls back to 0.01.
        If dTickSize = 0 Then dTickSize = 0.01
        'Determine the Number of Shares of the position with the fewest shares
        nNumShares = CInt(Math.Abs(colPositions(0).Quantity))
        ' Keeps the smallest absolute quantity among the positions; per-share figures in captions
        ' divide by it, e.g. quantities -200 and 100 give 100.
        For lLoopIndex As Integer = 1 To colPositions.Count - 1
            If CInt(Math.Abs(colPositions(lLoopIndex).Quantity)) < nNumShares Then
                nNumShares = CInt(Math.Abs(colPositions(lLoopIndex).Quantity))
            End If
        Next


        ' Spread and commissions paid start at zero and are passed on unchanged.
        fBidAskSpread = 0
        fCommissionsPaid = 0!

        'Take care of until execution
        If mtSettings.fStockPrice = 0 AndAlso oDailyDP IsNot Nothing Then
            ' With no stock price in the settings, the last daily close is used and stored back
            ' into the settings.
            mtSettings.fStockPrice = oDailyDP.Close(oDailyDP.NumRec - 1)
        End If
        'Get the option values for 1000 prices between the min and max prices,
        'first for the current bar, then at the minimum expiration
        CalculateOutcome(colPositions, True, oDailyDP, mtSettings.fStockPrice, mtSettings.fCommissionPerContract, fCommissionsPaid, _
                         nDPRecs, nDailyDPRec, nCurrentRec, fIVMultiplier, dMultiplierDate, _
                             dMinExpDate, afPrices, afOptionValuesAtEntry)
        ' This grid values the position at the earliest expiration with the IV adjustment, while
        ' the first one values it at the current bar without it; both share the same 1000
        ' ascending prices in afPrices, because CalculateOutcome builds the price array from the
        ' same inputs each time.
        CalculateOutcome(colPositions, False, oDailyDP, mtSettings.fStockPrice, mtSettings.fCommissionPerContract, fCommissionsPaid, _
                         nDPRecs, nDailyDPRec, nCurrentRec, fIVMultiplier, dMultiplierDate, _
                             dMinExpDate, afPrices, afOptionValuesAtMinExpiration)

        ' The fixed loss level is an underlying price: it is the price argument to
        ' PositionValueWithIV here and later the explicit seed price (fStrikePrice) of the curve.
        If mtSettings.bDrawFixedLoss Then
            ' Values the position at the fixed-loss price on the start-date bar, with an IV
            ' multiplier of 0.
            Dim fFixedLossIV As Single = CTradeStats.PositionValueWithIV( _
                                            colPositions, nDailyDPRec, 0, _
                                            oDailyDP.Date(nDailyDPRec), oDailyDP.Date(nDailyDPRec), dMultiplierDate, _
                                            oDailyDP.Close(nDailyDPRec), mtSettings.fFixedLoss, _
                                            mtSettings.fCommissionPerContract)

            Dim fFixedLoss As Single = fFixedLossIV - fPositionValueAtEntry
            ' Percent of margin, e.g. a value 300 below entry with margin 2000 gives -15.0.
            Dim fLossPerc As Single = 100 * fFixedLoss / fMargin

            ' Forward and bold; the caption combines the percentage, per-share and total dollar
            ' change.
            CalculateCurveSet(TL("FL: %1", CurveCaption(fLossPerc, "0.0", fFixedLoss / nNumShares, fFixedLoss)), fFixedLossIV, oDP, _
                              fPositionValueAtEntry, afPrices, afOptionValuesAtEntry, afOptionValuesAtMinExpiration, _
                              fIVMultiplier, mtSettings.fCommissionPerContract, _
                              fBidAskSpread, fCommissionsPaid, nDailyDPRec, nCurrentRec, dTickSize, _
                              mtSettings.fFixedLoss, True, True, False, nCurves)
        End If

        If mtSettings.bDrawFixedProfit Then
            ' Same as the fixed loss, except the IV adjustment is applied.
            Dim fFixedProfitIV As Single = CTradeStats.PositionValueWithIV(
                                            colPositions, nDailyDPRec, fIVMultiplier, _
                                            oDailyDP.Date(nDailyDPRec), oDailyDP.Date(nDailyDPRec), dMultiplierDate, _
                                            oDailyDP.Close(nDailyDPRec), mtSettings.fFixedProfit, mtSettings.fCommissionPerContract)

            Dim fFixedProfit As Single = fFixedProfitIV - fPositionValueAtEntry
            Dim fProfitPerc As Single = 100 * fFixedProfit / fMargin

            CalculateCurveSet(TL("FP: %1", CurveCaption(fProfitPerc, "0.0", fFixedProfit / nNumShares, fFixedProfit)), fFixedProfitIV, oDP, _
                fPositionValueAtEntry, afPrices, afOptionValuesAtEntry, afOptionValuesAtMinExpiration, _
                fIVMultiplier, mtSettings.fCommissionPerContract, _
                fBidAskSpread, fCommissionsPaid, nDailyDPRec, nCurrentRec, dTickSize, _
                mtSettings.fFixedProfit, True, True, False, nCurves)
        End If

        ' The break-even curve tracks the entry value itself; CalculateCurveSet swaps a zero entry
        ' value for a small nonzero one.
        CalculateCurveSet("0%", fPositionValueAtEntry, oDP, fPositionValueAtEntry, afPrices, afOptionValuesAtEntry, afOptionValuesAtMinExpiration, _
                          fIVMultiplier, mtSettings.fCommissionPerContract, fBidAskSpread, fCommissionsPaid, _
                          nDailyDPRec, nCurrentRec, dTickSize, 0, False, True, False, nCurves)

        ' First ladder: five ATRs of price move set the percentage span, drawn as normal-weight
        ' curves.
        PlotLinesATR(oDP, oDailyDP, colPositions, fPositionValueAtEntry, _
                 dMinExpDate, fIVMultiplier, fStockPriceAtEntry, _
                 dEntryDate, nDailyDPRec, nCurrentRec, fMargin, nNumShares, fATR, _
                 fATRFrac, afPrices, afOptionValuesAtEntry, afOptionValuesAtMinExpiration, _
                 fBidAskSpread, fCommissionsPaid, dTickSize, False, nCurves)

        ' Second ladder: a tenth of an ATR, flagged real-time-only through BooleanValue.
        PlotLinesATR(oDP, oDailyDP, colPositions, fPositionValueAtEntry, _
                 dMinExpDate, fIVMultiplier, fStockPriceAtEntry, _
                 dEntryDate, nDailyDPRec, nCurrentRec, fMargin, nNumShares, fATR, _
                 fVertFrac, afPrices, afOptionValuesAtEntry, afOptionValuesAtMinExpiration, _
                 fBidAskSpread, fCommissionsPaid, dTickSize, True, nCurves)
    End Sub

    ''' <summary>
    ''' Values the position one ATRRange of price move above and below the start-date close, turns
    ''' both into percent of margin, makes the span symmetric, and draws one curve set at each
    ''' rounded level in between.
    ''' </summary>
    Private Sub PlotLinesATR(ByVal oDP As COTDPBase, ByVal oDailyDP As COTDPBase, ByVal colPositions As List(Of CPositionInfo), ByVal fPositionValueAtEntry As Single, _
                            ByVal dMinExpDate As Date, ByVal fIVMultiplier As Single, ByVal fStockPriceAtEntry As Single, _
                            ByVal dEntryDate As Date, ByVal nDailyDPRec As Integer, ByVal nCurrentRec As Integer, _
                            ByVal fMargin As Single, ByVal nNumShares As Integer, ByVal fATR As Single, ByVal ATRRange As Single, _
                            ByVal afPrice() As Single, ByVal afOptionValuesAtEntry() As Single, ByVal afOptionValuesAtMinExpiration() As Single, ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, _
                            ByVal dTickSize As Double, ByVal bRTOnly As Boolean, ByRef nCurves As Integer)
        Dim fDelta As Single
        Dim fRightValue As Single, fLeftValue As Single
        Dim fFutureValue As Single
        Dim fStart As Single, fGainLoss As Single
        Dim sDollarSignFormat As String
        Dim bRealTimeOnly As Boolean = goGlobals.Mode <> enuMode.EndOfDay

        'First, determine the right and left values to be used and plot lines accordingly
        fFutureValue = CTradeStats.PositionValueWithIV( _
                        colPositions, nDailyDPRec, fIVMultiplier, _
                        mtSettings.dStartDate, mtSettings.dStartDate, mtSettings.dMultiplierDate, _
                        oDailyDP.Close(nDailyDPRec), oDailyDP.Close(nDailyDPRec) + (fATR * ATRRange), _
                        mtSettings.fCommissionPerContract)
        ' Percent of margin gained if price rises by fATR * ATRRange.
        fRightValue = 100.0! * (fFutureValue - fPositionValueAtEntry) / fMargin
        fFutureValue = CTradeStats.PositionValueWithIV( _
                        colPositions, nDailyDPRec, fIVMultiplier, _
                        mtSettings.dStartDate, mtSettings.dStartDate, mtSettings.dMultiplierDate, _
                        oDailyDP.Close(nDailyDPRec), oDailyDP.Close(nDailyDPRec) - (fATR * ATRRange), _
                        mtSettings.fCommissionPerContract)
        fLeftValue = 100.0! * (fFutureValue - fPositionValueAtEntry) / fMargin
        'Make a left and a right value symetrical about entry, e.g. if left value is greater than right value in magnitude than make right = -left
        If Math.Abs(fRightValue) > Math.Abs(fLeftValue) Then
            ' The larger magnitude sets both sides, e.g. right -15 and left 4 become 15 and -15.
            fRightValue = Math.Abs(fRightValue)
            fLeftValue = -fRightValue
        Else
            ' e.g. right 8 and left -12 become -12 and 12.
            fLeftValue = -Math.Abs(fLeftValue)
            fRightValue = -fLeftValue
        End If
        'Determine the number of 'subdivisions' or horizontal curves between base values
        fDelta = (fRightValue - fLeftValue) / 11.0!

        'But first we want to determine an appropriate sigfig format to handle whenever possible an integer label (e.g. if fDelta = 100 ==> no rounding)
        sDollarSignFormat = DeterminePriceFormat(fRightValue, fDelta)

        'Now determine the first 'above' level to start at
        fStart = fDelta * Fix(fRightValue / fDelta)
        ' fDelta is a twelfth-free split of the span into 11 parts, rounded up to 2, 5 or 10 times
        ' a power of ten by DeterminePriceFormat, and fStart is the largest multiple of it not
        ' above fRightValue. This test passes only for a positive delta, so a zero or NaN delta
        ' draws nothing. E.g. span -12.3 to 12.3: 24.6/11 = 2.236 rounds to 5, fStart = 5 *
        ' Fix(2.46) = 10, and levels 10, 5, -5, -10 are drawn; at -15 the loop stops since -15 -
        ' 1.25 <= -12.3.
        If fStart - fDelta < fStart Then
            Do Until fStart - fDelta / 4.0! <= fLeftValue
                ' Levels within a quarter step of zero are skipped, since the 0% curve is drawn
                ' separately. Other levels become a dollar gain of level/100 times margin, e.g. 10
                ' with margin 2000 gives 200, and the curve targets entry value + 200.
                If Math.Abs(fStart) <= fDelta / 4.0! Then
                    fStart -= fDelta
                    Continue Do
                End If
                'Do the dollar value calculations
                fGainLoss = (fStart / 100.0!) * fMargin
                'Draw line and Label it
                CalculateCurveSet(CurveCaption(fStart, sDollarSignFormat, fGainLoss / nNumShares, fGainLoss), fPositionValueAtEntry + fGainLoss, oDP, _
                                fPositionValueAtEntry, afPrice, afOptionValuesAtEntry, afOptionValuesAtMinExpiration, _
                                fIVMultiplier, mtSettings.fCommissionPerContract, fErrorAtEntry, _
                                fBidAskSpread, nDailyDPRec, nCurrentRec, dTickSize, 0, False, False, bRTOnly, nCurves)
                fStart -= fDelta
            Loop
        End If
    End Sub

    'Returns a profit Loss label to apply to the chart
    Private Function CurveCaption(ByVal fPercGain As Single, ByVal sFormat As String, ByVal fGainLoss As Single, ByVal fTotalGainLoss As Single) As String
        ' Percent is included when asked for or when neither dollar label is; each piece ends with
        ' ", ".
        Dim sCaption As String = ""
        If mtSettings.bLabelPercGain OrElse (Not mtSettings.bLabelPoints AndAlso Not mtSettings.bLabelTotalGain) Then sCaption = Format(fPercGain, sFormat) & "%, "
        If mtSettings.bLabelPoints Then sCaption = sCaption & Format(fGainLoss, "currency") & ", "
        If mtSettings.bLabelTotalGain Then sCaption = sCaption & Format(fTotalGainLoss, "currency") & ", "
        sCaption = sCaption.Trim()
        ' Trim drops the trailing space and Substring the last comma, e.g. "12.5%, $3.20, "
        ' becomes "12.5%, $3.20". At least one piece is always added, so the caption is never
        ' empty here.
        sCaption = sCaption.Substring(0, sCaption.Length - 1)
        Return sCaption
    End Function

    ''' <summary>
    ''' Adds the curves for one target position value. Non-forward sets first seed from the
    ''' expiration grid and walk from dEndDate back toward the start; if no seed walk held, they
    ''' fall back to a forward walk seeded from the current-bar grid. Forward sets go straight to
    ''' the forward walk.
    ''' </summary>
    Private Sub CalculateCurveSet(ByVal sName As String, ByVal fTargetValue As Single, ByVal oDP As COTDPBase, _
                              ByVal fPositionValueAtEntry As Single, ByVal afPrice() As Single, ByVal afPositionValuesAtEntry() As Single, ByVal afPositionValuesAtMinExpiration() As Single, _
                              ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, _
                              ByVal nDPRec As Integer, ByVal nCurrentRec As Integer, ByVal dTickSize As Double, ByVal fStrikePrice As Single, _
                              ByVal bForward As Boolean, ByVal bBold As Boolean, ByVal bRTOnly As Boolean, ByRef nCurves As Integer)

        ' A zero target becomes 0.1% of the entry value, e.g. entry 5000 gives 5, which also keeps
        ' it from matching the zeros Array.Clear left in mafCurveValues.
        If fTargetValue = 0 Then fTargetValue = fPositionValueAtEntry * 0.001!

        Dim bSeedGood As Boolean

        'Skip a target value that already has a curve
        If mafCurveValues IsNot Nothing Then
            For lLoopIndex As Integer = 0 To mafCurveValues.Length - 1
                ' An exact match on a target already drawn returns with no new curves, so equal
                ' levels from different sets appear once.
                If mafCurveValues(lLoopIndex) = fTargetValue Then Return
            Next
        End If

        'Using Backwards price information for the underlier, enter the data backward
        'for the position via backward propagation of option values to the point in time
        'that these option values have expired

        If Not bForward Then bSeedGood = CalculateCurveSetEx(sName, fTargetValue, oDP, fPositionValueAtEntry, afPrice, _
                                                            afPositionValuesAtMinExpiration, fIVMultiplier, fCommissionPerContract, _
                                                            fErrorAtEntry, fBidAskSpread, nDPRec, nCurrentRec, dTickSize, fStrikePrice, bForward, bBold, bRTOnly, nCurves)
        ' When the backward walk had seeds but none held, its curves stay in the collections with
        ' -1 entries, and the forward curves are added after them.
        If bForward OrElse Not bSeedGood Then CalculateCurveSetEx(sName, fTargetValue, oDP, fPositionValueAtEntry, afPrice, _
        afPositionValuesAtEntry, fIVMultiplier, fCommissionPerContract, _
        fErrorAtEntry, fBidAskSpread, nDPRec, nCurrentRec, dTickSize, fStrikePrice, True, bBold, bRTOnly, nCurves)
    End Sub

    ''' <summary>
    ''' Returns True when at least one seed's walk finished without a miss; returns False at once,
    ''' adding nothing, when GetSeeds finds no seed.
    ''' </summary>
    Private Function CalculateCurveSetEx(ByVal sName As String, ByVal fTargetValue As Single, ByVal oDP As COTDPBase, _
                              ByVal fPositionValueAtEntry As Single, ByVal afPrice() As Single, ByVal afPositionValues() As Single, _
                              ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, _
                              ByVal nDPRec As Integer, ByVal nCurrentRec As Integer, ByVal dTickSize As Double, ByVal fStrikePrice As Single, _
                              ByVal bForward As Boolean, ByVal bBold As Boolean, ByVal bRTOnly As Boolean, ByRef nCurves As Integer) As Boolean

        ' Element k of each curve is dEndDate minus k days, so index 0 is the end date; with start
        ' on the 1st and end on the 10th, nNumDays is 10 and the arrays run 0 to 10.
        Dim nNumDays As Integer = CInt((mtSettings.dEndDate.Date - mtSettings.dStartDate.Date).Days) + 1
        ' Days from the data record's date to the end, which BackPropagate uses to scale
        ' fErrorAtEntry by the days remaining.
        Dim nNumErrorDays As Integer = CInt((mtSettings.dEndDate.Date - oDP.Date(nDPRec).Date).Days) + 1
        Dim afSeeds() As Single, afValues(nNumDays) As Single, afTBOs(nNumDays) As Single

        'First, determine the number of initial points at which to begin the estimates
        Dim nDaysBeforeExpiration As Integer = 0
        Dim nStartCurve As Integer
        If Not GetSeeds(fTargetValue, afPositionValues, afPrice, fStrikePrice, afSeeds) Then Return False
        'Set up the initial curves' first value and loop thru them
        nStartCurve = nCurves
        ' Reserves one slot per seed in the parallel arrays; ReDim Preserve keeps earlier curves'
        ' entries and drops anything past the new count.
        nCurves += afSeeds.Length
        ReDim Preserve mafCurveValues(nCurves - 1), masCurveNames(nCurves - 1), mabBold(nCurves - 1), mabRTOnly(nCurves - 1)
        For lCurveLoopIndex As Integer = 0 To afSeeds.Length - 1
            ' New arrays per curve are needed: moCurves and moTBOs hold references and
            ' BackPropagate writes through them, so reusing one array would make curves share
            ' data.
            ReDim afValues(nNumDays), afTBOs(nNumDays)
            ' A forward walk starts at the far index nNumDays, a backward one at index 0, the end
            ' date.
            afValues(TIIf(bForward, nNumDays, 0)) = afSeeds(lCurveLoopIndex)
            masCurveNames(nStartCurve + lCurveLoopIndex) = sName
            mafCurveValues(nStartCurve + lCurveLoopIndex) = fTargetValue
            mabBold(nStartCurve + lCurveLoopIndex) = bBold
            mabRTOnly(nStartCurve + lCurveLoopIndex) = bRTOnly
            ' nCurves only grows, so the keys from nStartCurve onward are not in use yet and Add
            ' meets no duplicate key.
            moCurves.Add(nStartCurve + lCurveLoopIndex, afValues)
            moTBOs.Add(nStartCurve + lCurveLoopIndex, afTBOs)
            ' Reset per seed, so one seed's failure does not stop the next.
            Dim bSeedGood As Boolean = True
            ' Walks from the seed index toward the other end one day per step; after a miss,
            ' BackPropagate only fills -1 for the remaining days.
            For nDaysBeforeExpiration = TIIf(bForward, nNumDays, 0) To TIIf(bForward, 0, nNumDays) Step TIIf(bForward, -1, 1)
                ' afPrice(0) and the last element are the lowest and highest grid prices.
                BackPropagate(oDP, nStartCurve + lCurveLoopIndex, fTargetValue, nDaysBeforeExpiration, nNumDays, nNumErrorDays, afPrice, afPositionValues, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, nCurrentRec, dTickSize, afPrice(0), afPrice(afPrice.Length - 1), bForward, bSeedGood)
            Next
            ' Or accumulates, so one good seed makes the whole set count as good.
            CalculateCurveSetEx = CalculateCurveSetEx Or bSeedGood
        Next

        ' With exactly two seeds whose walks both ended in misses, CloseCurves joins them.
        CloseCurves(oDP, nDPRec, nStartCurve, afSeeds.Length, bForward)
    End Function

    ''' <summary>
    ''' Finds, for one day of one curve, the underlying price at which the positions are worth
    ''' fTargetValue, and stores it with its bar position. The seed day brackets the seed between
    ''' its neighbours on the price grid; other days extrapolate from earlier days and widen a
    ''' search band until the search succeeds or retries run out. Any miss writes -1 and sets
    ''' bSeedGood False, which turns every later day of this curve into -1.
    ''' </summary>
    Private Sub BackPropagate(ByVal oDP As COTDPBase, ByVal nCurve As Integer, ByVal fTargetValue As Single, ByVal nDaysBeforeExpiration As Integer, _
                              ByVal nNumDays As Integer, ByVal nErrorDaysBeforeExpiration As Integer, ByVal afPrice() As Single, ByVal afPositionValues() As Single, _
                              ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, _
                              ByVal nDPRec As Integer, ByVal nCurrentRec As Integer, ByVal dTickSize As Double, ByVal fMinPrice As Single, ByVal fMaxPrice As Single, ByVal bForward As Boolean, ByRef bSeedGood As Boolean)
        ' Day k of the walk is dEndDate minus k days.
        Dim dCurrentDate As Date = mtSettings.dEndDate.AddDays(-nDaysBeforeExpiration)
        Dim afValues() As Single = moCurves.Item(nCurve), afTBOs() As Single = moTBOs.Item(nCurve)
        Dim fLowPrice As Single, fHighPrice As Single, fPriceInc As Single
        Dim fPrice As Single, fEstimatedPrice As Single
        Dim fErrorDay As Single
        Dim lLowerBound As Integer

        ' Forward walks down from nNumDays, so the previous day is index + 1; backward walks up,
        ' so it is index - 1.
        Dim nDirectionFactor As Integer = TIIf(bForward, -1, 1)


        If bSeedGood = False Then
            'For Days before expiration after the signal date that we cannot form real-time option values
            afTBOs(nDaysBeforeExpiration) = -1.0!
            afValues(nDaysBeforeExpiration) = -1.0!
        Else
            Dim lPriceStep As Integer
            Dim bReturn As Boolean
            lPriceStep = nCurrentRec - nDPRec 'Data record distance being spanned
            ' Moves the record ahead by the days elapsed since the far end of the span, capped at
            ' the current record so no future bar is read.
            nDPRec = nDPRec + (nNumDays - nDaysBeforeExpiration)
            If nDPRec >= nCurrentRec Then nDPRec = nCurrentRec

            ' Error scales with days left, e.g. 2.0 at entry with 15 of 30 days left gives 1.0.
            fErrorDay = fErrorAtEntry * nDaysBeforeExpiration / nErrorDaysBeforeExpiration

            Dim bEntryValueBounded As Boolean
            Dim nDoubledLastPriceRange As Integer = 0   'doubles the search range on each retry
            Do
                'Obtain the bracket bounderies.
                If nDaysBeforeExpiration = TIIf(bForward, nNumDays, 0) Then ' Seed
                    fEstimatedPrice = afValues(nDaysBeforeExpiration)
                    ' afPrice ascends, as BinarySearch requires; a miss returns the complement of
                    ' the insertion index, which Xor -1 turns back into that index.
                    lLowerBound = Array.BinarySearch(afPrice, afValues(nDaysBeforeExpiration))  'Locate the given value or closest bounding value to it
                    If lLowerBound < 0 Then lLowerBound = lLowerBound Xor -1

                    ' The seed needs a grid neighbour on each side; at the first or last grid
                    ' point no bracket exists.
                    If lLowerBound > 0 AndAlso lLowerBound < afPrice.Length - 1 Then 'see if two bounds can be found
                        fLowPrice = afPrice(lLowerBound - 1)
                        fHighPrice = afPrice(lLowerBound + 1)
                    Else
                        'We could not simulate an accurate price.  Do not form a curve for this starting record and abort this starting record path.
                        bSeedGood = False
                        afTBOs(nDaysBeforeExpiration) = -1.0!
                        afValues(nDaysBeforeExpiration) = -1.0!
                        Return
                    End If
                Else 'Simulate price move
                    ' The first step after the seed has only one earlier value and reuses it;
                    ' later steps extrapolate linearly, e.g. previous 50.0 and the one before 49.5
                    ' give 50.5.
                    If nDaysBeforeExpiration = TIIf(bForward, nNumDays - 1, 1) Then
                        fEstimatedPrice = afValues(nDaysBeforeExpiration - 1 * nDirectionFactor)
                    Else
                        fEstimatedPrice = afValues(nDaysBeforeExpiration - 1 * nDirectionFactor) + _
                                 (afValues(nDaysBeforeExpiration - 1 * nDirectionFactor) - _
                                  afValues(nDaysBeforeExpiration - 2 * nDirectionFactor))
                    End If
                    'Create a bounded range to test around the estimated price
                    fPriceInc = fEstimatedPrice * 0.001! * CSng(Math.Pow(2, nDoubledLastPriceRange))
                    ' The band is 0.1% of the estimate times 2 to the retry count, e.g. 50.5 gives
                    ' +/-0.0505, then +/-0.101, and so on; the low end never drops below 0.01.
                    fLowPrice = fEstimatedPrice - fPriceInc
                    fHighPrice = fEstimatedPrice + fPriceInc
                    If fLowPrice < 0.01 Then fLowPrice = 0.01!
                End If

                ' Searches the band for the price where the positions equal fTargetValue on
                ' dCurrentDate, valued from the bar at nDPRec; the price comes back in fPrice.
                bReturn = CTradeStats.PositionValueToPriceBinSearch(mtSettings.colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorDay, fBidAskSpread, nDPRec, dTickSize, dCurrentDate, fLowPrice, fHighPrice, goGlobals.Mode <> enuMode.EndOfDay, oDP.Date(nDPRec), mtSettings.dMultiplierDate, oDP.Close(nDPRec), fPrice)

                nDoubledLastPriceRange += 1
                ' Retries happen only on non-seed days, at most 11 attempts in all (exponents 0 to
                ' 10); the seed day gets a single search.
                bEntryValueBounded = Not bReturn AndAlso TIIf(bForward, nDaysBeforeExpiration <= (nNumDays - 1), nDaysBeforeExpiration >= 1) AndAlso nDoubledLastPriceRange <= 10
            Loop While bEntryValueBounded = True

            If bReturn Then
                ' The TBO is taken for the end of the day (23:59) on the daily trade period and
                ' converted to the chart's period.
                afTBOs(nDaysBeforeExpiration) = oDP.TradePeriodPC.ConvertDateToTBO(oDP.TradePeriod(enuPeriodicity.Daily, 1).MakeTradeDate(dCurrentDate.AddHours(23).AddMinutes(59)))
                ' Intraday charts and any mode other than end-of-day shift the position by one.
                If oDP.Periodicity = enuPeriodicity.Intraday OrElse goGlobals.Mode <> enuMode.EndOfDay Then afTBOs(nDaysBeforeExpiration) += 1
                afValues(nDaysBeforeExpiration) = fPrice
            Else
                'We could not simulate an accurate price.  Do not form a curve for this starting record and abort this starting record path.
                afTBOs(nDaysBeforeExpiration) = -1.0!
                afValues(nDaysBeforeExpiration) = -1.0!
                ' Failure ends the walk: later days of this curve get -1 without searching.
                bSeedGood = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills a 1000-point grid of ascending underlying prices and the positions' value at each.
    ''' With bCurrentBar it values at the current bar without IV adjustment; otherwise at the
    ''' earliest option expiration with fIVMultiplier and dMultiplierDate. dMinExpDate returns the
    ''' earliest expiration, or one month from now when no options are held.
    ''' </summary>
    Private Shared Sub CalculateOutcome(ByVal colPositions As List(Of CPositionInfo), ByVal bCurrentBar As Boolean, ByVal oDailyDP As CNSDPBase, _
                ByVal fPriceUnderlier As Single, ByVal fCommissionPerContract As Single, ByVal fBidAskSpread As Single, _
                ByVal nNumDays As Integer, _
                ByVal nDPRec As Integer, ByVal nCurrentRec As Integer, ByVal fIVMultiplier As Single, ByVal dMultiplierDate As Date, _
                ByRef dMinExpDate As Date, ByRef afStockPrice() As Single, ByRef afOptionValues() As Single)
        Dim fMaxPrice As Single, fMinPrice As Single, fStep As Single
        Dim nDPRecsBeyondNow As Integer
        Dim dOptionExpirationDate As Date
        Dim bRealTimeOnly As Boolean = goGlobals.Mode <> enuMode.EndOfDay

        ' For the current bar nDPRec ends at nCurrentRec; otherwise it moves nNumDays ahead,
        ' capped at nCurrentRec. E.g. record 100, current 120, 30 days: the current bar gives 120,
        ' and expiration gives 130 capped to 120.
        nDPRecsBeyondNow = TIIf(bCurrentBar, nNumDays - (nCurrentRec - nDPRec), 0)
        nDPRec = nDPRec + (nNumDays - nDPRecsBeyondNow)
        If nDPRec >= nCurrentRec Then nDPRec = nCurrentRec
        ' The default range is 0.1x to 5x the underlier, e.g. 40 gives 4 to 200.
        fMaxPrice = fPriceUnderlier * 5.0!
        fMinPrice = fPriceUnderlier * 0.1!
        dMinExpDate = #1/1/1970#

        'Extend the price range to cover all strike prices and find the earliest expiration
        For lLoopIndex As Integer = 0 To colPositions.Count - 1
            If colPositions.Item(lLoopIndex).SymbolType = enuSymbolType.StockOption Then
                ' Strikes outside the range widen it to 1% of the underlier beyond the strike,
                ' e.g. strike 250 with underlier 40 gives a top of 250.4.
                If colPositions.Item(lLoopIndex).Contract.StrikePrice > fMaxPrice Then fMaxPrice = colPositions.Item(lLoopIndex).Contract.StrikePrice + (fPriceUnderlier * 0.01!)
                If colPositions.Item(lLoopIndex).Contract.StrikePrice < fMinPrice Then fMinPrice = colPositions.Item(lLoopIndex).Contract.StrikePrice - (fPriceUnderlier * 0.01!)
                If dMinExpDate = #1/1/1970# OrElse colPositions.Item(lLoopIndex).Contract.ExpirationDate < dMinExpDate Then _
                        dMinExpDate = colPositions.Item(lLoopIndex).Contract.ExpirationDate
            End If
        Next

        ' 999 intervals give 1000 evenly spaced prices including both ends.
        fStep = (fMaxPrice - fMinPrice) / 999

        'Use the lowest expiration date among all option positions to use for the calculations, and if no option positions get one month ahead from now.
        If dMinExpDate = #1/1/1970# Then dMinExpDate = goGlobals.OT_Now.AddMonths(1)
        dOptionExpirationDate = TIIf(bCurrentBar, oDailyDP.Date(nDPRec), dMinExpDate)

        ' Elements 0 to 999; the prices ascend, which BackPropagate's BinarySearch and GetSeeds
        ' rely on.
        ReDim afOptionValues(999), afStockPrice(999)
        For lLoopIndex As Integer = 0 To 999
            afStockPrice(lLoopIndex) = fMinPrice + (lLoopIndex * fStep)
            afOptionValues(lLoopIndex) = CTradeStats.PositionValueWithIV(colPositions, nDPRec, TIIf(bCurrentBar, 0.0!, fIVMultiplier), oDailyDP.Date(nDPRec), _
                            dOptionExpirationDate, _
                            TIIf(bCurrentBar, Date.MinValue, dMultiplierDate), fPriceUnderlier, afStockPrice(lLoopIndex), fCommissionPerContract)
        Next
    End Sub

    ''' <summary>
    ''' A positive fTargetSeed becomes the single seed, as for the fixed loss and profit levels.
    ''' Otherwise adjacent grid points are scanned for crossings of fSeedValue, and at most two seed
    ''' prices come back, or one when more than two were found.
    ''' </summary>
    Private Function GetSeeds(ByVal fSeedValue As Single, ByVal afOptionValues() As Single, ByVal afStockPrice() As Single, ByVal fTargetSeed As Single, ByRef afSeeds() As Single) As Boolean
        'Returns the stock prices at which the position has the given value (for a given point in time).
        'The option values array is paired with the ascending stock price array.

        Dim lLastStockPriceIndex As Integer
        Dim alStockPriceIndexArray As New ArrayList(10)
        Dim fTempPrice As Single
        Dim bValueAlreadyFound As Boolean
        Dim nLastStockPriceIndex As Integer
        Dim fPriceDiff As Single


        If fTargetSeed > 0 Then
            ReDim afSeeds(0)
            afSeeds(0) = fTargetSeed
            Return True
        Else
            For lSeedLoopIndex As Integer = 1 To afOptionValues.Length - 1 'arrays are always 0-based
                'If fSeedValue is in between i and i-1, then use that bin
                If (afOptionValues(lSeedLoopIndex) >= fSeedValue AndAlso afOptionValues(lSeedLoopIndex - 1) <= fSeedValue) OrElse _
                           (afOptionValues(lSeedLoopIndex - 1) >= fSeedValue AndAlso afOptionValues(lSeedLoopIndex) <= fSeedValue) Then
                    ' A flat pair cannot place a crossing and is ignored.
                    If afOptionValues(lSeedLoopIndex - 1) <> afOptionValues(lSeedLoopIndex) Then
                        ' When the value stays flat after this point, the left price of the pair
                        ' is taken, e.g. values 3, 5, 5 with target 4 give the price at value 3.
                        If lSeedLoopIndex < afOptionValues.Length - 1 AndAlso afOptionValues(lSeedLoopIndex) = afOptionValues(lSeedLoopIndex + 1) Then
                            fTempPrice = afStockPrice(lSeedLoopIndex - 1)
                        Else
                            ' e.g. values 3 and 5 at prices 10 and 10.1 with target 4.6: 5 is
                            ' closer, so 10.1 is taken.
                            fTempPrice = TIIf(Math.Abs(afOptionValues(lSeedLoopIndex) - fSeedValue) < Math.Abs(afOptionValues(lSeedLoopIndex - 1) - fSeedValue), _
                                             afStockPrice(lSeedLoopIndex), afStockPrice(lSeedLoopIndex - 1)) 'chooses i or i-1, whichever is closer to the seed value
                        End If
                        'Check for an existing price for this curve - if one exists, skip it!
                        bValueAlreadyFound = False
                        If mafCurveValues IsNot Nothing Then
                            For lCurveLoopIndex As Integer = 0 To mafCurveValues.Length - 1
                                ' Compares the candidate price with the stored target values; a
                                ' match drops the candidate.
                                If mafCurveValues(lCurveLoopIndex) = fTempPrice Then bValueAlreadyFound = True
                            Next
                        End If
                        'If value not already found and recorded here then process it.
                        If Not bValueAlreadyFound Then
                            lLastStockPriceIndex += 1
                            alStockPriceIndexArray.Add(fTempPrice)
                            ' Skips the next pair too, so a crossing that lands exactly on a grid
                            ' point is not recorded again from the neighbouring pair.
                            lSeedLoopIndex += 1
                        End If
                    End If
                End If
            Next

            If lLastStockPriceIndex < 0 Then
                afSeeds = Nothing
                Return False
            Else 'we have a seed value found
                If lLastStockPriceIndex < alStockPriceIndexArray.Count Then alStockPriceIndexArray.TrimToSize()
                afSeeds = CType(alStockPriceIndexArray.ToArray(GetType(Single)), Single())
                ' More than two candidates keep only the one nearest the first position's
                ' StockPriceAtEntry, e.g. candidates 38, 45, 52 with entry 44 keep 45.
                If afSeeds.Length > 2 Then
                    For lStockPriceIndex As Integer = 0 To afSeeds.Length - 1
                        If lStockPriceIndex = 0 OrElse Math.Abs(afSeeds(lStockPriceIndex) - mtSettings.colPositions.Item(0).StockPriceAtEntry) < fPriceDiff Then
                            fPriceDiff = Math.Abs(afSeeds(lStockPriceIndex) - mtSettings.colPositions.Item(0).StockPriceAtEntry)
                            nLastStockPriceIndex = lStockPriceIndex
                        End If
                    Next
                    'Go with the seed closest to the price value at the start of the position
                    Dim fStockPriceAtEntry As Single = afSeeds(nLastStockPriceIndex)
                    ReDim afSeeds(0)
                    afSeeds(0) = fStockPriceAtEntry
                    Return afSeeds.Length > 0
                End If
            End If
        End If
        ' No crossing leaves an empty array and returns False, so CalculateCurveSetEx adds no
        ' curve.
        Return afSeeds.Length > 0
    End Function

    ''' <summary>
    ''' Acts only on daily or intraday charts, on exactly two seeds, and only when both curves miss
    ''' at their last walked day. At the first day where either misses, if both miss it extrapolates
    ''' the two curves to their meeting point and ends both there; if only one misses and the other
    ''' misses a day later, the missing value is copied from the other curve.
    ''' </summary>
    Private Sub CloseCurves(ByVal oDP As COTDPBase, ByVal nDPRec As Integer, ByVal nStartCurve As Integer, ByVal nNumSeeds As Integer, ByVal bForward As Boolean)
        'Attempts to adjust the values of the misses at the end of a curve pair so that the two curves
        'converge on each other as they reach the end of the record area
        Dim lCurveSpan As Integer = -1
        Dim fValues() As Single, fOtherValues() As Single, fTBOs() As Single, fOtherTBOs() As Single

        If oDP.Periodicity <> enuPeriodicity.Daily AndAlso oDP.Periodicity <> enuPeriodicity.Intraday Then Exit Sub
        If nNumSeeds <> 2 Then Exit Sub
        fValues = moCurves.Item(nStartCurve)
        fOtherValues = moCurves.Item(nStartCurve + 1)
        fTBOs = moTBOs.Item(nStartCurve)
        fOtherTBOs = moTBOs.Item(nStartCurve + 1)
        ' Forward curves are walked from the high index down, so they are reversed to make index 0
        ' the first walked day, and reversed back at the end.
        If bForward Then
            If (fValues(0) <> -1.0! OrElse fOtherValues(0) <> -1.0!) Then Exit Sub
            Array.Reverse(fValues)
            Array.Reverse(fOtherValues)
            Array.Reverse(fTBOs)
            Array.Reverse(fOtherTBOs)
        Else
            If (fValues(fValues.Length - 1) <> -1.0! OrElse fOtherValues(fOtherValues.Length - 1) <> -1.0!) Then Exit Sub
        End If

        Dim fAdjFactor As Single, fDiffDiff As Single
        For lLoopIndex As Integer = 0 To fValues.Length - 1
            If fValues(lLoopIndex) = -1.0! OrElse fOtherValues(lLoopIndex) = -1.0! Then
                If fValues(lLoopIndex) = -1.0! AndAlso fOtherValues(lLoopIndex) = -1.0! AndAlso lLoopIndex > 1 Then
                    lCurveSpan = lLoopIndex
                    ' Difference of the two curves' last slopes; the lines meet after fAdjFactor
                    ' steps, the gap divided by it. E.g. curve A 48 then 49 and curve B 52 then
                    ' 51: fDiffDiff = -2, fAdjFactor = (49 - 51) / -2 = 1, and both curves end at
                    ' 49 + 1 = 50.
                    fDiffDiff = fOtherValues(lCurveSpan - 1) - fOtherValues(lCurveSpan - 2) - fValues(lCurveSpan - 1) + fValues(lCurveSpan - 2)
                    If fDiffDiff <> 0 Then
                        fAdjFactor = (fValues(lCurveSpan - 1) - fOtherValues(lCurveSpan - 1)) / fDiffDiff

                        fValues(lCurveSpan) = fValues(lCurveSpan - 1) + (fValues(lCurveSpan - 1) - fValues(lCurveSpan - 2)) * fAdjFactor
                        ' The meeting price uses the unclamped factor; only the time offset is
                        ' limited to one step either way.
                        If fAdjFactor > 1 Then
                            fAdjFactor = 1
                        ElseIf fAdjFactor < -1 Then
                            fAdjFactor = -1
                        End If
                        ' No time offset when the previous point is at or before the data record's
                        ' TBO.
                        If fTBOs(lCurveSpan - 1) <= oDP.TBO(nDPRec) Then fAdjFactor = 0
                        ' The TBO moves fAdjFactor steps in the walk's time direction; both curves
                        ' get the same end point, so they join.
                        fTBOs(lCurveSpan) = fTBOs(lCurveSpan - 1) - fAdjFactor * TIIf(bForward, -1, 1)
                        fOtherTBOs(lCurveSpan) = fTBOs(lCurveSpan)
                        fOtherValues(lCurveSpan) = fValues(lCurveSpan)
                    End If
                Else
                    ' A single miss where the other curve misses one day later is filled from the
                    ' other curve.
                    If lLoopIndex < fValues.Length - 1 AndAlso fValues(lLoopIndex) = -1.0! AndAlso fOtherValues(lLoopIndex + 1) = -1.0! Then
                        fValues(lLoopIndex) = fOtherValues(lLoopIndex)
                        fTBOs(lLoopIndex) = fOtherTBOs(lLoopIndex)
                    ElseIf lLoopIndex < fValues.Length - 1 AndAlso fValues(lLoopIndex + 1) = -1.0! AndAlso fOtherValues(lLoopIndex) = -1.0! Then
                        fOtherValues(lLoopIndex) = fValues(lLoopIndex)
                        fOtherTBOs(lLoopIndex) = fTBOs(lLoopIndex)
                    End If
                End If
                ' Only the first day with a miss is handled.
                Exit For
            End If
        Next

        If bForward Then
            Array.Reverse(fValues)
            Array.Reverse(fOtherValues)
            Array.Reverse(fTBOs)
            Array.Reverse(fOtherTBOs)
        End If
    End Sub

    ''' <summary>
    ''' Rounds fPriceDiff, passed by reference, up to 2, 5 or 10 times a power of ten and returns a
    ''' number format with just enough decimals for that step. E.g. 0.037: Log10 gives -1.43, Fix
    ''' gives -1, minus one gives -2; the scaled 3.7 rounds to 5, so the step is 0.05 and the format
    ''' "0.00".
    ''' </summary>
    Private Shared Function DeterminePriceFormat(ByVal fMax As Single, ByRef fPriceDiff As Single) As String
        Dim nPower As Integer
        ' A non-positive step is left as it is, with an integer format.
        If fPriceDiff <= 0 Then Return "0"
        ' Values from 1 to 10 keep power 0 and are not scaled.
        If fPriceDiff < 1 Or fPriceDiff > 10 Then
            nPower = CInt(Fix(Math.Log10(fPriceDiff)))
            ' Non-positive powers drop one more so the scaled value lands between 1 and 10, e.g.
            ' 0.7 gives power -1 and scaled 7.
            If nPower <= 0 Then nPower = nPower - 1
            fPriceDiff = CSng(fPriceDiff / Math.Pow(10, nPower))
        End If
        DeterminePriceFormat = TIIf(nPower < 0, "0." & New String("0"c, Math.Abs(nPower)), "0")
        'Round it up to 2, 5, or 10.
        'If number is >= 2 and < 5 then round to 5. if < 2 then 2, >= 5 then 10
        If fPriceDiff < 2 Then
            fPriceDiff = CSng(2 * (10 ^ nPower))
        ElseIf fPriceDiff >= 2 And fPriceDiff < 5 Then
            fPriceDiff = CSng(5 * (10 ^ nPower))
        Else
            fPriceDiff = CSng(10 * (10 ^ nPower))
            ' Rounding up to 10 raises the power by one, so one fewer decimal is needed: 0.7
            ' becomes step 1 with format "0", and 7 becomes 10.
            DeterminePriceFormat = TIIf(nPower + 1 < 0, "0." & New String("0"c, Math.Abs(nPower + 1)), "0")
        End If
        ' Integer parts longer than five digits get digit grouping put in front of the format.
        If Len(Format(Fix(fMax), "0")) > 5 Then DeterminePriceFormat = "#,###,###,###,##" & DeterminePriceFormat
    End Function
#End Region

End Class
