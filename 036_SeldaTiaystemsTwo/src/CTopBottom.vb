' Defines four chart-pattern trading systems. The cup and handle system reads the price arrays
' itself. For each bar it finds the latest rolling high and walks back to a left rim at least 30
' bars earlier. It then tests the cup's shape against fifths of its time span and price range, and
' waits up to 20 bars for a close above the rim before adding a buy signal. The other three
' systems each hold a pattern object. They copy their line settings and editable parameters into
' it and pass it to modPatternSystemUtils.RunSignals, and to PlotSignals when drawing. CreatePlot
' always covers every record with drawing on, while CreateSignals covers the caller's range with
' no drawing.
Option Explicit On 

''' <summary>
''' Cup and handle system with no parameters, whose plot and signal paths both run CalcCupandHandle.
''' </summary>
Public Class CSystemPATCup
    Inherits CallaRo.CSystemBase

    ''' <summary>No parameters; line 0 draws the cup, line 1 the breakout (CalcCupandHandle)</summary>
    Public Sub New()
        InitializeSystem(CallaRo.enuSystemClass.gcPatternSystem)
        InitializeDescription("CPS2: Cup and Handle Pattern", "PAT2-CUP", "The PAT2-CUP system fires a long signal when the close breaks out above the rim of a cup and handle.")
        ' Two display lines: index 0 draws the cup curve and index 1 redraws it when the breakout
        ' fires. The style array is created with two default elements, so anStyle(0) and
        ' anStyle(1) both exist.
        InitializeDisplaySettings(2, New String() {"Cup", "Breakout"}, New Drawing.Color() {Drawing.Color.RoyalBlue, Drawing.Color.LimeGreen}, New CallaRo.enuLineStyle(1) {}, Nothing)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, _
        ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

        ' Covers the whole series from record 0 with plotting on, so both the cup curve and the
        ' breakout line are drawn.
        Call CalcCupandHandle(oDP, oSignals, oIndicators, oPlot, True, 0, oDP.NumRec - 1, Me.manLineColor, Me.manLineStyle, Me.manLineWidth)

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
        ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)

        ' Signal-only path: oPlot is Nothing and bPlot is False, so no oPlot call is reached, and
        ' only the records after nStartRec up to nEndRec are evaluated.
        Call CalcCupandHandle(oDP, oSignals, oIndicators, Nothing, False, nStartRec, nEndRec, Me.manLineColor, Me.manLineStyle, Me.manLineWidth)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' A fixed 30 bars, equal to kMinLength, the narrowest cup the rim scan accepts.
        WarmupPeriod = 30

    End Function

    ''' <summary>
    ''' Runs one pass over the records as a small state machine. bBreakout, fEntry, fBoxTop and
    ''' nDaysInBox carry an accepted cup forward into later bars. Each later bar first tests for a
    ''' breakout and then may search for a newer cup.
    ''' </summary>
    Private Shared Sub CalcCupandHandle(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, _
        ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, _
        ByVal bPlot As Boolean, ByVal nStart As Integer, ByVal nEndRec As Integer, ByVal anColor() As Integer, _
        ByVal anStyle() As CallaRo.enuLineStyle, ByVal anWidth() As Short)
        ' Purpose : calculate the Cup and Handle Top system

        Const kLookBack As Integer = 20 ' keep as even
        ' Fewest bars allowed between the left rim and the cup top.
        Const kMinLength As Integer = 30
        ' Bars a breakout stays armed without a close above the rim.
        Const kHandleWait As Integer = 20

        Dim nRec As Integer, nCupStartRec As Integer
        Dim fCupTop As Single
        Dim afHigh() As Single, afLow() As Single, afClose() As Single, afMaxHigh() As Single
        Dim nIndex As Integer, nHighRec As Integer
        Dim fSearchLevel As Single, fCupBottom As Single
        Dim fGap As Single, fHighLeftSpike As Single, fHighSpikeLeft As Single, fHighSpikeRight As Single, fHighRightSpike As Single
        Dim fLowLeftSpike As Single, fLowSpikeLeft As Single, fLowSpikeRight As Single, fLowRightSpike As Single
        Dim bCupFound As Boolean
        Dim bLeftBottom As Boolean, bLeftTop As Boolean, bRightTop As Boolean, bRightBottom As Boolean
        Dim bLeftShape As Boolean
        Dim bRightShape As Boolean, bBreakout As Boolean, bHigh As Boolean
        Dim bSignal As Boolean
        Dim fEntry As Single, nDaysInBox As Integer
        Dim fBoxTop As Single
        Dim abHandlePlot() As Integer, afHandlePlot() As Single, nHandleCount As Integer

        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose
        ' afMaxHigh is filled from record 0 even when nStart is later, because cup searches look
        ' back before nStart. If the indicator call fails, no signal or plot is produced.
        ReDim afMaxHigh(0 To oDP.NumRec - 1)
        If Not oIndicators.indHighestHigh(0, nEndRec + 1, afHigh, kLookBack, afMaxHigh) Then
            Exit Sub
        End If

        ' Starts one record after nStart.
        For nRec = nStart + 1 To nEndRec
            If bBreakout Then
                If afClose(nRec) > fEntry Then
                    ' Breakout! Mark a signal in the signals collection and plot the final box on the chart
                    Call oSignals.AddSignal(CallaRo.enuSignals.Buy, nRec)
                    ' Stop looking for further breakouts on this box
                    bBreakout = False
                    If bPlot Then
                        ' Redraws the stored points of the cup that armed this breakout, in colour
                        ' 1. The arrays are only filled when bPlot is True, which is also the only
                        ' case that reaches this call.
                        oPlot.PlotPricePolyLine(abHandlePlot, afHandlePlot, nHandleCount, anColor(1), anStyle(1), anWidth(1))
                    End If
                Else
                    ' Continue looking for a breakout on this box until the trade's trade-window terminates.
                    nDaysInBox -= 1
                    ' nDaysInBox starts at kHandleWait (20) and drops by one for each bar without
                    ' a breakout, so watching ends on the 21st such bar, when it reaches -1.
                    If nDaysInBox < 0 Then bBreakout = False
                    ' Also terminate if the price falls below the box bottom
                    If afLow(nRec) < fBoxTop Then bBreakout = False
                End If
            End If

            ' Reset for each bar, so only a rim found on this bar can start the shape tests.
            bCupFound = False

            ' Have we now beaten our old cup high after our handle? If so we no longer have a handle, and therefore the potential for a breakout.
            fSearchLevel = afMaxHigh(nRec)
            ' While a breakout is armed, no new cup is sought until the rolling high rises above
            ' the entry level. A newer cup that then qualifies replaces the entry, the stop level
            ' and the countdown.
            If bBreakout And (fSearchLevel <= fEntry) Then Continue For

            ' Find the most recent 20-day cup top in our range (bearing in mind that the intra-day high could equal the closing high
            For nIndex = 0 To kLookBack - 1
                ' Scanning from nIndex 0 upward finds the latest bar whose high equals the rolling
                ' high. For example, highs of 48, 52 and 50 at records 98 to 100 with a rolling
                ' high of 52 give nHighRec = 99.
                If afHigh(nRec - nIndex) = fSearchLevel Then
                    nHighRec = nRec - nIndex
                    Exit For
                End If
            Next
            ' A top at record 0 is rejected, because the rim scan reads the bar before each bar it
            ' checks.
            If nHighRec < 1 Then Continue For
            ' The left-hand side of the cup is the 20-day high immediately preceding the cup-top.
            nIndex = nHighRec - 1
            ' What if the stock has been in freefall? Then we will get a succession of higher maximums as we scan back over the last 20 days,
            'so for each day of the last 20 get the highest maximum that we've encountered.
            fCupTop = System.Math.Max(fCupTop, afMaxHigh(nIndex))

            ' fCupTop is never reset inside the loop, so it holds the largest afMaxHigh seen at
            ' the bar before any top so far. The search goes on only if that reaches the current
            ' rolling high.
            If fCupTop < fSearchLevel Then Continue For

            ' Now look for a cup by finding a previous high of greater magnitude than our cup top preceding the left.
            fCupBottom = fSearchLevel
            ' Walks backward from the bar before the top, keeping the lowest low as the cup
            ' bottom, until it finds the first bar where the price crossed down through the rim
            ' level.
            For nIndex = nIndex To 1 Step -1
                ' Capture the lowest low that we encounter - i.e. the bottom of the cup.
                fCupBottom = System.Math.Min(fCupBottom, afLow(nIndex))
                ' The rim is the first bar at or below the level whose previous bar was above it.
                ' For example, highs of 53 then 49 at records 64 and 65 with a level of 50 give a
                ' rim at 65.
                If (afHigh(nIndex) <= fSearchLevel) And (afHigh(nIndex - 1) > fSearchLevel) Then
                    'A very shallow left-cup isn't worth bothering with
                    If (nHighRec - nIndex) < kMinLength Then
                        ' Only the first crossing is tested. A crossing closer than kMinLength
                        ' bars, such as a top at 100 with a crossing at 80, ends the search with
                        ' no cup for this bar.
                        Exit For
                    End If
                    ' We have encountered a time when the day 1 high of the left-cup was exceeded
                    ' It is worth breaking out so that we can save the record start of the cup + drop into the calling procedure
                    nCupStartRec = nIndex
                    bCupFound = True
                    Exit For
                End If
            Next


            If bCupFound Then
                ' Calculate the points that together comprise the two parts of the cup and handle
                fGap = (nHighRec - nCupStartRec) / 5
                fHighLeftSpike = nCupStartRec + fGap
                fHighSpikeLeft = fHighLeftSpike + fGap
                fHighSpikeRight = fHighSpikeLeft + fGap
                fHighRightSpike = fHighSpikeRight + fGap

                ' Splits the price range into fifths. A level of 50 and a bottom of 40 give a gap
                ' of 2 and bands with edges at 42, 44, 46 and 48.
                fGap = (fSearchLevel - fCupBottom) / 5
                fLowLeftSpike = fCupBottom + fGap
                fLowSpikeLeft = fLowLeftSpike + fGap
                fLowSpikeRight = fLowSpikeLeft + fGap
                fLowRightSpike = fLowSpikeRight + fGap

                bLeftBottom = False
                bRightTop = False
                bRightBottom = False
                bLeftTop = False
                ' bRightShape starts True and is cleared by any high that rises too far in the
                ' middle three time zones. The other four flags start False and are set only by
                ' qualifying lows.
                bRightShape = True

                For nIndex = nCupStartRec To nHighRec
                    ' With the example numbers, bars fall into five zones: 65 to 71, 72 to 78, 79
                    ' to 85, 86 to 92 and 93 to 100. The first and last zones look for a low
                    ' inside the second price band, between 42 and 44.
                    If nIndex < fHighLeftSpike Then
                        If afLow(nIndex) > fLowLeftSpike And afLow(nIndex) < fLowSpikeLeft Then
                            bLeftBottom = True
                        End If
                    ElseIf nIndex < fHighSpikeLeft Then
                        ' Second zone: a low under 42 sets bRightTop, and any high above 46 fails
                        ' the shape.
                        If afLow(nIndex) < fLowLeftSpike Then bRightTop = True
                        If afHigh(nIndex) > fLowSpikeRight Then bRightShape = False
                    ElseIf nIndex < fHighSpikeRight Then
                        ' Middle zone: any high above 44 fails the shape, which keeps the cup's
                        ' centre within the lowest two price bands.
                        If afHigh(nIndex) > fLowSpikeLeft Then bRightShape = False
                    ElseIf nIndex < fHighRightSpike Then
                        ' Fourth zone mirrors the second: a low under 42 sets bRightBottom, and a
                        ' high above 46 fails the shape.
                        If afLow(nIndex) < fLowLeftSpike Then bRightBottom = True
                        If afHigh(nIndex) > fLowSpikeRight Then bRightShape = False
                    Else
                        If afLow(nIndex) > fLowLeftSpike And afLow(nIndex) < fLowSpikeLeft Then
                            bLeftTop = True
                        End If
                    End If
                Next

                ' And binds tighter than Or, so this reads (bLeftBottom And bLeftTop) Or
                ' (bRightBottom And bRightTop). Either both outer zones touch the second band, or
                ' both inner flanks dip into the bottom band.
                bLeftShape = bLeftBottom And bLeftTop Or bRightBottom And bRightTop
                ' We are not looking for a trigger to the whole system, just the side-pattern
                bSignal = bLeftShape And bRightShape

                If bSignal Then
                    ' We need to find the lowest low between the high of the handle and the beginning of the breakout (these are our buy & sell points)
                    bHigh = False
                    ' From the top to the current bar, the handle must pull back under the top
                    ' price band (a high under 48 in the example). It must also never trade under
                    ' the second band's top (a low under 44), which cancels the handle at once.
                    For nIndex = nHighRec To nRec
                        If afHigh(nIndex) < fLowRightSpike Then bHigh = True
                        ' Make sure the price doesn't penetrate what we are going to require as the
                        If afLow(nIndex) < fLowSpikeLeft Then
                            bHigh = False
                            Exit For
                        End If
                    Next
                    ' Plot the cup on the chart-pane
                    If bHigh Then
                        ' Arms the breakout: a later close above the rim level fires a buy, and a
                        ' low under fBoxTop disarms it.
                        bBreakout = True
                        fEntry = fSearchLevel
                        ' This should be the low that will be the stop price until the first target is reached
                        fBoxTop = fLowSpikeLeft
                        nDaysInBox = kHandleWait
                        If bPlot Then
                            ' The curve has nRec - nCupStartRec + 1 points, from the rim to the
                            ' current bar.
                            nHandleCount = nRec - nCupStartRec
                            ReDim abHandlePlot(0 To nHandleCount)
                            ReDim afHandlePlot(0 To nHandleCount)
                            ' Each point is the bottom plus the depth times ((x - centre) / (rim -
                            ' centre)) raised to the 6th power, capped at the rim level. With a
                            ' rim at 65 and a centre of 82.5, x = 65 gives 50, x near 82 gives
                            ' about 40, and x = 100 gives 50 again.
                            For nIndex = nCupStartRec To nRec
                                abHandlePlot(nIndex - nCupStartRec) = nIndex
                                ' Stretch the normal cup into an expanding U
                                afHandlePlot(nIndex - nCupStartRec) = System.Math.Min(fSearchLevel, ((fSearchLevel - fCupBottom) * ((nIndex - 0.5 * (fHighSpikeLeft + fHighSpikeRight)) / (nCupStartRec - 0.5 * (fHighSpikeLeft + fHighSpikeRight))) ^ 6) + fCupBottom)
                            Next
                            ' Draws the cup in colour 0 as soon as the breakout is armed, before
                            ' any breakout happens.
                            oPlot.PlotPricePolyLine(abHandlePlot, afHandlePlot, nHandleCount, anColor(0), anStyle(0), anWidth(0))
                        End If
                    End If
                End If
            End If
        Next
    End Sub

End Class


''' <summary>
''' Double and multiple tops and bottoms system that leaves detection to a CPatternTopBottom.
''' </summary>
Public Class CSystemPATDM
    Inherits CallaRo.CSystemBase

    ''' <summary>
    ''' Owned by this system and reloaded from the system's lines and parameters before every run.
    ''' </summary>
    Private moPattern As TorveRo.CPatternTopBottom

    Public Sub New()
        ' Created before initialisation, because InitializePatternSystem receives it.
        moPattern = New TorveRo.CPatternTopBottom
        InitializeSystem(CallaRo.enuSystemClass.gcPatternSystem)
        modPatternSystemInit.InitializePatternSystem(Me, moPattern, "CPS2: Double and Multiple Tops and Bottoms Pattern", "PAT2-DM", "double and multiple top and bottom")
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
            ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

        Dim i As Integer, nParam As Integer, anDirection As CallaRo.CPatternBase.TypePatternResult()

        ' Copies each display line's colour, style and width so the pattern draws with the user's
        ' settings.
        For i = 0 To Me.NumLines - 1
            moPattern.LineColor(i) = Me.LineColor(i)
            moPattern.LineStyle(i) = Me.LineStyle(i)
            moPattern.LineWidth(i) = Me.LineWidth(i)
        Next
        ' nParam moves on only for editable pattern parameters, so system parameter k feeds the
        ' k-th editable one. For example, if pattern parameters 0 and 2 are editable, system
        ' parameters 0 and 1 go to them. Enum values are passed as strings.
        For i = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(i) Then
                If moPattern.ParameterType(i) = CallaRo.enuParamType.nspEnum Then
                    moPattern.ParameterValueString(i) = Me.ParameterValueString(nParam)
                Else
                    moPattern.ParameterValue(i) = Me.ParameterValue(nParam)
                End If
                nParam += 1
            End If
        Next

        ' The last system parameter is passed as the minimum pattern strength, and lengths 0 to
        ' 100000 allow almost any span. The returned array holds only the results that produced
        ' signals.
        anDirection = modPatternSystemUtils.RunSignals(0, oDP.NumRec - 1, _
                oDP, oSignals, oIndicators, oPlot, True, moPattern, MyBase.ParameterValue(MyBase.NumParameters - 1), 0, 100000)
        ' Draws just those signalled patterns, then the signal markers.
        Call modPatternSystemUtils.PlotSignals(anDirection, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
            ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, _
            ByVal oIndicators As CallaRo.CIndicatorLibBase)

        Dim i As Integer, nParam As Integer

        For i = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(i) Then
                If moPattern.ParameterType(i) = CallaRo.enuParamType.nspEnum Then
                    moPattern.ParameterValueString(i) = Me.ParameterValueString(nParam)
                Else
                    moPattern.ParameterValue(i) = Me.ParameterValue(nParam)
                End If
                nParam += 1
            End If
        Next

        ' The returned results are discarded; the signals are added to oSignals.
        Call modPatternSystemUtils.RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, _
               moPattern, MyBase.ParameterValue(MyBase.NumParameters - 1), 0, 100000)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' Returns the sixth entry of afMaxParam, converted from Single to Integer.
        WarmupPeriod = afMaxParam(5)

    End Function

End Class


''' <summary>
''' Same flow as the double-top system, but with a CPatternHeadShoulders.
''' </summary>
Public Class CSystemPATHNS
    Inherits CallaRo.CSystemBase

    Private moPattern As TorveRo.CPatternHeadShoulders

    Public Sub New()
        moPattern = New TorveRo.CPatternHeadShoulders
        InitializeSystem(CallaRo.enuSystemClass.gcPatternSystem)
        modPatternSystemInit.InitializePatternSystem(Me, moPattern, "CPS2: Head and Shoulders Pattern", "PAT2-HNS", "head and shoulders")
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
            ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

        Dim i As Integer, nParam As Integer, anDirection As CallaRo.CPatternBase.TypePatternResult()

        For i = 0 To Me.NumLines - 1
            moPattern.LineColor(i) = Me.LineColor(i)
            moPattern.LineStyle(i) = Me.LineStyle(i)
            moPattern.LineWidth(i) = Me.LineWidth(i)
        Next
        For i = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(i) Then
                If moPattern.ParameterType(i) = CallaRo.enuParamType.nspEnum Then
                    moPattern.ParameterValueString(i) = Me.ParameterValueString(nParam)
                Else
                    moPattern.ParameterValue(i) = Me.ParameterValue(nParam)
                End If
                nParam += 1
            End If
        Next

        anDirection = modPatternSystemUtils.RunSignals(0, oDP.NumRec - 1, _
                oDP, oSignals, oIndicators, oPlot, True, moPattern, MyBase.ParameterValue(MyBase.NumParameters - 1), 0, 100000)
        Call modPatternSystemUtils.PlotSignals(anDirection, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
            ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, _
            ByVal oIndicators As CallaRo.CIndicatorLibBase)

        Dim i As Integer, nParam As Integer

        For i = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(i) Then
                If moPattern.ParameterType(i) = CallaRo.enuParamType.nspEnum Then
                    moPattern.ParameterValueString(i) = Me.ParameterValueString(nParam)
                Else
                    moPattern.ParameterValue(i) = Me.ParameterValue(nParam)
                End If
                nParam += 1
            End If
        Next

        Call modPatternSystemUtils.RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, _
               moPattern, MyBase.ParameterValue(MyBase.NumParameters - 1), 0, 100000)

    End Sub


    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' Same warm-up rule: the sixth entry of afMaxParam.
        WarmupPeriod = afMaxParam(5)

    End Function

End Class


''' <summary>
''' Same flow and pattern class as the double-top system; only the strings passed to
''' InitializePatternSystem differ.
''' </summary>
Public Class CSystemPATTBM
    Inherits CallaRo.CSystemBase

    Private moPattern As TorveRo.CPatternTopBottom

    Public Sub New()
        moPattern = New TorveRo.CPatternTopBottom
        InitializeSystem(CallaRo.enuSystemClass.gcPatternSystem)
        modPatternSystemInit.InitializePatternSystem(Me, moPattern, "CPS2: Tops and Bottoms Pattern", "PAT2-TBM", "top and bottom")
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
            ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

        Dim i As Integer, nParam As Integer, anDirection As CallaRo.CPatternBase.TypePatternResult()

        For i = 0 To Me.NumLines - 1
            moPattern.LineColor(i) = Me.LineColor(i)
            moPattern.LineStyle(i) = Me.LineStyle(i)
            moPattern.LineWidth(i) = Me.LineWidth(i)
        Next
        For i = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(i) Then
                If moPattern.ParameterType(i) = CallaRo.enuParamType.nspEnum Then
                    moPattern.ParameterValueString(i) = Me.ParameterValueString(nParam)
                Else
                    moPattern.ParameterValue(i) = Me.ParameterValue(nParam)
                End If
                nParam += 1
            End If
        Next

        anDirection = modPatternSystemUtils.RunSignals(0, oDP.NumRec - 1, _
               oDP, oSignals, oIndicators, oPlot, True, moPattern, MyBase.ParameterValue(MyBase.NumParameters - 1), 0, 100000)
        Call modPatternSystemUtils.PlotSignals(anDirection, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
            ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, _
            ByVal oIndicators As CallaRo.CIndicatorLibBase)

        Dim i As Integer, nParam As Integer

        For i = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(i) Then
                If moPattern.ParameterType(i) = CallaRo.enuParamType.nspEnum Then
                    moPattern.ParameterValueString(i) = Me.ParameterValueString(nParam)
                Else
                    moPattern.ParameterValue(i) = Me.ParameterValue(nParam)
                End If
                nParam += 1
            End If
        Next

        Call modPatternSystemUtils.RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, _
               moPattern, MyBase.ParameterValue(MyBase.NumParameters - 1), 0, 100000)

    End Sub


    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        WarmupPeriod = afMaxParam(5)

    End Function

End Class
