Imports System.Drawing
Imports CallaRo

''' <summary>
''' Three Outside: a bar against the prior direction, then a bar whose open and close enclose
''' it, confirmed by a third bar in the new direction that closes beyond the second.
''' </summary>
Public Class CSystemCNTO
    Inherits CSystemBase

    Public Sub New()
        Dim sDesc As String
        sDesc = "The Three Outside is an extension of the Engulfing Lines pattern.  A third bar is awaited for and used as confirmation of the actual reversal. The CN-TO system generates signals whenever seen."
        ' Initialize base variables
        Call InitializeSystem(enuSystemClass.GRAPHICAL_REPRESENT)
        ' Initialize Description properties
        Call InitializeDescription("Candle Pattern: Three Outside", "CN-TO", sDesc)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Three Outside Candle Pattern"
        End Get
    End Property

    ''' <summary>
    ''' 4 matches the offset the scan loop starts from.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Don't try to run this until we are at least 3 bars into the database
        WarmupPeriod = 4
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
        ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Plotting only regenerates signals over all records, because these systems draw no
        ' lines. With no records the end is -1 and RunSignals returns at once.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals)
    End Sub

    Private Shared Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase)
        Dim lRec As Integer
        Dim sThis As Single
        Dim sPrev As Single
        Dim s2Prev As Single
        Dim sThisBody As Single
        Dim sThisRange As Single
        Dim sThisUShadow As Single
        Dim sPrevUShadow As Single
        Dim s2PrevUShadow As Single
        Dim sThisLShadow As Single
        Dim sPrevLShadow As Single
        Dim s2PrevLShadow As Single

        Dim afThisClose() As Single
        Dim afThisOpen() As Single
        Dim afThisHigh() As Single
        Dim afThisLow() As Single

        If lEndRec < lStartRec Then Exit Sub

        afThisClose = oDP.ArrClose
        afThisOpen = oDP.ArrOpen
        afThisHigh = oDP.ArrHigh
        afThisLow = oDP.ArrLow

        ' Scanning starts four records after lStartRec, so the first four requested records
        ' never get a signal. The pattern reads back only to lRec - 2.
        For lRec = lStartRec + 4 To lEndRec
            Call CandleMeasurements(afThisOpen, afThisClose, afThisHigh, afThisLow, sThis, sPrev, s2Prev, sThisBody, sThisRange, sThisUShadow, sPrevUShadow, s2PrevUShadow, sThisLShadow, sPrevLShadow, s2PrevLShadow, lRec)
            ' Only the signs from CandleMeasurements are used: s2Prev must be opposite to
            ' sPrev, and sThis must match sPrev.
            If s2Prev < 0 And sPrev > 0 And sThis > 0 Then
                ' Bar lRec - 1's open and close lie strictly outside both ends of bar lRec -
                ' 2's. Equal prices do not count.
                If afThisOpen(lRec - 2) < afThisClose(lRec - 1) And afThisClose(lRec - 2) > afThisOpen(lRec - 1) Then
                    ' Confirmation means the third bar closes strictly above the enclosing
                    ' bar's close. The sell side below mirrors this.
                    If afThisClose(lRec) > afThisClose(lRec - 1) Then
                        ' We have a signal
                        Call oSignals.AddSignal(enuSignals.BUY, lRec)
                    End If
                End If
            ElseIf s2Prev > 0 And sPrev < 0 And sThis < 0 Then
                If afThisOpen(lRec - 2) > afThisClose(lRec - 1) And afThisClose(lRec - 2) < afThisOpen(lRec - 1) Then
                    If afThisClose(lRec) < afThisClose(lRec - 1) Then
                        ' We have a signal
                        Call oSignals.AddSignal(enuSignals.SELL, lRec)
                    End If
                End If
            End If
        Next lRec

    End Sub

End Class

''' <summary>
''' Three bars of the same sign. Each one closes and opens beyond the last and opens between the
''' previous bar's open and close, and each has a short shadow on its closing side.
''' </summary>
Public Class CSystemCNTSC
    Inherits CSystemBase


    Public Sub New()
        Dim sDesc As String
        sDesc = "The Three White Sodliers/Black Crows is a reversal pattern identified by three consecutive bars with close prices that suggest future market strength. The CN-TSC system generates signals whenever seen."
        ' Initialize base variables
        Call InitializeSystem(enuSystemClass.GRAPHICAL_REPRESENT)
        ' Initialize Description properties
        Call InitializeDescription("Candle Pattern: Three White Soldiers/Black Crows", "CN-TSC", sDesc)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Three White Soldiers/Black Crows Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Don't try to run this until we are at least 3 bars into the database
        WarmupPeriod = 7
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
        ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals)
    End Sub

    Private Shared Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase)
        Dim lRec As Integer
        Dim sThis As Single
        Dim sPrev As Single
        Dim s2Prev As Single
        Dim sThisBody As Single
        Dim sThisRange As Single
        Dim sThisUShadow As Single
        Dim sPrevUShadow As Single
        Dim s2PrevUShadow As Single
        Dim sThisLShadow As Single
        Dim sPrevLShadow As Single
        Dim s2PrevLShadow As Single

        Dim afThisClose() As Single
        Dim afThisOpen() As Single
        Dim afThisHigh() As Single
        Dim afThisLow() As Single

        If lEndRec < lStartRec Then Exit Sub

        afThisClose = oDP.ArrClose
        afThisOpen = oDP.ArrOpen
        afThisHigh = oDP.ArrHigh
        afThisLow = oDP.ArrLow

        ' As in CN-TO, the first four requested records are never scanned.
        For lRec = lStartRec + 4 To lEndRec
            Call CandleMeasurements(afThisOpen, afThisClose, afThisHigh, afThisLow, sThis, sPrev, s2Prev, sThisBody, sThisRange, sThisUShadow, sPrevUShadow, s2PrevUShadow, sThisLShadow, sPrevLShadow, s2PrevLShadow, lRec)
            If sThis > 0 And sPrev > 0 And s2Prev > 0 Then
                ' Each upper shadow must be under a third of that bar's value. A value of 3
                ' allows shadows only below 1. Zero values were already excluded by the sign
                ' test.
                If sThisUShadow < sThis / 3 And sPrevUShadow < sPrev / 3 And s2PrevUShadow < s2Prev / 3 Then
                    If afThisClose(lRec) > afThisClose(lRec - 1) And afThisClose(lRec - 1) > afThisClose(lRec - 2) Then
                        If afThisOpen(lRec) > afThisOpen(lRec - 1) And afThisOpen(lRec - 1) > afThisOpen(lRec - 2) Then
                            ' Each open must be below the previous close. Together with the
                            ' rising opens above, this places it between the previous open and
                            ' close.
                            If afThisOpen(lRec) < afThisClose(lRec - 1) And afThisOpen(lRec - 1) < afThisClose(lRec - 2) Then
                                ' We have a signal
                                Call oSignals.AddSignal(enuSignals.BUY, lRec)
                            End If
                        End If
                    End If
                End If
            ElseIf sThis < 0 And sPrev < 0 And s2Prev < 0 Then
                ' The bearish side tests lower shadows and uses Math.Abs because its values
                ' are negative.
                If sThisLShadow < Math.Abs(sThis) / 3 And sPrevLShadow < Math.Abs(sPrev) / 3 And s2PrevLShadow < Math.Abs(s2Prev) / 3 Then
                    If afThisClose(lRec) < afThisClose(lRec - 1) And afThisClose(lRec - 1) < afThisClose(lRec - 2) Then
                        If afThisOpen(lRec) < afThisOpen(lRec - 1) And afThisOpen(lRec - 1) < afThisOpen(lRec - 2) Then
                            If afThisOpen(lRec) > afThisClose(lRec - 1) And afThisOpen(lRec - 1) > afThisClose(lRec - 2) Then
                                ' We have a signal
                                Call oSignals.AddSignal(enuSignals.SELL, lRec)
                            End If
                        End If
                    End If
                End If
            End If
        Next lRec
    End Sub


End Class

''' <summary>
''' Reversal off a Donchian edge: the previous bar touched the edge, this bar moves back inside,
''' and the close clears a factor-based threshold.
''' </summary>
Public Class CSystemDCC
    Inherits CSystemBase

    Public Sub New()
        Dim sDesc As String
        ' Description of the system and interpretation
        sDesc = "This system signals breakouts from the Donchian Channel indicator."

        ' Define parameters
        Dim asParmName() As String = New String() {"Periods", "Factor"}
        Dim aenParmTypes() As enuParamType = New enuParamType() {enuParamType.LONG_PARAM, enuParamType.SINGLE_PARAM}

        ' Set array with default values
        ' Note: Initialized values in .NET are 0 or null by default
        Dim afDParmValue() As Single = New Single() {9, 4}
        Dim afDParmIncrement() As Single = New Single() {1, 1}
        Dim afDParmMaxValue() As Single = New Single() {50, 50}
        Dim afDParmMinValue() As Single = New Single() {1, 1}
        Dim abDParmOptimizable() As Boolean = New Boolean() {False, False}

        ' Set up array with increment values
        Dim afDeltaValue() As Single = New Single() {1, 1}
        Dim afMaxParm() As Single = New Single() {50, 50}

        ' Specify which lines are plotted on the chart and their colors/styles
        Dim asLineNames() As String = New String() {"Upper Channel", "Lower Channel"}
        Dim anLineColor() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.Orange, System.Drawing.Color.Orange}
        ' An upper bound of 1 gives two entries, one per line name, both left at the enum's
        ' default value.
        Dim anLineStyle() As enuLineStyle = New enuLineStyle(1) {}
        Dim anLineWidth() As Short = New Short() {1, 1}

        ' Mandatory calls to initialize the system
        Call InitializeSystem(enuSystemClass.TREND_FOLLOW)
        Call InitializeDescription("Donchian Channel System", "DChannel", sDesc)
        Call InitializeDisplaySettings(asLineNames.Length, asLineNames, anLineColor, anLineStyle, anLineWidth)
        Call InitializeParameters(asParmName.Length, asParmName, aenParmTypes, afDParmValue)
        Call InitializeParameterDisplaySettings(afDeltaValue, afMaxParm, Nothing, Nothing, Nothing, Nothing)
        Call InitializeOptimization(afDParmIncrement, afDParmMaxValue, afDParmMinValue, abDParmOptimizable)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Long enough to calculate the indicator (assuming our indicators are called to return full arrays)
        WarmupPeriod = CInt(ParameterValue(0))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        ' Generate signals without charts
        Call RunSignals(lStartRec, lEndRec, CInt(ParameterValue(0)), ParameterValue(1), oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Generate signals with charts
        Call Me.RunSignals(0, oDP.NumRec - 1, CInt(ParameterValue(0)), ParameterValue(1), oDP, oSignals, oIndicators, oPlot, True)
    End Sub


    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nDonchPeriods As Integer, ByVal fFactor As Single, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        ' Generates long/short signals for Donchian strategy
        Dim bSuccess As Boolean ' Return success/failure of external indicator call
        Dim fHalfInt As Single          ' The width of the interval
        Dim fHalfIntFact As Single      ' The lower value adjusted by the factor
        Dim fNewValue As Single         ' The upper value adjusted by the factor
        Dim lRec As Integer             ' Current record
        Dim afNewHigh() As Single       ' Upper channel
        Dim afNewLow() As Single        ' Lower channel
        Dim afClose() As Single         ' Close price
        Dim afLow() As Single           ' Low price
        Dim afHigh() As Single          ' High price

        If nEndRec < nStartRec Then Exit Sub ' Reverse order of dates is not supported

        With oIndicators
            ' Fill the high and low values of the Donchian Channel based with respect to the days specified by the user
            bSuccess = .indDonchianChannels(nStartRec, nEndRec - nStartRec + 1, oDP.ArrHigh, oDP.ArrLow, nDonchPeriods, 0, afNewHigh, afNewLow)
        End With

        ' If the indicator call fails, nothing is plotted and no signals are made.
        If bSuccess Then
            ' Plot the channel
            If bPlot Then
                ' This order is important to draw the lower in the front (used for color)
                Call oPlot.PlotPriceIndicator(nStartRec + nDonchPeriods, nEndRec, afNewHigh, manLineColor(0), manLineStyle(0), manLineWidth(0))
                Call oPlot.PlotPriceIndicator(nStartRec + nDonchPeriods, nEndRec, afNewLow, manLineColor(1), manLineStyle(1), manLineWidth(1))
            End If

            ' Get the close, low and high prices
            afClose = oDP.ArrClose
            afLow = oDP.ArrLow
            afHigh = oDP.ArrHigh

            ' Generate signals
            For lRec = System.Math.Max(nStartRec + nDonchPeriods, 1) To nEndRec

                ' Find the width of the interval
                fHalfInt = afNewHigh(lRec) - afNewLow(lRec)
                ' Counting the lower value giving the factor
                fHalfIntFact = afNewLow(lRec) + fHalfInt / fFactor
                ' Counting the upper value giving the factor
                fNewValue = afNewHigh(lRec) - fHalfInt / fFactor

                ' If the low price during the previous rec was lower or equal to the lower channel's value,
                ' the low price this rec rises above the new lower channel
                ' and the close price rises above the value counted
                If afLow(lRec - 1) <= afNewLow(lRec - 1) And _
                    afLow(lRec) > afNewLow(lRec) And _
                    afClose(lRec) > fHalfIntFact Then
                    ' Buy is tested first, so a bar meeting both sets of conditions gets only
                    ' the BUY. The marker is placed on the lower channel value.
                    Call oSignals.AddSignalToPlot(enuSignals.BUY, lRec, afNewLow(lRec), enuPCDChartZone.CHART)
                ElseIf afHigh(lRec - 1) >= afNewHigh(lRec - 1) And _
                    afHigh(lRec) < afNewHigh(lRec) And _
                    afClose(lRec) < fNewValue Then
                    ' The marker is placed on the upper channel value.
                    Call oSignals.AddSignalToPlot(enuSignals.SELL, lRec, afNewHigh(lRec), enuPCDChartZone.CHART)
                End If
            Next lRec
        End If
    End Sub

End Class

''' <summary>
''' Crossover system on +DI and -DI taken from the ADX indicator call. It signals only when the
''' two lines change order.
''' </summary>
Public Class CSystemDMI
    Inherits CSystemBase
    ' Description:	Directional Movement has two components, +DI to
    '               measure movement to the upside, and -DI to measure
    '               movement to the downside.  When these two lines cross
    '               each other, the market is typically moving from one
    '               trend direction to the other.  The period for DMI is
    '               optimizable.

    Public Sub New()
        Dim sDesc As String
        ' Description of the system and interpretation
        sDesc = "Directional Movement has two components, +DI to" & _
                "measure movement to the upside, and -DI to measure " & _
                "movement to the downside.  When these two lines cross " & _
                "each other, the market is typically moving from one " & _
                "trend direction to the other.  The period for DMI is " & _
                "optimizable."

        ' Define line colors; important to have defined enough values
        Dim anLineColor() As Color = New Color() {Color.DarkRed, Color.Purple}
        Dim anLineStyle() As enuLineStyle = New enuLineStyle(1) {}

        ' Define parameters
        Dim asParmName() As String = New String() {"ADX Periods"}
        Dim aenParmTypes() As enuParamType = New enuParamType() {enuParamType.LONG_PARAM}

        ' Set array with default values
        ' Note: Initialized values in .NET are 0 or null by default
        Dim afDParmValue() As Single = New Single() {14}
        Dim afDParmIncrement() As Single = New Single() {5}
        Dim afDParmMaxValue() As Single = New Single() {21}
        Dim afDParmMinValue() As Single = New Single() {4}
        ' The only optimizable parameter in this file: 4 to 21 in steps of 5, which gives 4,
        ' 9, 14 and 19.
        Dim abDParmOptimizable() As Boolean = New Boolean() {True}

        ' Set up array with increment values
        Dim afDeltaValue() As Single = New Single() {5}
        ' Display limit for the parameter, kept separately from the optimization limits above.
        Dim afMaxParm() As Single = New Single() {100}

        ' Mandatory calls to initialize the system
        Call InitializeSystem(enuSystemClass.MOMENTUM_OSC)
        Call InitializeDescription("Directional Movement", "DMI-C", sDesc)
        Call InitializeDisplaySettings(2, Nothing, anLineColor, anLineStyle, Nothing)
        Call InitializeParameters(1, asParmName, aenParmTypes, afDParmValue)
        Call InitializeParameterDisplaySettings(afDeltaValue, afMaxParm, Nothing, Nothing, Nothing, Nothing)
        Call InitializeOptimization(afDParmIncrement, afDParmMaxValue, afDParmMinValue, abDParmOptimizable)

    End Sub


    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "a Directional Movement +DI/-DI Crossover"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        WarmupPeriod = 3 * CInt(afMaxParm(0)) ' Actually 2* period, but add extra period for warmup
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        ' Generate signals without charts
        Call Me.RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Generate signals with charts
        Call Me.RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        ' Description:	Generates long/short signals for the Directional
        '               Movement system
        '               (a long signal is generated when +DI rises above -DI).
        '               (a short signal is generated when +DI falls below -DI).
        ' Mandatory values: None except record range

        Dim afADXP() As Single, afPlusDIP() As Single, afMinusDIP() As Single, afADXRP() As Single ' Actual ADX, +DI, -DI and ADXR values
        Dim lNumRec As Integer      ' Tracks number of records processed
        Dim lPeriods As Integer     ' Period for the DMI
        Dim afDummy(2) As Single    ' Returning values from indicator functions
        Dim asDummy(2) As String    '       '       '       '       '       '       '

        If lEndRec < lStartRec Then Exit Sub ' Reverse order of dates is not supported

        lPeriods = CInt(mafParamValue(0))
        ' Ranges shorter than one period, or a period below 1, end the run below with no
        ' signals and no plot.
        lNumRec = lEndRec - lStartRec + 1

        ' Check consistency of parameters passed
        If (lNumRec <= 0) Or (lPeriods < 1) Or (lNumRec < lPeriods) Then Exit Sub

        Dim lStartIndex As Integer  ' Start index for full indicator values
        Dim fMinValue As Single = 0 ' Minimum value for plot
        Dim fMaxValue As Single = 0 ' Maximum value for plot
        Dim afLineToPlot1() As Single ' Line on chart to plot
        Dim afLineToPlot2() As Single '       '       '       '       '       '       '
        Dim afDateLine() As Single  ' Date line (x axis)

        With oIndicators
            ' Return values with the indicator
            ' Getting the +DI and -DI values as well
            If Not .indADX(lStartRec, lNumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lPeriods, afADXP, afADXRP, afPlusDIP, afMinusDIP) Then Exit Sub
        End With

        ' Generate the signals
        Call GenerateSignalsDMI(lPeriods, lStartRec, lEndRec, afPlusDIP, afMinusDIP, oSignals)

        ' Only concern with plotting when desired
        If bPlot Then
            ' Because we are plotting, we are using full indicator values
            ' The first value in the full indicator array (where we should start plotting)
            lStartIndex = GetStartIndex(afADXP)
            ' Define upper and lower planes
            afLineToPlot1 = oIndicators.indMinArray(lStartRec, lNumRec, afADXP, afPlusDIP)
            ' The folds are chained: each line first combines ADX with +DI, and that result is
            ' then combined with -DI. The chart scale below is taken from these two lines.
            afLineToPlot2 = oIndicators.indMaxArray(lStartRec, lNumRec, afADXP, afPlusDIP)
            afLineToPlot1 = oIndicators.indMinArray(lStartRec, lNumRec, afLineToPlot1, afMinusDIP)
            afLineToPlot2 = oIndicators.indMaxArray(lStartRec, lNumRec, afLineToPlot2, afMinusDIP)
            ' Define lower and upper boundaries
            fMinValue = oIndicators.indMin(lStartRec + lStartIndex, lNumRec - lStartIndex, afLineToPlot1)
            fMaxValue = oIndicators.indMax(lStartRec, lNumRec, afLineToPlot2)
            ' Specify chart settings
            ReDim afDateLine(lEndRec) ' Covers the full record range
            ' afDummy and asDummy have three slots (upper bound 2). Only the first two are
            ' filled, and the count passed is 2.
            afDummy(0) = fMinValue
            afDummy(1) = fMaxValue
            asDummy(0) = ""
            asDummy(1) = ""
            ' Plot the values for top & bottom
            Call oPlot.PlotFullScaleCustom(2, afDummy, asDummy, afDateLine, afLineToPlot2, True, oPlot.Palette(enuPCDPalette.NEUTRAL))
            ' Plot the +DI line
            lStartIndex = GetStartIndex(afPlusDIP)
            Call oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afPlusDIP, manLineColor(0), manLineStyle(0), manLineWidth(0), afDateLine, afLineToPlot2)
            ' Plot the -DI line
            lStartIndex = GetStartIndex(afMinusDIP)
            Call oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afMinusDIP, manLineColor(1), manLineStyle(1), manLineWidth(1), afDateLine, afLineToPlot2)

            ' Plot the signals on the chart (ARRAY VERSION, PASSING VALUES BY REF)
            Call oPlot.PlotFullSignals(oSignals, afDateLine, afLineToPlot2)
        End If

    End Sub

    Private Shared Sub GenerateSignalsDMI(ByVal nPeriods As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef afPlusDIP() As Single, ByRef afMinusDIP() As Single, ByVal oSignals As CSignalsBase)
        ' Description:	Takes care of the buy and sell signal creations
        ' Parameters:   nPeriods - time periods for the DMI
        '               afPlusDIP - the plusDI values of the DMI, passed by refrence
        '               afMinusDIP - the minusDI values of the DMI, passed by refrence
        ' Mandatory values: None except record range

        Dim fLastPlusDIP As Single  ' Last +DI value
        Dim fLastMinusDIP As Single ' Last -DI value
        Dim lRec As Integer         ' Current record

        ' Generate signals
        If nStartRec < nPeriods Then nStartRec = nPeriods

        ' Initialize values
        fLastPlusDIP = afPlusDIP(nStartRec - 1)
        fLastMinusDIP = afMinusDIP(nStartRec - 1)

        ' nStartRec is raised to at least nPeriods, and the first comparison is against the
        ' record just before the loop.
        For lRec = nStartRec To nEndRec
            ' The buy marker sits on +DI and the sell marker on -DI. In both cases that is the
            ' higher line just after the cross.
            If fLastPlusDIP < fLastMinusDIP Then
                ' Buy when +DI crosses up through -DI
                If afPlusDIP(lRec) > afMinusDIP(lRec) Then
                    ' Add the signal (and plot it on the chart)
                    Call oSignals.AddSignalToPlot(enuSignals.BUY, lRec, afPlusDIP(lRec), enuPCDChartZone.AUTO)
                End If
            ElseIf fLastPlusDIP > fLastMinusDIP Then
                ' Sell when +DI crosses down through -DI
                If afPlusDIP(lRec) < afMinusDIP(lRec) Then
                    ' Add the signal (and plot it on the chart)
                    Call oSignals.AddSignalToPlot(enuSignals.SELL, lRec, afMinusDIP(lRec), enuPCDChartZone.AUTO)
                End If
            End If
            ' Save values
            If afPlusDIP(lRec) <> afMinusDIP(lRec) Then
                ' Only unequal pairs are stored, so a run of equal values keeps the prior side
                ' and a cross that passes through a tie still fires once the lines separate.
                ' While the stored pair is equal, neither branch can fire.
                fLastPlusDIP = afPlusDIP(lRec)
                fLastMinusDIP = afMinusDIP(lRec)
            End If
        Next lRec

    End Sub

End Class

''' <summary>
''' For each session, support and resistance levels come from the previous session's high and
''' low and the last close before the session. Signals fire when a bar pierces a level and
''' closes back inside it.
''' </summary>
Public Class CSystemFloorBounce
    Inherits CSystemBase

    ''' <summary>
    ''' -1 means no previous session open is known yet.
    ''' </summary>
    Private mnPrevOpenBar As Integer = -1

    Public Sub New()
        ' Full description of the system and interpretation
        Dim sDesc As String
        sDesc = "Using the Floor Pivots levels this system will fire signals when the high/low violates a support/resistance level and the next bar closes below that level."

        ' Define special line colors and styles.  Color must be defined
        Dim asLineNames() As String = New String() {"Support 1", "Support 2", "Support 3", "Support 4",
                                                    "Resistance 1", "Resistance 2", "Resistance 3", "Resistance 4"}
        Dim anLineColor() As Color = New Color() {Color.Green, Color.Green, Color.Green, Color.Green,
                                                   Color.Red, Color.Red, Color.Red, Color.Red}
        Dim anLineStyle() As enuLineStyle = New enuLineStyle(7) {}
        Dim anLineWidth() As Short = New Short() {1, 1, 1, 1, 1, 1, 1, 1}
        ' Define parameters
        Dim asParmName() As String = New String() {}
        Dim aenParmTypes() As enuParamType = New enuParamType() {}

        ' Set array with default values
        Dim afDParmValue() As Single = New Single() {}
        Dim afDParmIncrement() As Single = New Single() {}
        Dim afDParmMaxValue() As Single = New Single() {}
        Dim afDParmMinValue() As Single = New Single() {}
        Dim abDParmOptimizable() As Boolean = New Boolean() {}

        ' Parameter display settings: delta and max values
        Dim afDeltaValue() As Single = New Single() {}
        Dim afMaxParm() As Single = New Single() {}

        ' Initialize system variables
        Call InitializeSystem(enuSystemClass.PRICE_CHAN_DEPEND)
        ' Initialize the Description component
        Call InitializeDescription("Floor Bounce", "Floor-Bounce", sDesc)
        ' Initialize the display
        Call InitializeDisplaySettings(8, asLineNames, anLineColor, anLineStyle, anLineWidth)
        ' Initialize system parameters, if any exist
        Call InitializeParameters(0, asParmName, aenParmTypes, afDParmValue)
        ' Initialize parameter display settings
        Call InitializeParameterDisplaySettings(afDeltaValue, afMaxParm)
        ' Initialize optimization parameters for system parameters
        Call InitializeOptimization(afDParmIncrement, afDParmMaxValue, afDParmMinValue, abDParmOptimizable)
    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Call Me.RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
        ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Call Me.RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        WarmupPeriod = 500
    End Function

    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, _
                           ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                           ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
                           ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)

        Dim lRec As Integer
        Dim lLastOpen As Integer
        Dim lEndSession As Integer
        Dim fR1 As Single
        Dim fR2 As Single
        Dim fR3 As Single
        Dim fR4 As Single
        Dim fS1 As Single
        Dim fS2 As Single
        Dim fS3 As Single
        Dim fS4 As Single
        Dim fHH As Single
        Dim fLL As Single
        Dim fC As Single

        ' Yearly data and periods that are not time-based are skipped entirely: no levels are
        ' drawn and no signals are made.
        If oDP.Periodicity = enuPeriodicity.YEARLY Then Exit Sub
        If oDP.Period.TimeBased = False Then Exit Sub
        ' Reset on each run because mnPrevOpenBar is instance state carried from one session
        ' to the next. A value left from an earlier run would build the first range from the
        ' wrong bars.
        mnPrevOpenBar = -1

        ' Get start of first session
        lLastOpen = FindLastOpen(oDP, nStartRec)
        ' FindLastOpen returns 0 when the start is at or before record 0, or when there is at
        ' most one record. The open of the following session is used instead.
        If lLastOpen = 0 Then lLastOpen = FindSessionOpen(oDP, nStartRec)

        Do
            lEndSession = FindSessionEnd(oDP, lLastOpen)
            ' For sessions we want the previous session's high and low and the close of the previous bar before the
            ' current session began
            If GetRange(oDP, lLastOpen, fHH, fLL, fC) Then
                Call FloorPivotLevels(fHH, fLL, fC, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4)

                If bPlot Then
                    ' Levels are drawn before the clamping below, so each line spans the whole
                    ' session from its open to its last bar, even when part of it lies before
                    ' nStartRec.
                    Call oPlot.PlotPriceLineEx(lLastOpen, fS1, enuBarPos.CLOSE, lEndSession, fS1, enuBarPos.OPEN, anColor(0), anStyle(0), anWidth(0))
                    Call oPlot.PlotPriceLineEx(lLastOpen, fS2, enuBarPos.CLOSE, lEndSession, fS2, enuBarPos.OPEN, anColor(1), anStyle(1), anWidth(1))
                    Call oPlot.PlotPriceLineEx(lLastOpen, fS3, enuBarPos.CLOSE, lEndSession, fS3, enuBarPos.OPEN, anColor(2), anStyle(2), anWidth(2))
                    Call oPlot.PlotPriceLineEx(lLastOpen, fS4, enuBarPos.CLOSE, lEndSession, fS4, enuBarPos.OPEN, anColor(3), anStyle(3), anWidth(3))
                    Call oPlot.PlotPriceLineEx(lLastOpen, fR1, enuBarPos.CLOSE, lEndSession, fR1, enuBarPos.OPEN, anColor(4), anStyle(4), anWidth(4))
                    Call oPlot.PlotPriceLineEx(lLastOpen, fR2, enuBarPos.CLOSE, lEndSession, fR2, enuBarPos.OPEN, anColor(5), anStyle(5), anWidth(5))
                    Call oPlot.PlotPriceLineEx(lLastOpen, fR3, enuBarPos.CLOSE, lEndSession, fR3, enuBarPos.OPEN, anColor(6), anStyle(6), anWidth(6))
                    Call oPlot.PlotPriceLineEx(lLastOpen, fR4, enuBarPos.CLOSE, lEndSession, fR4, enuBarPos.OPEN, anColor(7), anStyle(7), anWidth(7))
                End If

                ' Do not issue signals before the start date specified
                If lEndSession > nEndRec Then lEndSession = nEndRec

                For lRec = System.Math.Max(lLastOpen, nStartRec) To lEndSession
                    ' Resistances are tested first, R1 to R4, then supports S1 to S4. The
                    ' first match wins, so a bar gives at most one signal, and SELL wins when
                    ' both sides would match. A level counts only when this same bar's high
                    ' goes strictly beyond it and its close comes back strictly inside.
                    If oDP.High(lRec) > fR1 And oDP.Close(lRec) < fR1 Then
                        Call oSignals.AddSignal(enuSignals.SELL, lRec)
                    ElseIf oDP.High(lRec) > fR2 And oDP.Close(lRec) < fR2 Then
                        Call oSignals.AddSignal(enuSignals.SELL, lRec)
                    ElseIf oDP.High(lRec) > fR3 And oDP.Close(lRec) < fR3 Then
                        Call oSignals.AddSignal(enuSignals.SELL, lRec)
                    ElseIf oDP.High(lRec) > fR4 And oDP.Close(lRec) < fR4 Then
                        Call oSignals.AddSignal(enuSignals.SELL, lRec)
                    ElseIf oDP.Low(lRec) < fS1 And oDP.Close(lRec) > fS1 Then
                        Call oSignals.AddSignal(enuSignals.BUY, lRec)
                    ElseIf oDP.Low(lRec) < fS2 And oDP.Close(lRec) > fS2 Then
                        Call oSignals.AddSignal(enuSignals.BUY, lRec)
                    ElseIf oDP.Low(lRec) < fS3 And oDP.Close(lRec) > fS3 Then
                        Call oSignals.AddSignal(enuSignals.BUY, lRec)
                    ElseIf oDP.Low(lRec) < fS4 And oDP.Close(lRec) > fS4 Then
                        Call oSignals.AddSignal(enuSignals.BUY, lRec)
                    End If
                Next lRec
            End If

            ' The open just handled becomes the start of the previous-session range that
            ' GetRange uses on the next pass.
            mnPrevOpenBar = lLastOpen
            lLastOpen = lEndSession + 1
        Loop While lLastOpen <= nEndRec

    End Sub

    Private Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dtToday As Date
        Dim dtNextClose As Date

        ' Returns the open of the next session following the current record
        If oDP.NumRec <= 1 Then Return 0
        If nStartRec < 0 Then
            nStartRec = 0
        ElseIf nStartRec >= oDP.NumRec Then
            ' A start past the data returns the last record rather than searching.
            Return oDP.NumRec - 1
        End If

        dtToday = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case enuPeriodicity.DAILY
                dtToday = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtToday)

            Case enuPeriodicity.MONTHLY
                ' Move to the last second of the bar's month: first day, plus one month, minus
                ' one second. A bar on the 17th becomes 23:59:59 on that month's last day.
                dtToday = dtToday.Date
                dtToday = dtToday.AddDays(-dtToday.Day + 1)
                dtToday = dtToday.AddMonths(1)
                dtToday = dtToday.AddSeconds(-1)

            Case enuPeriodicity.YEARLY
                ' Same idea for the year: first day of the year, plus one year, minus one
                ' second.
                dtToday = dtToday.Date
                dtToday = dtToday.AddDays(-dtToday.DayOfYear + 1)
                dtToday = dtToday.AddYears(1)
                dtToday = dtToday.AddSeconds(-1)
        End Select

        dtNextClose = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtToday)
        FindSessionOpen = oDP.FindRecordByDate(dtNextClose)
        ' A record dated before the target close steps forward one. At the last record there
        ' is nothing after it, so 0 is returned.
        If oDP.Date(FindSessionOpen) < dtNextClose Then
            If FindSessionOpen = oDP.NumRec - 1 Then
                ' Zero doubles as "no later session in the data". FindSessionEnd relies on
                ' this to run the last session to the final record.
                FindSessionOpen = 0
            Else
                FindSessionOpen += 1
            End If
        End If

    End Function

    Private Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dtToday As Date
        Dim dtLastClose As Date

        ' Returns the record of the most recent session open
        If oDP.NumRec <= 1 Then Return 0
        If nStartRec <= 0 Then
            Return 0
        ElseIf nStartRec >= oDP.NumRec Then
            nStartRec = oDP.NumRec - 1
        End If

        dtToday = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case enuPeriodicity.MONTHLY
                dtToday = dtToday.AddDays(-dtToday.Day + 1)

            Case enuPeriodicity.YEARLY
                dtToday = dtToday.AddDays(-dtToday.DayOfYear + 1)
        End Select
        dtToday = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtToday)

        dtLastClose = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtToday)
        FindLastOpen = oDP.FindRecordByDate(dtToday)
        ' A negative index moves to 0, and a record dated before the open steps to the next
        ' one.
        If FindLastOpen < 0 OrElse dtToday > oDP.Date(FindLastOpen) Then FindLastOpen += 1

    End Function

    Private Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer

        FindSessionEnd = FindSessionOpen(oDP, nStartRec)
        ' Zero from FindSessionOpen means no later open was found, so the session runs to the
        ' last record. Otherwise it ends one bar before the next open.
        If FindSessionEnd = 0 Then
            FindSessionEnd = oDP.NumRec - 1
        Else
            FindSessionEnd = FindSessionEnd - 1
        End If
    End Function

    Private Function GetRange(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer,
                              ByRef fHighestHigh As Single,
                              ByRef fLowestLow As Single,
                              ByRef fClose As Single) As Boolean
        Dim afHigh() As Single
        Dim afLow() As Single

        ' The pivot close is the bar just before this session's open, not the open bar itself.
        nStartBar -= 1
        If nStartBar < 0 Then Return False

        ' On the first session of every run mnPrevOpenBar is still -1, so the open of the
        ' session holding the bar before this open is looked up. Pivots need the whole
        ' previous session's bars.
        If mnPrevOpenBar < 0 Then mnPrevOpenBar = FindLastOpen(oDP, nStartBar)
        fClose = oDP.Close(nStartBar)

        ' ReDim takes an upper bound, so each array holds nStartBar - mnPrevOpenBar + 1 bars:
        ' the previous open through the bar just before this open. Example: previous open 10
        ' and this open 20 give bars 10..19, which is 10 values, with the close taken from bar
        ' 19.
        ReDim afHigh(nStartBar - mnPrevOpenBar)
        ReDim afLow(nStartBar - mnPrevOpenBar)
        Array.Copy(oDP.ArrHigh, mnPrevOpenBar, afHigh, 0, afHigh.Length)
        Array.Copy(oDP.ArrLow, mnPrevOpenBar, afLow, 0, afLow.Length)

        ' Sorting works on the copies, not on oDP's arrays. Afterwards the last high is the
        ' highest and the first low is the lowest.
        Array.Sort(afHigh)
        Array.Sort(afLow)
        If afHigh.Length = 0 Then Return False
        fHighestHigh = afHigh(afHigh.Length - 1)
        fLowestLow = afLow(0)
        Return True
    End Function

    Private Sub FloorPivotLevels(ByVal fHigh As Single,
                                 ByVal fLow As Single,
                                 ByVal fClose As Single,
                                 ByRef fR1 As Single,
                                 ByRef fR2 As Single,
                                 ByRef fR3 As Single,
                                 ByRef fR4 As Single,
                                 ByRef fS1 As Single,
                                 ByRef fS2 As Single,
                                 ByRef fS3 As Single,
                                 ByRef fS4 As Single,
                                 ByRef fP As Single,
                                 ByRef fB As Single,
                                 ByRef fT As Single)
        Dim fTempTC As Single
        Dim fTempBC As Single

        fP = (fHigh + fLow + fClose) / 3
        fTempBC = (fHigh + fLow) / 2
        fTempTC = fP - fTempBC + fP
        ' The same mirroring applies: the swap keeps fT at or above fB.
        If fTempBC > fTempTC Then
            ' Switch values to ensure TC is highest
            fB = fTempTC
            fT = fTempBC
        Else
            fB = fTempBC
            fT = fTempTC
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub

    Private Sub FloorPivotLevels(ByVal fHigh As Single,
                                 ByVal fLow As Single,
                                 ByVal fClose As Single,
                                 ByRef fR1 As Single,
                                 ByRef fR2 As Single,
                                 ByRef fR3 As Single,
                                 ByRef fS1 As Single,
                                 ByRef fS2 As Single,
                                 ByRef fS3 As Single)
        Dim fTempTC As Single
        Dim fTempBC As Single
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single
        Dim fR4 As Single
        Dim fS4 As Single

        fP = (fHigh + fLow + fClose) / 3
        fTempBC = (fHigh + fLow) / 2
        fTempTC = fP - fTempBC + fP
        If fTempBC > fTempTC Then
            ' Switch values to ensure TC is highest
            fB = fTempTC
            fT = fTempBC
        Else
            fB = fTempBC
            fT = fTempTC
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub

    Private Sub FloorPivotLevels(ByVal fHigh As Single,
                                 ByVal fLow As Single,
                                 ByVal fClose As Single,
                                 ByRef fR1 As Single,
                                 ByRef fR2 As Single,
                                 ByRef fR3 As Single,
                                 ByRef fR4 As Single,
                                 ByRef fS1 As Single,
                                 ByRef fS2 As Single,
                                 ByRef fS3 As Single,
                                 ByRef fS4 As Single)
        Dim fTempTC As Single
        Dim fTempBC As Single
        Dim fP As Single


        ' Worked numbers for H 110, L 100, C 108: P 106, R1 112, S1 102, R2 116, S2 96, R3
        ' 122, S3 92, R4 126, S4 86. With L <= C <= H the levels rise from S4 to R4, because
        ' R2 - R1 = R4 - R3 = H - P and R3 - R2 = P - L. The scan above tests them in that
        ' same order.
        fP = (fHigh + fLow + fClose) / 3
        fTempBC = (fHigh + fLow) / 2
        fTempTC = fP - fTempBC + fP
        ' TC is BC mirrored about P (2P - BC). With C 101 in the same example, P is about
        ' 103.67, BC is 105 and TC is about 102.33, so the two swap.
        If fTempBC > fTempTC Then
            ' Switch values to ensure TC is highest
            Dim fTemp As Single = fTempTC
            fTempTC = fTempBC
            fTempBC = fTemp
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub

    Private Sub FloorPivotLevels(ByVal fHigh As Single, _
                                 ByVal fLow As Single, _
                                 ByVal fClose As Single, _
                                 ByRef fR1 As Single, _
                                 ByRef fR2 As Single, _
                                 ByRef fS1 As Single, _
                                 ByRef fS2 As Single, _
                                 ByRef fP As Single, _
                                 ByRef fB As Single, _
                                 ByRef fT As Single)
        Dim fTempTC As Single
        Dim fTempBC As Single
        Dim fR3 As Single
        Dim fS3 As Single
        Dim fR4 As Single
        Dim fS4 As Single

        fP = (fHigh + fLow + fClose) / 3
        fTempBC = (fHigh + fLow) / 2
        fTempTC = fP - fTempBC + fP
        If fTempBC > fTempTC Then
            ' Switch values to ensure TC is highest
            fB = fTempTC
            fT = fTempBC
        Else
            fB = fTempBC
            fT = fTempTC
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub

End Class
