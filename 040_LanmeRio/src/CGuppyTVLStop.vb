Option Explicit On
#Region "Imports"
Imports CallaRo
#End Region

''' <summary>
''' Stop that starts at the entry price and trails the fast EMA while it is above the slow EMA
''' (long) or below it (short). ParameterValue(0) is the fast EMA period and ParameterValue(1) the
''' slow one.
''' </summary>
<Serializable()>
Public Class CGuppyTVLStop
    Inherits CStopBase

    ''' <summary>
    ''' The constructor (in no file), in its siblings' shape: the two EMA periods that CalculateExit
    ''' and Plot read (defaults as their arrays are named, 25 and 50) and the two lines Plot draws,
    ''' style 0 the trailing level and style 1 the level from entry until it trails.
    ''' </summary>
    Public Sub New()
        InitializeStop(False, True, enuPriceUnit.CurrencyPrice, -1, True, True, False, INorriVo.enuEntryCalcOptions.UseEntryPrice, False)
        InitializeDescription("Guppy TVL Stop", "G-TVL", "Starts at the entry price and trails the fast EMA while it is beyond the slow EMA.")
        InitializeDisplaySettings(2, {"Trailing Stop Level", "Entry Level"}, {Drawing.Color.Red, Drawing.Color.DarkGray}, New enuLineStyle(1) {}, New Short() {1, 1})
        InitializeParameters(2, {"Fast EMA", "Slow EMA"}, {enuParamType.Integer, enuParamType.Integer}, {25, 50})
        InitializeParameterDisplaySettings(New Single() {1, 1}, New Single() {100, 200}, New Boolean(1) {})
        InitializeOptimization(New Single() {10, 30}, New Single() {40, 80}, New Single() {5, 10}, New Boolean() {True, True})
    End Sub

    ''' <summary>
    ''' Calculate Exit Levels for each bar.
    ''' </summary>
    ''' <param name="bLong">the direction of the open position</param>
    ''' <param name="oDP">the data array object</param>
    ''' <param name="oIndicators">the standard indicator object</param>
    ''' <param name="lEntryRec">the entry bar</param>
    ''' <param name="fEntryPrice">the entry price</param>
    ''' <param name="bCloseThruStop">
    ''' True  - Only close prices are used to determine a violation of the stop level. 
    ''' False - High/Low prices are used to determine a violation of the stop level. 
    ''' </param>
    ''' <param name="tExitInfo">
    '''     nExitBar initially contains the FIRST POSSIBLE exit bar that
    '''             could be exited on. Only when the price breaches the
    '''             price level(s) passed in should nExitBar be changed to
    '''             the current RECORD NUMBER (nRec).
    ''' </param>
    ''' <remarks>InitializeStop method needs to be called to complete the initialization of the stop</remarks>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean,
                                       ByVal oDP As CNSDPBase,
                                       ByVal oIndicators As CIndicatorLibBase,
                                       ByVal lEntryRec As Integer,
                                       ByVal fEntryPrice As Single, ByVal bCloseThruStop As Boolean,
                                       ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short,
                                       ByRef tExitInfo As INorriVo.TypeExitInfo)

        Dim lafLow() As Single
        Dim lafHigh() As Single
        Dim lfHigh() As Single      '(Optional bCloseThruStop) & (Optional bUseClosePrice)
        Dim lfLow() As Single       '(Optional bCloseThruStop) & (Optional bUseClosePrice)
        Dim lnRec As Integer

        Dim lnEMA As Integer
        Dim lnSlowEMA As Integer
        Dim laEMA25() As Single
        Dim laEMA50() As Single

        ' Sized to nExitBar + 2 so every bar up to nExitBar can be indexed by record number.
        ReDim laEMA25(tExitInfo.nExitBar + 1)
        ReDim laEMA50(tExitInfo.nExitBar + 1)

        ' Each EMA starts two periods plus one bar before entry, clamped at bar 0, so it has
        ' history behind it by the entry bar. Example: entry 100 and period 25 give start 49 and a
        ' count of nExitBar - 48, ending at nExitBar. Entry 30 gives -21, which is clamped to 0.
        lnEMA = System.Math.Max(0, (lEntryRec - (2 * CInt(ParameterValue(0)))) - 1)
        lnSlowEMA = System.Math.Max(0, (lEntryRec - (2 * CInt(ParameterValue(1)))) - 1)

        ' If either EMA calculation fails, tExitInfo is left as passed in.
        If Not oIndicators.indExpMovAvg(lnEMA, tExitInfo.nExitBar - lnEMA + 1, oDP.ArrClose(), ParameterValue(0), laEMA25) Then Exit Sub
        If Not oIndicators.indExpMovAvg(lnSlowEMA, tExitInfo.nExitBar - lnSlowEMA + 1, oDP.ArrClose(), ParameterValue(1), laEMA50) Then Exit Sub

        ' lafHigh/lafLow follow bCloseThruStop and are the prices tested against the level.
        If bCloseThruStop Then
            lafHigh = oDP.ArrClose()
            lafLow = oDP.ArrClose()
        Else
            lafHigh = oDP.ArrHigh()
            lafLow = oDP.ArrLow()
        End If

        If mbUseClosePrice Then
            lfHigh = oDP.ArrClose()
            lfLow = oDP.ArrClose()
        Else
            lfHigh = oDP.ArrHigh()
            lfLow = oDP.ArrLow()
        End If

        ' The level starts at the entry price but is inactive, so a move through the entry price
        ' alone never exits. bActive turns on the first time the EMAs move the level.
        tExitInfo.fCurrentLossLevel = fEntryPrice
        tExitInfo.fNextLossLevel = fEntryPrice
        tExitInfo.bActive = False

        If bLong Then
            ' The scan ends at the first breach. When no bar breaches, nExitBar keeps its incoming
            ' value.
            For lnRec = lEntryRec + 1 To tExitInfo.nExitBar
                ' The level tested on this bar is the one set from the previous bar's EMAs. This
                ' bar's EMAs only take effect from the next bar.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' Check to see if the existing loss level has been triggered
                If lafLow(lnRec) <= tExitInfo.fCurrentLossLevel And tExitInfo.bActive Then
                    tExitInfo.nExitBar = lnRec
                    tExitInfo.nSigExit = enuStops.ss_Guppy_CBL
                    Exit Sub
                End If

                ' The fast EMA is above the slow EMA, which is above the loss level:
                ' trail the loss level up to the fast EMA.
                If laEMA25(lnRec) > laEMA50(lnRec) And laEMA50(lnRec) > tExitInfo.fCurrentLossLevel Then
                    ' Because fast > slow > current level, the new level lies above the current
                    ' one before rounding, so the long stop only ratchets up. Example: level
                    ' 10.00, fast EMA 10.40 and slow EMA 10.20 set 10.40, which is tested from the
                    ' next bar.
                    tExitInfo.fNextLossLevel = RoundLevel(laEMA25(lnRec), oDP.TickSize)
                    tExitInfo.bActive = True
                End If
            Next lnRec
        Else
            For lnRec = lEntryRec + 1 To tExitInfo.nExitBar
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' Check to see if the existing loss level has been triggered
                If lafHigh(lnRec) >= tExitInfo.fCurrentLossLevel And tExitInfo.bActive Then
                    tExitInfo.nExitBar = lnRec
                    tExitInfo.nSigExit = enuStops.ss_Guppy_CBL
                    GoTo ShortExit
                End If

                ' The fast EMA is below the slow EMA, which is below the loss level:
                ' trail the loss level down to the fast EMA.
                If laEMA25(lnRec) < laEMA50(lnRec) And laEMA50(lnRec) < tExitInfo.fCurrentLossLevel Then
                    ' Mirror of the long case: fast < slow < current level, so the short stop only
                    ' moves down.
                    tExitInfo.fNextLossLevel = RoundLevel(laEMA25(lnRec), oDP.TickSize)
                    tExitInfo.bActive = True
                End If
            Next lnRec
        End If

        Return

ShortExit:
        Return

    End Sub

    ''' <summary>
    ''' Plot the price series associated with the stop 
    ''' (used for both live runs and files for the Gind sentence)
    ''' Note: if the bar is calculated from the close price, the 
    ''' plotted bar may not contain the exact high and low prices.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase,
                              ByVal oSignals As CSignalsBase,
                              ByVal oIndicators As CIndicatorLibBase,
                              ByVal oPlot As CSystemPlotBase,
                              ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

        Dim nStartEntryRec As Integer
        Dim nEndEntryRec As Integer
        Dim nCurExitRec As Integer
        Dim nRec As Integer
        Dim lnRec As Integer

        Dim lfLevel As Single        ' The current test stop level
        Dim lbLong As Boolean        ' The current position is long
        Dim lbContinue As Boolean

        Dim laEMA25() As Single
        Dim laEMA50() As Single
        Dim lafExitLine() As Single      ' Stop levels once the trailing level is active
        Dim lafEntryLine() As Single     ' Stop levels until the trailing level becomes active

        Dim lfHigh() As Single      '(Optional bCloseThruStop) & (Optional bUseClosePrice)
        Dim lfLow() As Single       '(Optional bCloseThruStop) & (Optional bUseClosePrice)

        Dim lfCurrentCBL As Single
        Dim lnCBLStartEntryRec As Integer
        Dim lbCBLEntered As Boolean
        Dim lf As Single
        Dim ln As Integer

        Dim lafLineX()() As Single                          ' Points for each line - first index is line index
        Dim lafLineY()() As Single                          ' Points for each line - first index is line index
        Dim lanNumLinePoints() As Integer                   ' Number of points for each line - index is line index
        Dim lanLineStyleIndex() As Short
        Dim lnLine As Integer

        ReDim laEMA25(oDP.NumRec - 1)
        ReDim laEMA50(oDP.NumRec - 1)
        ReDim lafExitLine(oDP.NumRec - 1)
        ReDim lafEntryLine(oDP.NumRec - 1)

        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose(), ParameterValue(0), laEMA25) Then Exit Sub
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose(), ParameterValue(1), laEMA50) Then Exit Sub


        If oDP.NumRec <= 0 Then Exit Sub

        If mbUseClosePrice Then
            lfHigh = oDP.ArrClose()
            lfLow = oDP.ArrClose()
        Else
            lfHigh = oDP.ArrHigh()
            lfLow = oDP.ArrLow()
        End If

        ' Lines from all trades are collected first and then drawn in one call after the loop.
        lbContinue = oSignals.GetNextTrade(0, nStartEntryRec, nCurExitRec, nEndEntryRec, nRec, lfLevel, lbLong)

        Do While lbContinue
            ' Calculate the initial CBL
            lfCurrentCBL = lfLevel
            ln = nStartEntryRec
            ' Each trade starts from lfLevel returned by GetNextTrade. An lnCBLStartEntryRec of 0
            ' means the trailing level has not become active yet.
            lnCBLStartEntryRec = 0
            lbCBLEntered = False

            lafEntryLine(ln) = lfCurrentCBL

            If lbLong Then
                For lnRec = nStartEntryRec + 1 To nCurExitRec
                    ' lf holds the level from before this bar's EMA update, so the breach test and
                    ' the stored line value on this bar both use the previous level.
                    lf = lfCurrentCBL

                    ' Check to see if the existing loss level has been triggered
                    If lfLow(lnRec) <= lf And lbCBLEntered Then
                        nCurExitRec = lnRec
                        lafExitLine(lnRec) = lf
                        Exit For
                    End If

                    ' The fast EMA is above the slow EMA, which is above the loss level:
                    ' trail the loss level up to the fast EMA.
                    If laEMA25(lnRec) > laEMA50(lnRec) And laEMA50(lnRec) > lf Then
                        lfCurrentCBL = RoundLevel(laEMA25(lnRec), oDP.TickSize)
                        If Not lbCBLEntered Then
                            lbCBLEntered = True
                            lnCBLStartEntryRec = lnRec

                            ' The entry line ends where the trailing line starts
                            lafEntryLine(lnRec) = lf
                        End If
                    End If

                    ' Set the value of the CBL entry and exit values. Note that the CBL
                    ' line from Entry to Exit has zero length until the exit is triggered.
                    If lbCBLEntered Then
                        lafExitLine(lnRec) = lf
                    Else
                        lafEntryLine(lnRec) = lf
                    End If
                Next lnRec
            Else
                For lnRec = nStartEntryRec + 1 To nCurExitRec
                    ' As in the long branch, lf holds the previous level for both the test and the
                    ' stored value on this bar.
                    lf = lfCurrentCBL

                    ' Check to see if the existing loss level has been triggered
                    If lfHigh(lnRec) >= lf And lbCBLEntered Then
                        nCurExitRec = lnRec
                        lafExitLine(lnRec) = lf
                        Exit For
                    End If

                    ' The fast EMA is below the slow EMA, which is below the loss level:
                    ' trail the loss level down to the fast EMA.
                    If laEMA25(lnRec) < laEMA50(lnRec) And laEMA50(lnRec) < lf Then
                        lfCurrentCBL = RoundLevel(laEMA25(lnRec), oDP.TickSize)
                        If Not lbCBLEntered Then
                            lbCBLEntered = True
                            lnCBLStartEntryRec = lnRec

                            ' The entry line ends where the trailing line starts
                            lafEntryLine(lnRec) = lf
                        End If
                    End If

                    ' Set the value of the CBL entry and exit values. Note that the CBL
                    ' line from Entry to Exit has zero length until the exit is triggered.
                    If lbCBLEntered Then
                        lafExitLine(lnRec) = lf
                    Else
                        lafEntryLine(lnRec) = lf
                    End If
                Next lnRec
            End If

            ' If the level never became active, the entry line runs to the exit bar. The exit line
            ' then starts and ends on the same bar, so PlotPolyLine draws nothing for it.
            If lnCBLStartEntryRec = 0 Then lnCBLStartEntryRec = nCurExitRec

            ' Draw the CBL line for this trade
            Call PlotPolyLine(nStartEntryRec, lnCBLStartEntryRec, lafEntryLine, 1, lafLineX, lafLineY, lanNumLinePoints, _
                                lanLineStyleIndex, lnLine)

            ' The entry line uses style index 1 and the exit line uses index 0.
            If lnCBLStartEntryRec > 0 Then
                ' Draw the Exit line for this trade
                Call PlotPolyLine(lnCBLStartEntryRec, nCurExitRec, lafExitLine, 0, lafLineX, lafLineY, lanNumLinePoints, _
                                    lanLineStyleIndex, lnLine)
            End If

            lbContinue = oSignals.GetNextTrade(nEndEntryRec, nStartEntryRec, nCurExitRec, nEndEntryRec, nRec, lfLevel, lbLong)
        Loop

        ' Plot all the lines
        Call PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, lafLineX, lafLineY, lanNumLinePoints, lanLineStyleIndex, lnLine, manLineColor, manLineStyle, manLineWidth)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "Guppy Trailing CBL Stop."
        End Get
    End Property

    ''' <summary>
    ''' Appends one polyline of bar index against value, for bars nStartRec to nEndRec, to the
    ''' jagged arrays, growing them as needed, and counts it in nNumLines. Example: bars 10 to 14
    ''' add five points with X from 10 to 14.
    ''' </summary>
    Public Sub PlotPolyLine(ByVal nStartRec As Integer,
                            ByVal nEndRec As Integer,
                            ByVal afValues() As Single,
                            ByVal nStyleIndex As Short,
                            ByRef afX()() As Single,
                            ByRef afY()() As Single,
                            ByRef anNumPoints() As Integer,
                            ByRef anStyleIndex() As Short,
                            ByRef nNumLines As Integer)

        Dim lnNumPoints As Integer
        Dim lnMaxLines As Integer
        Dim lnRec As Integer
        Dim nStartLine As Integer             ' The row at which to expand the array to

        lnNumPoints = nEndRec - nStartRec + 1

        ' A line needs at least two points. A single bar or a reversed range adds nothing and
        ' leaves nNumLines unchanged.
        If lnNumPoints <= 1 Then Exit Sub

        ' nStartLine is the current capacity. The arrays may still be Nothing before the first
        ' line, so Length is only read once a line exists.
        If nNumLines = 0 Then nStartLine = 0 Else nStartLine = anNumPoints.Length

        ' The arrays grow by 8 rows when full. Example: 8 lines stored in a capacity of 8 gives 9
        ' > 8, so the capacity becomes 16.
        If nNumLines + 1 > nStartLine Then
            lnMaxLines = nStartLine + 8
            ReDim Preserve afX(lnMaxLines - 1)
            ReDim Preserve afY(lnMaxLines - 1)
            ReDim Preserve anNumPoints(lnMaxLines - 1)
            ReDim Preserve anStyleIndex(lnMaxLines - 1)
        End If

        ' Allocates this row's point arrays. The row is new, so there is nothing to preserve.
        ReDim Preserve afX(nNumLines)(lnNumPoints - 1)
        ReDim Preserve afY(nNumLines)(lnNumPoints - 1)

        For lnRec = 0 To lnNumPoints - 1
            afX(nNumLines)(lnRec) = nStartRec + lnRec
            afY(nNumLines)(lnRec) = afValues(nStartRec + lnRec)
        Next lnRec

        anNumPoints(nNumLines) = lnNumPoints
        anStyleIndex(nNumLines) = nStyleIndex

        nNumLines = nNumLines + 1

    End Sub

    ''' <summary>
    ''' Copies the jagged line arrays into rectangular arrays and draws every line in one call.
    ''' </summary>
    Public Sub PlotPriceMultiPolyLine(ByVal oPlot As CSystemPlotBase,
                                 ByVal nStartRec As Integer,
                                 ByVal nEndRec As Integer,
                                 ByVal afX()() As Single,
                                 ByVal afY()() As Single,
                                 ByVal anNumPoints() As Integer,
                                 ByVal anStyleIndex() As Short,
                                 ByVal nNumLines As Integer,
                                 ByVal anLineColor() As Integer,
                                 ByVal anLineStyle() As enuLineStyle,
                                 ByVal anLineWidth() As Short)

        Dim lnX(,) As Single
        Dim lnY(,) As Single
        Dim lnMaxNumPoints As Integer = -1
        Dim lanScreenX() As Integer             ' Screen X value corresponding to each i

        Dim n As Integer
        Dim nn As Integer

        ' With no lines, nothing is drawn and the arrays, which may still be Nothing, are never
        ' read.
        If nNumLines = 0 Then Exit Sub

        For n = 0 To nNumLines - 1
            If anNumPoints(n) > lnMaxNumPoints Then lnMaxNumPoints = anNumPoints(n)
        Next n

        ' Only the first anNumPoints(n) points of row n are set. Rows shorter than the longest
        ' line keep zeros beyond that.
        ReDim lnX(nNumLines, lnMaxNumPoints)
        ReDim lnY(nNumLines, lnMaxNumPoints)

        For n = 0 To nNumLines - 1
            For nn = 0 To anNumPoints(n) - 1
                lnX(n, nn) = afX(n)(nn)
                lnY(n, nn) = afY(n)(nn)
            Next nn
        Next n

        ' The arrays are ByVal, so these ReDims replace only the local references. They drop the
        ' spare rows left by growth in steps of 8 without changing the caller's arrays. lanScreenX
        ' goes out as zeros, one per line.
        ReDim Preserve lanScreenX(nNumLines - 1)
        ReDim Preserve anNumPoints(nNumLines - 1)
        ReDim Preserve anStyleIndex(nNumLines - 1)

        oPlot.PlotPriceMultiPolyLine(lnX, lnY, lanScreenX, anNumPoints, anStyleIndex, nNumLines, anLineColor, anLineStyle, anLineWidth)

    End Sub

End Class
