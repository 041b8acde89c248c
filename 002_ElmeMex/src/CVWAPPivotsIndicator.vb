Imports CallaRo
Imports PelviLix

''' <summary>
''' Draws the session VWAP and its minus-1 and plus-1 bands as flat pivot levels. Each level holds
''' the value the previous session ended with. The same levels are also returned as entry-filter
''' data.
''' </summary>
Public Class CVWAPPivotsIndicator
    Inherits CIndicatorBase

    Public Sub New()
        ' 7 parameters in the order the methods below read them (mafParamValue(0) to
        ' mafParamValue(6)) and 3 plot lines in the order they read manLineColor.
        Dim asPlotLabel() As String = {"VWAP Pivot", "VWAP -1 Pivot", "VWAP +1 Pivot"}
        Dim anLineColor() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.Green, System.Drawing.Color.Red}
        Dim anLineStyle(2) As enuLineStyle
        Dim anLineWidth() As Short = {1, 1, 1}
        Dim asFieldDisplayLabel() As String = {"Boundary", "Boundary Periods", "Band Method", "Deviation Periods", "Deviation Factor", "Pivots", "Levels To Plot"}
        Dim anFieldType() As enuParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger}
        Dim afParamDefault() As Single = {1, 1, 1, 20, 1, 4, 10}
        Dim afParamMin() As Single = {1, 1, 1, 2, 0.5F, 1, 1}
        Dim afParamMax() As Single = {4, 10, 3, 100, 3, 4, 100}
        Dim afParamIncrement() As Single = {1, 1, 1, 1, 0.5F, 1, 1}
        Dim abIncludeInOptimization(6) As Boolean
        Dim anNumEnumValues(6) As Integer
        Dim anEnumValue(6)() As Integer
        Dim asFieldEnumLabel(6)() As String
        anNumEnumValues(0) = 4
        anEnumValue(0) = New Integer() {1, 2, 3, 4}
        asFieldEnumLabel(0) = New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
        anNumEnumValues(2) = 3
        anEnumValue(2) = New Integer() {1, 2, 3}
        asFieldEnumLabel(2) = New String() {"1 - Abs. Difference VWAP-Close", "2 - Difference VWAP-Close", "3 - Close"}
        anNumEnumValues(5) = 4
        anEnumValue(5) = New Integer() {1, 2, 3, 4}
        asFieldEnumLabel(5) = New String() {"1 - VWAP", "2 - VWAP -1", "3 - VWAP +1", "4 - All"}

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        InitializeDescription("VWAP Pivots", "VWAPP", "Previous session VWAP and its -1 and +1 bands as pivot levels")
        InitializeDisplaySettings(asPlotLabel.Length, asPlotLabel, anLineColor, anLineStyle, anLineWidth)
        InitializeParameters(asFieldDisplayLabel.Length, asFieldDisplayLabel, anFieldType, afParamDefault)
        InitializeParameterDisplaySettings(afParamMin, afParamMax, Nothing, anNumEnumValues, anEnumValue, asFieldEnumLabel)
        InitializeOptimization(afParamMin, afParamMax, afParamIncrement, abIncludeInOptimization)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return MyBase.WarmupPeriod(afMaxParam)
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return MyBase.ValidParameters(sErrorDescription)
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase,
                            ByVal oIndicators As CIndicatorLibBase,
                            ByVal oPlot As CSystemPlotExBase,
                            ByVal oSignals As CVoteLineBase)

        Dim nStartRec As Integer = 0
        Dim nNumRec As Integer = oDP.NumRec
        Dim adDate() As Date = oDP.ArrDate
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim afClose() As Single = oDP.ArrClose
        Dim afVolume() As Single = oDP.ArrVolume
        ' The boundary parameter is zero-based and enuPeriodicity is offset by one, so a parameter
        ' of 0 maps to the member with value 1.
        Dim nBoundary As enuPeriodicity = CInt(mafParamValue(0) + 1)
        Dim nBoundaryPeriods As Integer = CInt(mafParamValue(1))
        Dim nMethod As Integer = CInt(mafParamValue(2))
        Dim nPeriods As Integer = CInt(mafParamValue(3))
        Dim fDeviations As Single = mafParamValue(4)
        ' Band selector: 1 is the VWAP, 2 the minus-1 band, 3 the plus-1 band and 4 all three. It
        ' also picks the entry-filter arrays.
        Dim nBand As Integer = CInt(mafParamValue(5))

        Dim afPivotValues() As Single = Nothing
        Dim afPivotLow1() As Single = Nothing
        Dim afPivotHigh1() As Single = Nothing

        indVWAPPivots(oDP, oIndicators, nStartRec, nNumRec, adDate, afHigh, afLow, afClose, afVolume, nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviations, nBand, afPivotValues, afPivotLow1, afPivotHigh1, True, CInt(mafParamValue(6)), manLineColor, manLineStyle, manLineWidth, oPlot)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase,
                                                ByVal oIndicators As CIndicatorLibBase,
                                                ByRef afLongIndicator() As Single,
                                                ByRef afShortIndicator() As Single,
                                                ByRef bSeperateArrays As Boolean) As Boolean

        Dim afPivotValues() As Single = Nothing
        Dim afPivotLow1() As Single = Nothing
        Dim afPivotHigh1() As Single = Nothing

        ' Plotting is off in the call below and no plot object is passed. oPlot is only used when
        ' bPlot is True, so only the return arrays are filled.
        Dim nIndicatorToReturn As Integer = CInt(mafParamValue(5))
        'Get raw data.
        If Not indVWAPPivots(oDP, oIndicators, 0, oDP.NumRec, oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, CType(CInt(mafParamValue(0) + 1), enuPeriodicity), CInt(mafParamValue(1)), CInt(mafParamValue(2)), CInt(mafParamValue(3)), mafParamValue(4), CInt(mafParamValue(5)), afPivotValues, afPivotLow1, afPivotHigh1, False, CInt(mafParamValue(6)), manLineColor, manLineStyle, manLineWidth, Nothing) Then Return False
        If nIndicatorToReturn = 1 Then
            afLongIndicator = afPivotValues
            afShortIndicator = afPivotValues
            bSeperateArrays = False
        ElseIf nIndicatorToReturn = 2 Then
            afLongIndicator = afPivotLow1
            afShortIndicator = afPivotLow1
            bSeperateArrays = False
        ElseIf nIndicatorToReturn = 3 Then
            afLongIndicator = afPivotHigh1
            afShortIndicator = afPivotHigh1
            bSeperateArrays = False
        Else
            afLongIndicator = afPivotLow1
            afShortIndicator = afPivotHigh1
            bSeperateArrays = True
        End If
        Return True
    End Function

    'This indicator plots pivots based daily vwap bands at the boundary determined by 'nBoundary' paramter.
    Public Shared Function indVWAPPivots(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal adDate As DateTime(), ByVal afHigh As Single(), ByVal afLow As Single(), ByVal afClose As Single(), ByVal afVolume As Single(), ByVal nBoundary As enuPeriodicity, ByVal nBoundaryPeriods As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer, ByVal fDeviations As Single, ByVal nBand As Integer, ByRef afPivotsVWAP As Single(), ByRef afPivotsL1 As Single(), ByRef afPivotsH1 As Single(), ByVal bPlot As Boolean, ByVal nLevelsToPlot As Integer, ByVal anLineColor As Integer(), ByVal anLineStyle As enuLineStyle(), ByVal anLineWidth As Short(), ByVal oPlot As CSystemPlotBase) As Boolean

        ' Fills three per-bar arrays with the levels carried over from the end of the previous
        ' session, and draws them if asked. Returns False before assigning the outputs if the
        ' range or the bands fail.
        Dim afPlotVWAP() As Single = Nothing
        Dim afPlotL1() As Single = Nothing
        Dim afPlotH1() As Single = Nothing
        Dim anPlotIndex() As Integer = Nothing
        Dim anBoundaryBars() As Integer = Nothing
        Dim nCurrentBarGroup As Integer
        Dim nTemp As Integer
        Dim nPlotIndex As Integer = 0

        Dim afBands(6)() As Single
        Dim fCurrentVWAP As Single = 0
        Dim fCurrentVWAPMinus1 As Single = 0
        Dim fCurrentVWAPPlus1 As Single = 0

        ' The requested range must fit inside the close series. For example, start 0 with 500
        ' records needs at least 500 closes.
        If afClose Is Nothing OrElse afClose.Length < nStartRec + nNumRec Then
            Return False
        End If

        'Create an array of price bars that detects each daily session and has the
        'the daily VWAP bands at the start of the day.
        If Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, nStartRec, nNumRec, nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviations, adDate, afHigh, afLow, afClose, afVolume, afBands(0), afBands(1), afBands(2), afBands(3), afBands(4), afBands(5), afBands(6), anBoundaryBars) Then
            Return False
        End If

        'Create return arrays.
        afPivotsVWAP = New Single(nStartRec + nNumRec - 1) {}
        ' The output arrays span index 0 to the end of the range, so they line up with the source
        ' series and entries before nStartRec stay 0.
        afPivotsL1 = New Single(nStartRec + nNumRec - 1) {}
        afPivotsH1 = New Single(nStartRec + nNumRec - 1) {}

        'Create temporary plotting arrays.  These will actually be smaller at the end but we create a
        'super-set array size to be safe.
        If bPlot Then
            afPlotVWAP = New Single(nStartRec + nNumRec - 1) {}
            afPlotL1 = New Single(nStartRec + nNumRec - 1) {}
            afPlotH1 = New Single(nStartRec + nNumRec - 1) {}
            anPlotIndex = New Integer(nStartRec + nNumRec - 1) {}
        End If

        'Start populating the plotting array with pivot values and indexes
        'for those boundaries within the plotting range.  We can look backwards 'n' number
        'of boundaries because we have an option to plot only 'nLevelsToPlot' levels and
        'we want to get the most recent pivots at the end of the array to detect and then
        'we can chop off the front of the array if more than 'nLevelsToPlot' levels are detected.
        'This will reduce clutter on the chart. Also we are starting to plot at the first bar
        'as an fext for the plot and at the last bar as well.
        afPivotsVWAP(0) = 0
        afPivotsL1(0) = 0
        afPivotsH1(0) = 0
        ' anBoundaryBars holds a session id per bar, and a new session starts wherever the id
        ' differs from the previous bar. Bars before the first change keep level 0, because the
        ' current values start at 0.
        nCurrentBarGroup = anBoundaryBars(nStartRec)
        For n As Integer = nStartRec + 1 To nStartRec + nNumRec - 1
            'The current bar is the last with the same session as the previous bar.
            If anBoundaryBars(n) <> nCurrentBarGroup Then
                'Get the current VWAP, VWAPMinus1 and VWAPPlus1 at the start of the current group
                'which is the end of the prior group.
                fCurrentVWAP = afBands(3)(n - 1)
                fCurrentVWAPMinus1 = afBands(2)(n - 1)
                fCurrentVWAPPlus1 = afBands(4)(n - 1)
                If bPlot Then
                    'These will be used to plot the pivots.
                    afPlotVWAP(nPlotIndex) = fCurrentVWAP
                    afPlotL1(nPlotIndex) = fCurrentVWAPMinus1
                    afPlotH1(nPlotIndex) = fCurrentVWAPPlus1
                    anPlotIndex(nPlotIndex) = n
                    nPlotIndex += 1
                End If
                nCurrentBarGroup = anBoundaryBars(n)
            End If
            'Populate the return arrays (will be right padded with 0's)--these will be used to calculate vote.
            afPivotsVWAP(n) = fCurrentVWAP
            afPivotsL1(n) = fCurrentVWAPMinus1
            afPivotsH1(n) = fCurrentVWAPPlus1
        Next

        If bPlot AndAlso nPlotIndex > 0 Then

            'Extend the pivots to the end of the chart and perhaps beyond if we plot the 1-diviation boundary
            'can look backwards 'n' number of boundaries.  We can look backwards 'n' number
            'of boundaries because we have an option to plot only 'nLevelsToPlot' levels and
            'we want to get the most recent pivots at the end of the array to detect and then
            'we can chop off the front of the array if more than 'nLevelsToPlot' levels are detected.
            If anPlotIndex(nPlotIndex - 1) < nStartRec + nNumRec - 1 Then
                ' Repeats the last level with the final bar as its end point, so the newest pivot
                ' reaches the right edge and still gets a segment. There is room for this point
                ' because at most nNumRec - 1 changes are recorded.
                afPlotVWAP(nPlotIndex) = afPlotVWAP(nPlotIndex - 1)
                afPlotL1(nPlotIndex) = afPlotL1(nPlotIndex - 1)
                afPlotH1(nPlotIndex) = afPlotH1(nPlotIndex - 1)
                anPlotIndex(nPlotIndex) = nStartRec + nNumRec - 1
                nPlotIndex += 1
            End If

            'Find the start position in the plot array to
            'restict the number of plotted levels to a user-defined level to avoid clutter on
            'the chart.
            nTemp = nPlotIndex - nLevelsToPlot - 1
            ' Keeps the newest nLevelsToPlot segments. For example, 6 points and 3 levels give
            ' nTemp 2, which draws segments 2, 3 and 4. More levels than segments clamps to 0 and
            ' draws all of them, and 0 levels draws nothing.
            If nTemp < 0 Then nTemp = 0

            ' Stops at nPlotIndex - 2 because each segment ends at the next point, so the last
            ' point is only an end.
            For n As Integer = nTemp To nPlotIndex - 2
                'Only plot those bands user has selected to see.
                If nBand = 4 OrElse nBand = 1 Then
                    ' Both ends share one price, so each level is a flat segment from its session
                    ' start to the next one.
                    oPlot.PlotPriceLine(anPlotIndex(n), afPlotVWAP(n), anPlotIndex(n + 1), afPlotVWAP(n), anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
                If nBand = 4 OrElse nBand = 2 Then
                    oPlot.PlotPriceLine(anPlotIndex(n), afPlotL1(n), anPlotIndex(n + 1), afPlotL1(n), anLineColor(1), anLineStyle(1), anLineWidth(1))
                End If
                If nBand = 4 OrElse nBand = 3 Then
                    oPlot.PlotPriceLine(anPlotIndex(n), afPlotH1(n), anPlotIndex(n + 1), afPlotH1(n), anLineColor(2), anLineStyle(2), anLineWidth(2))
                End If
            Next
        End If
        Return True
    End Function

    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
