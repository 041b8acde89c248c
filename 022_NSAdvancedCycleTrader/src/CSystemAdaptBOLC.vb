' Builds an adaptive Bollinger band crossover system for price charts: the constructor registers
' three parameters, three plot lines and optimization ranges with the base class. CreateSignals
' and CreatePlot both call RunSignals. RunSignals computes an adaptive moving average of the close
' and an adaptive deviation around it, then passes both to GenerateSignalsBOLC. That routine
' builds the upper and lower bands, using Single.MinValue to mark bars with no value, and adds a
' buy or sell when price pokes outside a band and later comes back inside. Drawing happens only on
' the CreatePlot path, after the signals have been added.
Option Explicit On
Imports System.Drawing
Imports CallaRo

Public Class CSystemAdaptBOLC
    Inherits CSystemBase

    ''' <summary>
    ''' Each parameter array below is indexed by the same slot: 0 Min Periods, 1 Max Periods, 2
    ''' Deviations. Every array therefore needs three entries in that order, because RunSignals and
    ''' WarmupPeriod read values back by these indexes.
    ''' </summary>
    Public Sub New()

        Dim sDescription As String
        Dim aclrLineColors() As Color
        Dim aenuLineStyle(2) As enuLineStyle
        Dim asParamNames() As String
        Dim aenuParams() As enuParamType
        Dim afMaxValue() As Single
        Dim afMinValue() As Single
        Dim afDefaultValue() As Single
        Dim afStepValue() As Single
        Dim abOptimized() As Boolean

        sDescription = TL("Adaptive Bollinger Bands are formed by two lines drawn one standard deviation of price " +
                            "above and below the adaptive exponential moving average of the close. The bands expand " +
                            "and contract as volatility increases and decreases.  The Adaptive Bollinger Band Crossover " +
                            "system generates buy and sell signals when price moves outside the bands, then " +
                            "closes within them.")

        ' Index 0 is the midband, and 1 and 2 are the upper and lower bands. RunSignals draws each
        ' line with the manLineColor, manLineStyle and manLineWidth entry at the same index.
        ReDim aclrLineColors(2)
        aclrLineColors(0) = Color.DarkGray
        aclrLineColors(1) = Color.Green
        aclrLineColors(2) = Color.Green

        asParamNames = New String() {"Min Periods",
                                     "Max Periods",
                                     "Deviations"}
        ReDim aenuParams(2)
        aenuParams(0) = enuParamType.Periods
        aenuParams(1) = enuParamType.Periods
        aenuParams(2) = Nothing

        ReDim afDefaultValue(2)
        afDefaultValue(0) = 6          ' min periods
        afDefaultValue(1) = 50         ' max periods
        afDefaultValue(2) = 2          ' deviations

        ReDim afMinValue(2)
        afMinValue(0) = 5          ' min periods
        afMinValue(1) = 10         ' max periods
        afMinValue(2) = 1          ' deviations

        ReDim afMaxValue(2)
        afMaxValue(0) = 21      ' min periods
        afMaxValue(1) = 100     ' max periods
        afMaxValue(2) = 3       ' deviations

        ReDim afStepValue(2)
        afStepValue(0) = 4       ' min periods
        afStepValue(1) = 8       ' max periods
        ' With a range of 1 to 3 and a step of 0.5, the deviations slot covers 1, 1.5, 2, 2.5 and
        ' 3; it is the only slot flagged for optimization.
        afStepValue(2) = 0.5F    ' deviations

        ReDim abOptimized(2)
        abOptimized(0) = False
        abOptimized(1) = False
        abOptimized(2) = True

        ' initialize common properties
        InitializeSystem(enuSystemClass.Overlay)
        InitializeDescription("Adaptive Bollinger Band Crossover", "ABOL-C", sDescription)

        'initialize display settings
        InitializeDisplaySettings(3,
                                  Nothing,
                                  aclrLineColors,
                                  aenuLineStyle,
                                  Nothing)
        ' initialize parameters
        InitializeParameters(asParamNames.Length, asParamNames, aenuParams, afDefaultValue)

        InitializeOptimization(afMinValue, afMaxValue, afStepValue, abOptimized)

    End Sub

    ''' <summary>
    ''' Returns the value at index 1 of afMaxParm, the Max Periods slot, as the warm-up bar count; a
    ''' Max Periods of 100 gives 100 bars.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' return maxperiods warmup
        WarmupPeriod = CInt(afMaxParm(1))
    End Function

    ''' <summary>
    ''' Computes signals for the given range without drawing; oPlot is passed as Nothing because
    ''' bPlot False keeps RunSignals from using it.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer,
                                       ByVal lEndRec As Integer,
                                       ByVal oDP As CNSDPBase,
                                       ByVal oSignals As CSignalsBase,
                                       ByVal oIndicators As CIndicatorLibBase)
        ' generate signals
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    ''' <summary>
    ''' Recomputes over every record, 0 to NumRec - 1, and draws, so the plotted bands and markers
    ''' come from the same calculation as the signals.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase,
                                    ByVal oSignals As CSignalsBase,
                                    ByVal oIndicators As CIndicatorLibBase,
                                    ByVal oPlot As CSystemPlotBase)
        ' plot
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    ''' <summary>
    ''' Shared worker for both entry points: it reads the parameters, checks the range, runs the two
    ''' adaptive calculations, generates signals and, when bPlot is True, draws. A failed check or a
    ''' False library result ends it early, with no signals and no drawing.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer,
                           ByVal lEndRec As Integer,
                           ByVal oDP As CNSDPBase,
                           ByVal oSignals As CSignalsBase,
                           ByVal oIndicators As CIndicatorLibBase,
                           ByVal oPlot As CSystemPlotBase,
                           ByVal bPlot As Boolean)

        ' indicator calculations and signal generation

        Dim lPeriodType As Integer
        Dim lMaxPeriods As Integer
        Dim fDeviations As Single
        Dim afMidBand As Single()
        Dim afAvgDev As Single()
        Dim afUpper As Single()
        Dim afLower As Single()

        Dim lBars As Integer
        Dim lDataStream As Integer
        Dim lMidBandPlotStart As Integer
        Dim lUpperPlotStart As Integer
        Dim lLowerPlotStart As Integer
        Dim oADXL As CAdaptiveIndicatorLib


        ' save parameters as local variables for code clarity
        lPeriodType = CInt(mafParamValue(0))
        ' lPeriodType above holds slot 0, the Min Periods value, and is passed with lMaxPeriods to
        ' both adaptive calls.
        lMaxPeriods = CInt(mafParamValue(1))
        fDeviations = mafParamValue(2)

        ' calculate bars to process
        lBars = lEndRec - lStartRec + 1

        ' validate enough bars to perform calculations
        If lBars <= 0 Or lBars < lMaxPeriods Or lMaxPeriods < 1 Then Exit Sub

        ' Reached only when Max Periods is positive and the range holds at least that many bars.
        ' For example, 60 bars with Max Periods 50 continue, while 40 bars exit here.
        oADXL = New CAdaptiveIndicatorLib
        With oADXL

            ' afMidBand and afAvgDev start as Nothing and must be filled by these calls. The
            ' deviation call takes the midband as input, so the average has to be computed first.
            If Not .indAdaptExpMovAvg(lStartRec, lBars, lPeriodType, lMaxPeriods, oDP.ArrClose, afMidBand) Then Exit Sub
            If Not .indAdaptDev(lStartRec, lBars, oDP.ArrClose, afMidBand, lPeriodType, lMaxPeriods, afAvgDev) Then Exit Sub


        End With
        oADXL = Nothing

        ' add code to generate signals
        ' this is function to generate signals
        GenerateSignalsBOLC(lMaxPeriods,
                            lStartRec,
                            lEndRec,
                            fDeviations,
                            oDP.ArrHigh,
                            oDP.ArrLow,
                            afMidBand,
                            afAvgDev,
                            afUpper,
                            afLower,
                            oSignals)

        If bPlot Then

            lDataStream = 0

            ' plot indicator lines

            lMidBandPlotStart = lStartRec + lMaxPeriods
            ' lDataStream is 0, so both bands start at lStartRec and their warm-up entries hold
            ' Single.MinValue, while the midband starts lMaxPeriods bars later.
            lUpperPlotStart = lStartRec + lDataStream
            lLowerPlotStart = lStartRec + lDataStream

            ' draw midband (moving average)
            oPlot.PlotPriceIndicator(lMidBandPlotStart, lEndRec, afMidBand, manLineColor(0), manLineStyle(0), manLineWidth(0))
            'draw upper band
            oPlot.PlotPriceIndicator(lUpperPlotStart, lEndRec, afUpper, manLineColor(1), manLineStyle(1), manLineWidth(1))
            ' draw lower band
            oPlot.PlotPriceIndicator(lLowerPlotStart, lEndRec, afLower, manLineColor(2), manLineStyle(2), manLineWidth(2))

            ' plot signals
            oPlot.PlotVolumeSignals(oSignals)

        End If

    End Sub

    ''' <summary>
    ''' afDest1 is the midband and afDest2 the deviation. afDest3 and afDest4 receive the upper and
    ''' lower bands, which are allocated here and handed back ByRef, and lPeriods is the Max Periods
    ''' value. Bought and Sold markers are placed at the midband value.
    ''' </summary>
    Private Shared Sub GenerateSignalsBOLC(ByVal lPeriods As Integer,
                                           ByVal lStartRec As Integer,
                                           ByVal lEndRec As Integer,
                                           ByVal fDeviations As Single,
                                           ByVal afHigh() As Single,
                                           ByVal afLow() As Single,
                                           ByRef afDest1() As Single,
                                           ByRef afDest2() As Single,
                                           ByRef afDest3() As Single,
                                           ByRef afDest4() As Single,
                                           ByVal oSignals As CSignalsBase)

        Dim n As Integer

        ' Both band arrays cover indexes 0 to lEndRec; entries below lStartRec are never written
        ' and stay zero.
        ReDim afDest3(lEndRec)
        ReDim afDest4(lEndRec)

        ' The first lPeriods - 1 bars of the range get the Single.MinValue marker; with lStartRec
        ' 0 and lPeriods 50, that is bars 0 to 48.
        For n = lStartRec To lEndRec
            If n < lStartRec + lPeriods - 1 Then
                ' warm-up period
                afDest3(n) = Single.MinValue
                afDest4(n) = Single.MinValue
            End If
        Next

        ' A marker in the midband or deviation carries through to both bands. Otherwise, with
        ' midband 100, deviation 2 and fDeviations 2, the bands are 104 and 96.
        For n = lStartRec + lPeriods - 1 To lEndRec
            If (afDest2(n) = Single.MinValue OrElse afDest1(n) = Single.MinValue) Then
                afDest3(n) = Single.MinValue
                afDest4(n) = Single.MinValue
            Else
                ' add upper bolinger band
                afDest3(n) = afDest1(n) + (fDeviations * afDest2(n))
                ' add lower bolinger band
                afDest4(n) = afDest1(n) - (fDeviations * afDest2(n))
            End If
        Next

        ' find first data point
        Dim lLong As Integer
        Dim lShort As Integer

        ' Starts one bar past the first band value and stops at the first bar whose lower band is
        ' real. If none is found, n ends at lEndRec + 1 and the loop below never runs.
        For n = lStartRec + lPeriods To lEndRec
            ' if data exists
            If Not afDest4(n) = Single.MinValue Then Exit For
        Next

        ' Both flags start clear, so no signal can occur until a high or low has first gone
        ' outside a band.
        lLong = 0
        lShort = 0

        Do Until n > lEndRec

            'Short Signals
            If afHigh(n) > afDest3(n) Then
                ' lLong is set when the high pierces the upper band, and it stays set until a Sold
                ' signal clears it.
                lLong = 1
            End If
            'Long signals
            If afLow(n) < afDest4(n) Then
                ' lShort is set when the low pierces the lower band, and it stays set until a
                ' Bought signal clears it; one bar can set both flags.
                lShort = 1
            End If

            'Buy when it falls back into lower band
            If lShort <> 0 AndAlso afLow(n) > afDest4(n) Then
                ' The piercing test and this test are strict opposites, so a buy never comes on
                ' the bar that set lShort. For example, a low of 95 under a lower band of 96 sets
                ' the flag, and a later low of 97 adds Bought at that bar's midband.
                oSignals.AddSignalToPlot(enuSignals.Bought,
                                         n,
                                         afDest1(n),
                                         enuPCDChartZone.ZonePriceChart)
                lShort = 0
                ' Sell when it rises back into upper band 
            ElseIf lLong <> 0 AndAlso afHigh(n) < afDest3(n) Then
                ' ElseIf gives the buy priority, so a bar meeting both re-entry tests adds only
                ' Bought and leaves lLong set for a later bar.
                oSignals.AddSignalToPlot(enuSignals.Sold,
                                         n,
                                         afDest1(n),
                                         enuPCDChartZone.ZonePriceChart)
                lLong = 0
            End If

            n += 1
        Loop

    End Sub

End Class
