' Compares the charted instrument's percentage return over a set number of bars with that of a
' fixed comparison symbol, loaded as a second data set at the same periodicity and compression.
' RunSignals builds both return series and forms a band of plus and minus the threshold around the
' comparison return. It signals a long entry when the charted return crosses above the upper edge
' while the comparison return is positive. It signals a short when the charted return crosses
' below the lower edge while the comparison return is negative. The same routine serves the signal
' scan and, with bPlot set, draws the band, both returns and the signals.
Imports System.Drawing
Imports CallaRo
Imports CallaRo.modBaseFunctions
Public Class CSystemGRPOP
    Inherits CSystemBase
    '-----------------------------------------------------------------------------------
    ' PURPOSE: calculates the entry levels for a group traders Out Perform  method
    '
    ' CALLS : Indicator library, Trading signals class, plot sys class
    '------------------------------------------------------------------------------------
    Private Const mnPARAM_PERIOD As Integer = 0
    Private Const mnPARAM_THRESH As Integer = 1
    Private Const mnPARAM_SYMBOL As Integer = 2

    Public Sub New()

        Dim sDescription As String = "The Group Trader Out Perform System"
        ' Display slots 0 to 3 are drawn in this order by RunSignals: upper band edge,
        ' comparison-symbol return, charted return, lower band edge.
        Dim str As String() = New String() {"Long Threshold", "Reference Return", "Symbol Return", "Short Threshold"}
        Dim alLineColor As Color() = New Color() {Color.DarkGray, Color.Red, Color.Blue, Color.DarkGray}
        Dim aenLineStyle As enuLineStyle() = New enuLineStyle(3) {}
        Dim parLabels As String() = New String() {"Periods", "Threshold"}
        Dim parTypes As enuParamType() = New enuParamType() {enuParamType.Int, enuParamType.Int}
        ' Defaults are a 10-bar return window and a threshold of 2 percentage points.
        Dim parValues As Single() = New Single() {10, 2}
        Dim minValue As Single() = New Single() {1, 0}
        Dim maxValue As Single() = New Single() {99, 10}
        Dim increm As Single() = New Single() {10, 2}
        ' Only the period is flagged for optimization, over 1 to 99 in steps of 10.
        Dim bCanOpt As Boolean() = New Boolean() {True, False}
        Dim minVal As Single() = New Single() {1, 0}
        Dim maxVal As Single() = New Single() {99, 20}

        MyBase.InitializeSystem(enuSystemClass.Momentum)
        MyBase.InitializeDescription("Group Out Perform", "GRP-OP", sDescription)
        MyBase.InitializeDisplaySettings(alLineColor.Length, str, alLineColor, aenLineStyle, Nothing)
        MyBase.InitializeParameters(parLabels.Length, parLabels, parTypes, parValues)
        MyBase.InitializeParameterDisplaySettings(minVal, maxVal, Nothing, Nothing, Nothing, Nothing)
        MyBase.InitializeOptimization(minValue, maxValue, increm, bCanOpt)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' One bar beyond the period is needed: each return looks nPeriod bars back, and the
        ' crossing test also reads the bar before.
        Return CInt(afMaxParm(0)) + 1
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Int32, ByVal lEndRec As Int32, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Int32, ByVal lEndRec As Int32, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)

        ' dimension the indicator variables
        Dim nPeriod As Integer
        Dim nThreshold As Integer
        Dim sSymbol As String
        Dim lNum As Integer

        ' declare the local variables for the signals calcs
        Dim j As Integer
        Dim afSymEntry() As Single        ' upper entry level
        Dim afRefEntry() As Single        ' lower entry level
        Dim afSymClose() As Single        ' closes of the comparison symbol
        Dim afSymReturn() As Single       ' return of the comparison symbol
        Dim afRefReturn() As Single       ' return of the charted data
        Dim afPlotLow() As Single
        Dim afPlotHigh() As Single

        Dim nStartRecDP2 As Integer           ' first valid return  index
        Dim nEndRecDP2 As Integer             ' last valid return index
        Dim oDP2 As CNSDPBase

        ' retrive the parameters
        nPeriod = CInt(mafParamValue(mnPARAM_PERIOD))
        nThreshold = CInt(mafParamValue(mnPARAM_THRESH))
        sSymbol = "$SPX"

        lNum = lEndRec - lStartRec + 1

        ' Empty ranges and periods below 1 end the run before any array is sized; the checks below
        ' reject negative record indexes.
        If lNum <= 0 Or nPeriod < 1 Then Exit Sub

        If lEndRec < 0 Then
            Exit Sub
        ElseIf lStartRec < 0 Then
            Exit Sub
        ElseIf lStartRec > lEndRec Then
            Exit Sub
        End If

        ' All work arrays are indexed by absolute record number, so they are sized to lEndRec + 1,
        ' and entries before lStartRec + nPeriod stay zero.
        ReDim afSymClose(lEndRec)
        ReDim afSymReturn(lEndRec)
        ReDim afRefReturn(lEndRec)
        ReDim afSymEntry(lEndRec)
        ReDim afRefEntry(lEndRec)
        ReDim afPlotLow(lEndRec)
        ReDim afPlotHigh(lEndRec)

        ' The comparison series is requested with the chart's own periodicity and compression; a
        ' missing or empty result ends the run without signals.
        oDP2 = oDP.GetDPEx(sSymbol, "US", "", CType(3, enuSymbolType), oDP.Periodicity, oDP.Compression)

        If IsNothing(oDP2) Then Exit Sub

        If oDP2.NumRec <= 0 Then Exit Sub

        afSymClose = oDP2.ArrClose()
        ' ReDim Preserve cuts or zero-pads the comparison closes to the chart's length, and the
        ' loops pair the two series by record index, not by date. A padded zero leaves the return
        ' at 0 when it is the base close and gives -100 when it is the current close.
        ReDim Preserve afSymClose(lEndRec)
        ' Returns begin nPeriod bars into the range so that j - nPeriod never falls below
        ' lStartRec.
        nStartRecDP2 = lStartRec + nPeriod

        ' set the start dates
        nEndRecDP2 = lEndRec

        'compute the return for both reference and individual line
        For j = nStartRecDP2 To nEndRecDP2
            ' Symbol return
            If afSymClose(j - nPeriod) <> 0 Then
                ' Percent change over nPeriod bars: a close of 110 against 100 ten bars earlier
                ' gives 10. A zero base close skips the division and leaves the return at 0.
                afSymReturn(j) = (afSymClose(j) - afSymClose(j - nPeriod)) * 100 / (afSymClose(j - nPeriod))
            End If

            ' reference return
            If oDP.ArrClose()(j - nPeriod) <> 0 Then
                afRefReturn(j) = (oDP.ArrClose()(j) - oDP.ArrClose()(j - nPeriod)) * 100 / oDP.ArrClose()(j - nPeriod)
            End If
        Next j

        ' get the entry return
        For j = nStartRecDP2 To nEndRecDP2
            ' Both band edges sit around the comparison return: with a comparison return of 3 and
            ' a threshold of 2, the upper edge is 5 and the lower is 1.
            afSymEntry(j) = afSymReturn(j) + nThreshold
            afRefEntry(j) = afSymReturn(j) - nThreshold
        Next j

        ' generate the signals on entry levels
        For j = nStartRecDP2 + 1 To nEndRecDP2

            ' Generate buy signals
            If afRefReturn(j) > afSymEntry(j) AndAlso afSymReturn(j) > 0 Then
                ' The scan starts one bar after the first return so j - 1 already holds computed
                ' values. A long needs a strict cross: the previous charted return below the upper
                ' edge and the current one above it. Equal values on either bar give no signal,
                ' and staying above after the cross adds nothing.
                If afRefReturn(j - 1) < afSymEntry(j - 1) Then
                    ' The signal is placed at the charted return value, in chart zone -2.
                    oSignals.AddSignalToPlot(enuSignals.EnterLongStop, j, afRefReturn(j), CType(-2, enuPCDChartZone))

                End If
                ' Generate Sell Signals  
            ElseIf afRefReturn(j) < afRefEntry(j) AndAlso afSymReturn(j) < 0 Then
                ' Mirrors the long case: a cross below the lower edge counts only while the
                ' comparison return is negative, and a previous value equal to the edge gives no
                ' signal.
                If afRefReturn(j - 1) > afRefEntry(j - 1) Then
                    oSignals.AddSignalToPlot(enuSignals.EnterShortStop, j, afRefReturn(j), CType(-2, enuPCDChartZone))

                End If
            End If
        Next j

        ' ============ Plot the Return if asked to ========================
        If bPlot = True Then
            ' create the arrays within the plotting program
            j = GetStartIndex(afRefReturn)
            ' Plot bounds take, bar by bar, the smaller of lower edge and charted return and the
            ' larger of upper edge and charted return. The four lines then start at lStartRec plus
            ' the index GetStartIndex returns for the charted return series.
            afPlotLow = oIndicators.indMinArray(lStartRec, lNum, afRefEntry, afRefReturn)
            afPlotHigh = oIndicators.indMaxArray(lStartRec, lNum, afSymEntry, afRefReturn)

            ' Scaling is set before any line is drawn, and the same low and high arrays are passed
            ' to every line and to the signals so they share one range.
            oPlot.PlotFullScaleAuto(afPlotLow, afPlotHigh)
            ' created signals
            oPlot.PlotFullIndicator(lStartRec + j, lEndRec, afSymEntry, manLineColor(0), manLineStyle(0), manLineWidth(0), _
                                afPlotLow, afPlotHigh)
            oPlot.PlotFullIndicator(lStartRec + j, lEndRec, afSymReturn, manLineColor(1), manLineStyle(1), manLineWidth(1), _
                                afPlotLow, afPlotHigh)
            oPlot.PlotFullIndicator(lStartRec + j, lEndRec, afRefReturn, manLineColor(2), manLineStyle(2), manLineWidth(2), _
                                afPlotLow, afPlotHigh)
            oPlot.PlotFullIndicator(lStartRec + j, lEndRec, afRefEntry, manLineColor(3), manLineStyle(3), manLineWidth(3), _
                                afPlotLow, afPlotHigh)

            oPlot.PlotFullSignals(oSignals, afPlotLow, afPlotHigh)

        End If
    End Sub

End Class
