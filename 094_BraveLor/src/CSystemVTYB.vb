' Makes volatility breakout signals from two bands that the indicator library builds around price.
' CreateSignals and CreatePlot both go through RunSignals, which first checks that the range is
' longer than the period parameter. GenerateSignalsVTYB then fills the two band arrays and a range
' array and adds a buy or sell on each bar whose close lies at or beyond a band. In plot mode
' RunSignals draws both bands on the price chart and then the signals.
Option Strict Off
Option Explicit On

'********************************************************************************
' System:  Volatility Breakout
'********************************************************************************

Public Class CSystemVTYB
    Inherits CallaRo.CSystemBase

    ''' <summary>
    ''' There are two parameters: index 0 is the band period, and index 1 is the range value, which
    ''' is passed unchanged to the indicator library.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim alLColor(1) As System.Drawing.Color
        Dim alLStyle(1) As CallaRo.enuLineStyle
        Dim astrLName(1) As String
        Dim aenmLParam(1) As CallaRo.enuParamType
        Dim alLParamInitial(1), alLParamStart(1), alLParamLimit(1), alLParamIncrem(1) As Single
        Dim abLParamEnabled(1) As Boolean
        Dim alDisplayParamStart(1), alDisplayParamLimit(1) As Single


        sDescription = "The VTY-B system isolates breakout opportunities.  The system uses volatility bands based on a percentage of the market's average true range. A buy signal occurs when price closes above the volatility bands and a sell signal occurs when price closes below the bands."


        '##LINE COLORS    
        alLColor(0) = System.Drawing.Color.Green
        alLColor(1) = System.Drawing.Color.Green

        '##LINE NAMES
        'DISPLAY NAMES FOR LINES
        astrLName(0) = "Periods"
        astrLName(1) = "Range"
        '##LINE PARAMATERS 
        aenmLParam(0) = CallaRo.enuParamType.LENGTH

        ' The period defaults to 4 and is optimized over 1, 3, 5, 7 and 9.
        alLParamInitial(0) = 4 '#SET INITIAL VALUE OF PARAMATER
        alLParamStart(0) = 1 '#SET LOW RANGE FOR OPTIMIZATION TO OCCUR #
        alLParamLimit(0) = 9 '#SET HIGH RANGE FOR OPTIMIZATION TO OCCUR #
        alLParamIncrem(0) = 2 '#SET STEP
        abLParamEnabled(0) = True '# ENABLES THE PARAMATER

        ' The range defaults to 80 and is optimized from 40 to 140 in steps of 20, while the
        ' display allows up to 200.
        alLParamInitial(1) = 80
        alLParamStart(1) = 40
        alLParamLimit(1) = 140
        alLParamIncrem(1) = 20
        abLParamEnabled(1) = True

        alDisplayParamStart(0) = 3
        alDisplayParamStart(1) = 40

        alDisplayParamLimit(0) = 30
        alDisplayParamLimit(1) = 200


        InitializeSystem(CallaRo.enuSystemClass.TREND_FOL_LONG_SHORT)

        InitializeDescription("Volatility Breakout", "VTY-B", sDescription)
        ' There are two display lines, one for each band.
        InitializeDisplaySettings(2, Nothing, alLColor, alLStyle, Nothing)
        InitializeParameters(2, astrLName, aenmLParam, alLParamInitial) ' PARAMeter SETTINGS
        InitializeParameterDisplaySettings(alDisplayParamStart, alDisplayParamLimit, Nothing, Nothing, Nothing, Nothing)   'Parameter options
        InitializeOptimization(alLParamStart, alLParamLimit, alLParamIncrem, abLParamEnabled)   'Optimization ranges

    End Sub


    ''' <summary>
    ''' Returns one bar more than the longest period. With the period limit of 9, that is 10.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        'NOTE: The generalized signal procedure is set up to output values to the WarmupPeriod parameter.
        'We will use this value to determine how many records to skip before doing any generic output for this signal.

        WarmupPeriod = CInt(afMaxParm(0)) + 1

    End Function


    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

        ' The plot pass covers every record from 0 to NumRec - 1.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub


    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)

        Dim lPeriods, lLookbackPeriod As Integer
        Dim af1(), af2(), fRange() As Single

        lPeriods = CInt(mafParamValue(0))

        lLookbackPeriod = lEndRec - lStartRec + 1

        ' There must be more bars than the period, so the default of 4 needs at least 5 records.
        If lLookbackPeriod <= 0 Or lLookbackPeriod <= lPeriods Then
            Exit Sub
        End If

        '** Run Volatility Breakout
        If Not GenerateSignalsVTYB(lPeriods, lStartRec, lEndRec, mafParamValue(1), af1, af2, fRange, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oSignals, oIndicators) Then
            Exit Sub
        End If

        '** Plot lines
        If bPlot Then
            ' Bands are drawn starting one bar after the first bar checked for signals, lStartRec
            ' + lPeriods.
            oPlot.PlotPriceIndicator(lStartRec + lPeriods + 1, lEndRec, af1, manLineColor(0), manLineStyle(0), manLineWidth(0))
            oPlot.PlotPriceIndicator(lStartRec + lPeriods + 1, lEndRec, af2, manLineColor(1), manLineStyle(1), manLineWidth(1))
            '* Plot volume signals
            oPlot.PlotVolumeSignals(oSignals)
        End If

    End Sub


    ''' <summary>
    ''' Returns False only when the band indicator fails. Otherwise it returns True after the scan,
    ''' even when no signal fires. The three ByRef arrays are filled by the indicator, and the
    ''' caller reuses them for plotting.
    ''' </summary>
    Private Shared Function GenerateSignalsVTYB(ByVal lPeriods As Integer, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fRange As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afRange() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase) As Boolean

        Dim lCurrRec As Integer

        If Not oIndicators.indVolatilityBreakoutRange(lStartRec, lEndRec - lStartRec + 1, afHigh, afLow, afClose, lPeriods, fRange, afDest1, afDest2, afRange) Then
            Return False
        End If

        ' Every bar beyond a band gets a signal, not only the bar that crosses it. A run of closes
        ' at or above the first band therefore gives a run of buys.
        For lCurrRec = lStartRec + lPeriods To lEndRec

            '* Check for buy signal
            If afClose(lCurrRec) >= afDest1(lCurrRec) Then
                ' Buy is tested first, so a close at or beyond both bands adds only a buy. Each
                ' signal is placed at the band value in the main price zone.
                oSignals.AddSignalToPlot(CallaRo.enuSignals.BUY, lCurrRec, afDest1(lCurrRec), CallaRo.enuPCDChartZone.MAIN_RANGE)
            ElseIf afClose(lCurrRec) <= afDest2(lCurrRec) Then
                ' The sell uses the second band both as its threshold and as the point where it is
                ' placed.
                oSignals.AddSignalToPlot(CallaRo.enuSignals.SELL, lCurrRec, afDest2(lCurrRec), CallaRo.enuPCDChartZone.MAIN_RANGE)
            End If
        Next lCurrRec

        Return True

    End Function

End Class
