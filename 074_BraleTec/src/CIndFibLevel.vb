' Two price indicators built on the BraleTec pivot tracker. CIndFibLevel turns each pivot update
' into one Fibonacci projection line. CIndHarmonicRetracement draws the swings between pivots and
' labels each with the nearest ratio from a fixed list; it can also project retracement lines from
' the last swing to the final bar. Both compute Wilder's volatility first, then feed high, low,
' close and volatility to CPivots.bCalculatePivots one bar at a time, reading the sign of its
' return and the pivot arrays it keeps. In each class, Plot goes through a private
' CalculateIndicator; in CIndFibLevel, GetEntryFilterData does too.
Imports System.Drawing
Imports CallaRo

Public Class CIndFibLevel
    Inherits CIndicatorBase

    Public Sub New()
        Dim sLongDescription As String = "Pivot Points with displayed measurements"
        Dim asLineNames() As String = {"Pivot", "Major Fib", "Minor Fib"}
        Dim amLineColor() As Color = {Color.Blue, Color.Blue, Color.Blue}
        Dim amLineStyle() As enuLineStyle = {enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Dash}
        Dim amLineWidth() As Short = {1, 2, 1}
        Dim asParameterNames() As String = {"Sensitivity", "ATR Periods", "Level"}
        Dim amParameterType() As enuParamType = {enuParamType.None, enuParamType.Period_Max, enuParamType.None}
        ' Defaults are sensitivity 2, 14 volatility periods, and a level multiplier of 1.618 that
        ' CalculateIndicator applies to the latest pivot range.
        Dim amParamValue() As Single = {2, 14, 1.618}
        Dim amParamNumSteps() As Single = {0, 2, 0}
        Dim amParamStepSize() As Single = {10.0F, 100.0F, 3.618}
        Dim amParamDefaultNumSteps() As Single = {0, 2, 0}
        Dim amParamDefaultStepSize() As Single = {10.0F, 100.0F, 3.618}
        Dim amParamMinimumStepSize() As Single = {0.25, 1, 0.05}
        Dim abParamOrder() As Boolean = {True, False, False}

        InitializeIndicator(enuIndicatorType.Price)
        InitializeDescription("Fibonacci Level", "Fib", sLongDescription)
        ' The counts passed here are written as 3, so they must be kept equal to the lengths of
        ' the arrays.
        InitializeDisplaySettings(3, asLineNames, amLineColor, amLineStyle, amLineWidth)
        InitializeParameters(3, asParameterNames, amParameterType, amParamValue)
        InitializeParameterDisplaySettings(amParamDefaultNumSteps, amParamDefaultStepSize)
        InitializeOptimization(amParamNumSteps, amParamStepSize, amParamMinimumStepSize, abParamOrder)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Rejects sensitivity at or below zero and volatility periods at or below 2, so exactly 2
        ' fails as well; the level parameter is not checked.
        If ParameterValue(0) <= 0 Then
            sErrorDescription = "Sensitivity must be greater than zero"
            Return False
        End If

        If ParameterValue(1) <= 2 Then
            sErrorDescription = "Periods cannot be less than two."
            Return False
        End If

        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afFibLevel() As Single = Nothing
        ' The return value and the filled array are discarded here; only the drawing matters.
        CalculateIndicator(oDP, oIndicators, ParameterValue(0), ParameterValue(1), True, oPlot, afFibLevel)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Long and short filters are the same array reference, and bSeperateArrays is set False to
        ' say so.
        If CalculateIndicator(oDP, oIndicators, ParameterValue(0), ParameterValue(1), False, Nothing, afLongIndicator) = False Then Return False
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True
    End Function

    Private Function CalculateIndicator(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal fSens As Single, ByVal ATR_Periods As Integer, ByVal bPlot As Boolean, ByRef oPlot As CallaRo.CSystemPlotExBase, ByRef afFibLevel() As Single) As Boolean

        'Copy day trade info to locals for speed and convenience
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim afClose() As Single = oDP.ArrClose
        Dim fStop As Single
        Dim afATR() As Single = Nothing
        Dim n As Integer

        Dim nCount As Integer = 0

        ' ReDim fills the array with zeros, so bar 0 and every bar before the first qualifying
        ' pivot stay at 0.
        ReDim afFibLevel(oDP.NumRec - 1)

        oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, ATR_Periods, afATR)

        ' The tracker is built on the same arrays with start 0 and the sensitivity; the bar-0 call
        ' only primes its state and never produces a level.
        Dim cPivot As New BraleTec.CPivots(afHigh, afLow, afClose, 0, fSens)
        With cPivot
            fStop = .bCalculatePivots(afHigh, afLow, afClose, afATR, 0)

            For n = 1 To oDP.NumRec - 1
                ' calculate new stops
                fStop = .bCalculatePivots(afHigh, afLow, afClose, afATR, n)

                ' A positive return projects up from the latest low pivot: with low 100, high 110
                ' and Level 1.618 the value is 100 + 1.618 × 10 = 116.18. nCount is incremented
                ' before the test, so only the third and later nonzero returns give a level, and
                ' the first two write 0.
                If fStop > 0 Then
                    nCount += 1
                    If nCount > 2 Then
                        afFibLevel(n) = .afLowPivot(0) + ParameterValue(2) * (.afHighPivot(0) - .afLowPivot(0))
                    Else
                        afFibLevel(n) = 0
                    End If

                ElseIf fStop < 0 Then
                    nCount += 1

                    If nCount > 2 Then
                        afFibLevel(n) = .afHighPivot(0) - ParameterValue(2) * (.afHighPivot(0) - .afLowPivot(0))
                    Else
                        afFibLevel(n) = 0
                    End If
                Else
                    ' A zero return carries the previous bar's level forward, so the line stays
                    ' flat between pivot events.
                    afFibLevel(n) = afFibLevel(n - 1)
                End If
            Next
        End With

        If bPlot = True Then
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afFibLevel, manLineColor(0), manLineStyle(0), manLineWidth(0))
        End If
        Return True
    End Function
End Class

Public Class CIndHarmonicRetracement
    Inherits CIndicatorBase

    ''' <summary>
    ''' FibLevel and FibType are parallel lists rebuilt by PopulateFibs on each CalculateIndicator
    ''' call. FibLevel holds ratios in ascending order, and FibType holds the display line index (1
    ''' major, 2 minor) for the same entry. FindFibLevel and the projection block need them filled
    ''' first.
    ''' </summary>
    Private FibLevel As ArrayList
    Private FibType As ArrayList
    ''' <summary>
    ''' The lowest finite Single value, written to every bar of the filter data.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.402823466E+38

    Public Sub New()
        Dim sLongDescription As String = "Swings between pivots labelled with the nearest Fibonacci ratio"
        ' 0 the swings, 1 and 2 the major and minor retracement lines, 3 the labels
        Dim asLineNames() As String = {"Swing", "Major Fib", "Minor Fib", "Text"}
        Dim amLineColor() As Color = {Color.Blue, Color.Blue, Color.Blue, Color.Black}
        Dim amLineStyle() As enuLineStyle = {enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Dash, enuLineStyle.Solid}
        Dim amLineWidth() As Short = {1, 2, 1, 1}
        ' As the formula language passes them: sensitivity, ATR periods, minor levels, lines
        Dim asParameterNames() As String = {"Sensitivity", "ATR Periods", "Minor Levels", "Retracement Lines"}
        Dim amParameterType() As enuParamType = {enuParamType.None, enuParamType.Period_Max, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeBoolean}
        ' Defaults: minor levels off, retracement lines on. The two booleans are stored as 0/1
        ' Singles and tested as nonzero.
        Dim amParamValue() As Single = {2, 14, 0, 1}
        Dim amParamNumSteps() As Single = {0, 2, 0, 0}
        Dim amParamStepSize() As Single = {10.0F, 100.0F, 1, 1}
        Dim amParamMinimumStepSize() As Single = {0.25, 1, 1, 1}
        Dim abParamOrder() As Boolean = {True, False, False, False}

        InitializeIndicator(enuIndicatorType.Price)
        InitializeDescription("Harmonic Retracement", "HRI", sLongDescription)
        InitializeDisplaySettings(4, asLineNames, amLineColor, amLineStyle, amLineWidth)
        InitializeParameters(4, asParameterNames, amParameterType, amParamValue)
        ' The count of 4 given above must match the lengths of the arrays.
        InitializeParameterDisplaySettings(amParamNumSteps, amParamStepSize)
        InitializeOptimization(amParamNumSteps, amParamStepSize, amParamMinimumStepSize, abParamOrder)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If ParameterValue(0) <= 0 Then 'sensitivity
            sErrorDescription = "Sensitivity must be greater than zero"
            Return (False)
        End If
        If ParameterValue(1) <= 2 Then
            sErrorDescription = "Periods cannot be less than two."
            Return (False)
        End If
        Return (True)
    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        CalculateIndicator(oDP, oIndicators, ParameterValue(0), ParameterValue(1), True, oPlot)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Nothing is calculated here: every bar gets FLT_FLOOR, one array is returned for both
        ' long and short, and bSeperateArrays is left as the caller passed it.
        ReDim afLongIndicator(oDP.NumRec - 1)
        Dim i As Integer
        For i = 0 To oDP.NumRec - 1
            afLongIndicator(i) = FLT_FLOOR
        Next
        afShortIndicator = afLongIndicator
        Return (True)
    End Function

    Private Function CalculateIndicator(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal Sens As Single, ByVal ATR_Periods As Integer, ByVal bPlot As Boolean, ByRef oPlot As CSystemPlotExBase) As Boolean

        Dim NumRec As Integer
        Dim n As Integer
        Dim afLevel(oDP.NumRec - 1) As Single

        'Copy day trade info to locals for speed and convenience
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        ' A nonzero parameter 3 enables the final projection block; a nonzero parameter 2 makes
        ' PopulateFibs add six minor ratios.
        Dim bDrawText As Boolean = Not (Me.mafParamValue(3) = 0)
        Dim afATR() As Single = Nothing
        Dim nCount As Integer = 0

        NumRec = oDP.NumRec
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        oIndicators.indWildersVolatility(0, NumRec, afHigh, afLow, afClose, ATR_Periods, afATR)
        PopulateFibs(Not (Me.mafParamValue(2) = 0))

        Dim cPivot As New BraleTec.CPivots(afHigh, afLow, afClose, 0, Sens)
        With cPivot
            ' n is still 0 here, so this call primes the tracker at bar 0; afLevel keeps each
            ' bar's return only to read its sign.
            afLevel(n) = .bCalculatePivots(afHigh, afLow, afClose, afATR, 0)

            For n = 1 To NumRec - 1
                ' calculate new stops
                afLevel(n) = .bCalculatePivots(afHigh, afLow, afClose, afATR, n)
                ' A positive return draws the latest swing from the high pivot bar to the low
                ' pivot bar. nCount is tested before it is incremented, so labels start with the
                ' fourth nonzero return, one later than in CIndFibLevel.
                If afLevel(n) > 0 Then
                    If bPlot Then
                        ' First Terminal
                        oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), .anLowBar(0), .afLowPivot(0), Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))

                        If nCount > 2 Then

                            ' Draw RetLevel Line
                            Dim RetX As Integer
                            Dim RetY As Single
                            ' The label sits beside the midpoint of the swing, 2.5 volatility
                            ' units from the line joining its ends.
                            LocateText(.anHighBar(0), .anLowBar(0), afHigh, afLow, 2.5 * afATR(n), RetX, RetY)

                            ' The ratio compares the latest swing (high0 to low0) with the prior
                            ' swing (low1 to high0). For example, low1 100, high0 120 and low0 109
                            ' give 11/20 = 0.55, nearest 0.5; the tick is at 120 − 0.5 × 20 = 110,
                            ' one bar either side of the low bar.
                            Dim fLevel As Single = FindFibLevel(.afLowPivot(1), .afHighPivot(0), .afLowPivot(0))
                            oPlot.PlotPriceText(RetX, RetY, CStr(fLevel), 0, 0, Me.manLineColor(3), Nothing, enuTextFormat.Normal)
                            oPlot.PlotPriceLine(.anLowBar(0) - 1, .afHighPivot(0) - fLevel * (.afHighPivot(0) - .afLowPivot(1)), .anLowBar(0) + 1, .afHighPivot(0) - fLevel * (.afHighPivot(0) - .afLowPivot(1)), Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))
                        End If
                    End If
                    nCount += 1

                ElseIf afLevel(n) < 0 Then
                    If bPlot Then
                        oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), .anLowBar(0), .afLowPivot(0), Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))

                        If nCount > 2 Then

                            ' Draw RetLevel Line
                            Dim RetX As Integer
                            Dim RetY As Single
                            LocateText(.anHighBar(0), .anLowBar(0), afHigh, afLow, 2.5 * afATR(n), RetX, RetY)

                            ' Mirror case: the ratio compares the latest swing with the prior one
                            ' from high1 down to low0, and the tick sits at low0 + level × (high1
                            ' − low0) around the high bar.
                            Dim fLevel As Single = FindFibLevel(.afHighPivot(1), .afLowPivot(0), .afHighPivot(0))
                            oPlot.PlotPriceText(RetX, RetY, CStr(fLevel), 0, 0, Me.manLineColor(3), Nothing, enuTextFormat.Normal)
                            oPlot.PlotPriceLine(.anHighBar(0) - 1, .afLowPivot(0) + fLevel * (.afHighPivot(1) - .afLowPivot(0)), .anHighBar(0) + 1, .afLowPivot(0) + fLevel * (.afHighPivot(1) - .afLowPivot(0)), Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))
                        End If
                    End If
                    nCount += 1
                End If

            Next

            If bPlot And bDrawText Then
                Dim fRetLevel As Single
                ' After the loop the pivots hold the final swing. When the low pivot is more
                ' recent, 0 is at the low, 1 is at the high, and each ratio is measured up from
                ' the low: low 100, high 120 and 0.618 give 112.36.
                If .anLowBar(0) > .anHighBar(0) Then

                    ' Draw Fib Lines
                    '   0 Level
                    oPlot.PlotPriceLine(.anLowBar(0), .afLowPivot(0), oDP.NumRec - 1, .afLowPivot(0), Me.manLineColor(1), Me.manLineStyle(1), Me.manLineWidth(1))
                    oPlot.PlotPriceText(oDP.NumRec - 1, .afLowPivot(0), CStr(0), 0, 0, Me.manLineColor(3), Nothing, enuTextFormat.Normal)
                    '   100 Level
                    oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), oDP.NumRec - 1, .afHighPivot(0), Me.manLineColor(1), Me.manLineStyle(1), Me.manLineWidth(1))
                    oPlot.PlotPriceText(oDP.NumRec - 1, .afHighPivot(0), CStr(1), 0, 0, Me.manLineColor(3), Nothing, enuTextFormat.Normal)

                    For n = 0 To FibLevel.Count - 1
                        fRetLevel = .afLowPivot(0) + CSng(FibLevel(n)) * (.afHighPivot(0) - .afLowPivot(0))
                        oPlot.PlotPriceLine(.anLowBar(0), fRetLevel, oDP.NumRec - 1, fRetLevel, Me.manLineColor(CInt(FibType(n))), Me.manLineStyle(CInt(FibType(n))), Me.manLineWidth(CInt(FibType(n))))
                        oPlot.PlotPriceText(oDP.NumRec - 1, fRetLevel, CStr(FibLevel(n)), 0, 0, Me.manLineColor(3), Nothing, enuTextFormat.Normal)
                    Next
                Else
                    ' Draw Fib Lines
                    '   0 Level
                    oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), oDP.NumRec - 1, .afHighPivot(0), Me.manLineColor(1), Me.manLineStyle(1), Me.manLineWidth(1))
                    oPlot.PlotPriceText(oDP.NumRec - 1, .afHighPivot(0), CStr(0), 0, 0, Me.manLineColor(3), Nothing, enuTextFormat.Normal)
                    '   100 Level
                    oPlot.PlotPriceLine(.anLowBar(0), .afLowPivot(0), oDP.NumRec - 1, .afLowPivot(0), Me.manLineColor(1), Me.manLineStyle(1), Me.manLineWidth(1))
                    oPlot.PlotPriceText(oDP.NumRec - 1, .afLowPivot(0), CStr(1), 0, 0, Me.manLineColor(3), Nothing, enuTextFormat.Normal)

                    For n = 0 To FibLevel.Count - 1
                        fRetLevel = .afHighPivot(0) - CSng(FibLevel(n)) * (.afHighPivot(0) - .afLowPivot(0))
                        oPlot.PlotPriceLine(.anHighBar(0), fRetLevel, oDP.NumRec - 1, fRetLevel, Me.manLineColor(CInt(FibType(n))), Me.manLineStyle(CInt(FibType(n))), Me.manLineWidth(CInt(FibType(n))))
                        oPlot.PlotPriceText(oDP.NumRec - 1, fRetLevel, CStr(FibLevel(n)), 0, 0, Me.manLineColor(3), Nothing, enuTextFormat.Normal)
                    Next
                End If

            End If

        End With

        Return True
    End Function

    Private Sub LocateText(ByVal HighX As Integer, ByVal LowX As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal fOffset As Single, ByRef TextX As Integer, ByRef TextY As Single)

        ' TextX is the midpoint bar, and CInt rounds halves to even, so bars 10 and 15 give 12.
        TextX = CInt((HighX + LowX) / 2)
        ' Slope of the straight line from the high at HighX to the low at LowX, so the two bars
        ' must differ. With HighX 20 at 120 and LowX 10 at 100 the slope is 2, TextX is 15, and
        ' fBase = 2 × (15 − 20) + 120 = 110.
        Dim fBarM As Single = (afHigh(HighX) - afLow(LowX)) / CSng(HighX - LowX)
        Dim fBase As Single = fBarM * (TextX - HighX) + afHigh(HighX)

        ' When the midpoint bar's high is above the line, the text goes below the line by the
        ' offset; otherwise it goes above.
        If afHigh(TextX) > fBase Then
            TextY = fBase - fOffset
        Else
            TextY = fBase + fOffset
        End If

    End Sub

    Private Function FindFibLevel(ByVal A As Single, ByVal B As Single, ByVal C As Single) As Single
        Dim fCurRet As Single
        Dim n As Integer

        ' A zero A−B span makes the ratio infinite or NaN; every comparison below then fails and
        ' the last level is returned.
        fCurRet = Math.Abs(B - C) / Math.Abs(A - B)
        ' The list must be in ascending order: the distance to successive levels falls, then
        ' rises, so the first level nearer than its successor is the nearest, and a tie goes to
        ' the larger level. With 0.55 and majors only, 0.38 loses to 0.5, and 0.5 (0.05) beats
        ' 0.618 (0.068).
        For n = 0 To FibLevel.Count - 2
            If Math.Abs(fCurRet - CSng(FibLevel.Item(n))) < Math.Abs(fCurRet - CSng(FibLevel.Item(n + 1))) Then
                Return CSng(FibLevel(n))
            End If
        Next
        Return CSng(FibLevel(FibLevel.Count - 1))
    End Function

    Private Sub PopulateFibs(ByVal bUseMinors As Boolean)
        FibLevel = New ArrayList
        FibType = New ArrayList

        ' Major ratios are always added: 0.38, 0.5, 0.618, 1.0, 1.618, 2.0, 2.618 and 3.618.
        ' Minors add 0.789, 0.886, 1.13, 1.27, 2.24 and 3.0, for 8 or 14 entries in all. Additions
        ' must stay in ascending order for FindFibLevel, and each FibLevel.Add must pair with one
        ' FibType.Add.
        FibLevel.Add(0.38)
        FibType.Add(1)
        FibLevel.Add(0.5)
        FibType.Add(1)
        FibLevel.Add(0.618)
        FibType.Add(1)

        If bUseMinors Then
            FibLevel.Add(0.789)
            FibType.Add(2)
        End If

        If bUseMinors Then
            FibLevel.Add(0.886)
            FibType.Add(2)
        End If

        FibLevel.Add(1.0)
        FibType.Add(1)

        If bUseMinors Then
            FibLevel.Add(1.13)
            FibType.Add(2)
        End If

        If bUseMinors Then
            FibLevel.Add(1.27)
            FibType.Add(2)
        End If
        FibLevel.Add(1.618)
        FibType.Add(1)

        FibLevel.Add(2.0)
        FibType.Add(1)

        If bUseMinors Then
            FibLevel.Add(2.24)
            FibType.Add(2)
        End If
        FibLevel.Add(2.618)
        FibType.Add(1)

        If bUseMinors Then
            FibLevel.Add(3.0)
            FibType.Add(2)
        End If

        FibLevel.Add(3.618)
        FibType.Add(1)
    End Sub

End Class 'CIndHarmonicRetracement
