Option Explicit On
#Region "Imports"
Imports System.Math
Imports CallaRo
#End Region

''' <summary>
''' Countback line stop that trails. It moves only when price sets a new extreme since entry and the
''' countback level at that bar lies beyond the current stop, so a long stop never falls and a short
''' stop never rises.
''' </summary>
<Serializable()>
Public Class CGuppyTrailingCBLStop
    Inherits CStopBase

    Public Sub New()
        Const psCOMMENTS As String = "After the stop level is violated we 'sleep' for a period of time and check the stop again."
        Dim lsaParamNames() As String
        Dim ladParamTypes() As enuParamType
        Dim lafDefaultOpPrec() As Single
        Dim lafDefaultOpStart() As Single
        Dim lafDefaultOpStop() As Single
        Dim lafDefaultOpStep() As Single
        Dim laafOpFixed(0) As Single             ' One i(row), colums j
        Dim labOpFixed(0) As Boolean
        Dim labParamDateIntervalFlag(0) As Boolean

        Dim lsaLineNames() As String
        Dim laColorCodes() As System.Drawing.Color
        Dim ladLineStyle(0) As enuLineStyle
        Dim lanLineWidth() As Short


        lsaLineNames = {"Stop Level"}
        laColorCodes = {Drawing.Color.Red}
        lanLineWidth = {1}

        ReDim lsaParamNames(0)
        ReDim ladParamTypes(0)
        ReDim lafDefaultOpPrec(0)
        ReDim lafDefaultOpStart(0)
        ReDim lafDefaultOpStop(0)
        ReDim lafDefaultOpStep(0)

        lsaParamNames(0) = "Count"
        ladParamTypes(0) = enuParamType.Integer
        lafDefaultOpPrec(0) = 3
        lafDefaultOpStart(0) = 1
        lafDefaultOpStop(0) = 4
        lafDefaultOpStep(0) = 1
        laafOpFixed(0) = 4

        InitializeStop(False, True, enuPriceUnit.CurrencyPrice, -1, True, True, False, INorriVo.enuEntryCalcOptions.UseEntryPrice, False)
        InitializeDescription("Guppy Trailing CBL Stop", "G-TCBLS", psCOMMENTS)
        InitializeDisplaySettings(1, lsaLineNames, laColorCodes, ladLineStyle, lanLineWidth)
        InitializeParameters(1, lsaParamNames, ladParamTypes, lafDefaultOpPrec)
        InitializeParameterDisplaySettings(lafDefaultOpStart, lafDefaultOpStop, labParamDateIntervalFlag)
        InitializeOptimization(lafDefaultOpStep, laafOpFixed, lafDefaultOpStart, labOpFixed)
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
        ' Indexed by record number. CalculateCountback fills it from lEntryRec through nExitBar.
        Dim laCBL(oDP.NumRec - 1) As Single

        Dim lfExtreme As Single                         ' Highest high (long) or lowest low (short) since entry
        Dim lfCurrentLevel As Single = fEntryPrice      ' The stop level tested on the current bar
        Dim lfNextLevel As Single = fEntryPrice         ' The stop level carried to the next bar

        If bCloseThruStop Then
            lafHigh = oDP.ArrClose()
            lafLow = oDP.ArrClose()
        Else
            lafHigh = oDP.ArrHigh()
            lafLow = oDP.ArrLow()
        End If

        ' lfHigh/lfLow detect new extremes and feed the countback, while lafHigh/lafLow are tested
        ' for a violation.
        If mbUseClosePrice Then
            lfHigh = oDP.ArrClose()
            lfLow = oDP.ArrClose()
        Else
            lfHigh = oDP.ArrHigh()
            lfLow = oDP.ArrLow()
        End If

        If bLong Then
            CDevPivots.CalculateCountback(lEntryRec, tExitInfo.nExitBar - lEntryRec + 1, lfLow, ParameterValue(0), False, laCBL)

            ' The starting level is taken unrounded. Levels set later in the loop are rounded to
            ' the tick size.
            lfCurrentLevel = laCBL(lEntryRec)
            lfNextLevel = laCBL(lEntryRec)
            lfExtreme = lfHigh(lEntryRec)

            ' The levels go into tExitInfo bar by bar (as in the fixed CBL stop); nExitBar, nSigExit
            ' and bActive are written only when the stop is hit.
            tExitInfo.fCurrentLossLevel = lfCurrentLevel
            tExitInfo.fNextLossLevel = lfNextLevel
            For lnRec = lEntryRec + 1 To tExitInfo.nExitBar
                ' A new high moves the stop up to the countback level of that bar
                If lfHigh(lnRec) > lfExtreme Then
                    lfExtreme = lfHigh(lnRec)
                    ' Example: with extreme 10.50, this bar's high 10.80 and countback 10.20
                    ' against a stop of 10.00, the stop moves to 10.20 after rounding. A countback
                    ' at or below the stop leaves it where it is.
                    If laCBL(lnRec) > lfNextLevel Then lfNextLevel = RoundLevel(laCBL(lnRec), oDP.TickSize)
                End If

                ' The raised level applies to this same bar, so its low is tested against the stop
                ' its own high just set.
                lfCurrentLevel = lfNextLevel
                tExitInfo.fCurrentLossLevel = lfCurrentLevel
                tExitInfo.fNextLossLevel = lfNextLevel

                ' Check to see if the loss level has been triggered
                If lafLow(lnRec) <= lfCurrentLevel Then
                    tExitInfo.nExitBar = lnRec
                    tExitInfo.nSigExit = enuStops.ss_Guppy_CBL
                    tExitInfo.bActive = True
                    ' Exit Sub here and Exit For in the short branch both end the scan at the
                    ' first breach.
                    Exit Sub
                End If
            Next lnRec
        Else
            ' The short side mirrors the long side: countback over highs, trailing on new lows,
            ' and an exit when the high reaches the level.
            CDevPivots.CalculateCountback(lEntryRec, tExitInfo.nExitBar - lEntryRec + 1, lfHigh, ParameterValue(0), True, laCBL)

            lfCurrentLevel = laCBL(lEntryRec)
            lfNextLevel = laCBL(lEntryRec)
            lfExtreme = lfLow(lEntryRec)
            tExitInfo.fCurrentLossLevel = lfCurrentLevel
            tExitInfo.fNextLossLevel = lfNextLevel

            For lnRec = lEntryRec + 1 To tExitInfo.nExitBar
                ' A new low moves the stop down to the countback level of that bar
                If lfLow(lnRec) < lfExtreme Then
                    lfExtreme = lfLow(lnRec)
                    ' Example: with a stop of 20.00, a new low whose countback is 19.60 moves the
                    ' stop down to 19.60 after rounding.
                    If laCBL(lnRec) < lfNextLevel Then lfNextLevel = RoundLevel(laCBL(lnRec), oDP.TickSize)
                End If

                lfCurrentLevel = lfNextLevel
                tExitInfo.fCurrentLossLevel = lfCurrentLevel
                tExitInfo.fNextLossLevel = lfNextLevel

                ' Check to see if the loss level has been triggered
                If lafHigh(lnRec) >= lfCurrentLevel Then
                    tExitInfo.nExitBar = lnRec
                    tExitInfo.nSigExit = enuStops.ss_Guppy_CBL
                    tExitInfo.bActive = True
                    Exit For
                End If
            Next lnRec
        End If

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

        Dim lfLevel As Single        ' The level returned with the trade
        Dim lbLong As Boolean        ' The current position is long
        Dim lbContinue As Boolean

        ' Countback levels for every bar: laCBLLong from lows and laCBLShort from highs.
        Dim laCBLLong() As Single
        Dim laCBLShort() As Single
        Dim lafStopLevel() As Single

        Dim lfHigh() As Single      '(Optional bUseClosePrice)
        Dim lfLow() As Single       '(Optional bUseClosePrice)

        Dim lfCurrentLevel As Single
        Dim lfNextLevel As Single
        Dim lfExtreme As Single
        Dim lnLineStartRec As Integer

        ReDim laCBLLong(oDP.NumRec - 1)
        ReDim laCBLShort(oDP.NumRec - 1)

        If oDP.NumRec <= 0 Then Exit Sub

        ReDim lafStopLevel(oDP.NumRec - 1)

        If mbUseClosePrice Then
            lfHigh = oDP.ArrClose()
            lfLow = oDP.ArrClose()
        Else
            lfHigh = oDP.ArrHigh()
            lfLow = oDP.ArrLow()
        End If

        ' If either countback calculation fails, nothing is plotted.
        If Not CDevPivots.CalculateCountback(0, oDP.NumRec, lfLow, ParameterValue(0), False, laCBLLong) Then Exit Sub
        If Not CDevPivots.CalculateCountback(0, oDP.NumRec, lfHigh, ParameterValue(0), True, laCBLShort) Then Exit Sub

        ' Preload the first trade
        lbContinue = oSignals.GetNextTrade(0, nStartEntryRec, nCurExitRec, nEndEntryRec, nRec, lfLevel, lbLong)

        Do While lbContinue
            If lbLong Then
                lfCurrentLevel = laCBLLong(nStartEntryRec)
                lfNextLevel = laCBLLong(nStartEntryRec)
                lafStopLevel(nStartEntryRec) = lfCurrentLevel
                lfExtreme = lfHigh(nStartEntryRec)
                ' lnLineStartRec marks the bar where the current horizontal step began.
                lnLineStartRec = nStartEntryRec

                For lnRec = nStartEntryRec + 1 To nCurExitRec
                    ' A new high moves the stop up: close the current step and draw the rise
                    If lfHigh(lnRec) > lfExtreme Then
                        lfExtreme = lfHigh(lnRec)
                        If laCBLLong(lnRec) > lfNextLevel Then
                            lfNextLevel = RoundLevel(laCBLLong(lnRec), oDP.TickSize)
                            ' Each rise draws two segments: the flat step at the old level up to
                            ' this bar, then a vertical jump at this bar from the old level to the
                            ' new one. Example: a step from bar 40 at 10.00, raised at bar 46 to
                            ' 10.20, draws bars 40 to 46 at 10.00 and a vertical at bar 46 from
                            ' 10.00 to 10.20.
                            oPlot.PlotPriceLine(lnLineStartRec, laCBLLong(lnLineStartRec), lnRec, laCBLLong(lnLineStartRec), manLineColor(0), manLineStyle(0), manLineWidth(0))
                            oPlot.PlotPriceLine(lnRec, laCBLLong(lnLineStartRec), lnRec, laCBLLong(lnRec), manLineColor(0), manLineStyle(0), manLineWidth(0))
                            lnLineStartRec = lnRec
                        End If
                    End If

                    lfCurrentLevel = lfNextLevel

                    ' On a breach the open step is closed at the breach bar.
                    If lfLow(lnRec) <= lfCurrentLevel Then
                        nCurExitRec = lnRec
                        lafStopLevel(lnRec) = lfCurrentLevel
                        oPlot.PlotPriceLine(lnLineStartRec, laCBLLong(lnLineStartRec), lnRec, laCBLLong(lnLineStartRec), manLineColor(0), manLineStyle(0), manLineWidth(0))
                        Exit For
                    ElseIf lnRec = nCurExitRec OrElse lnRec = oDP.NumRec - 1 Then
                        oPlot.PlotPriceLine(lnLineStartRec, laCBLLong(lnLineStartRec), lnRec, laCBLLong(lnLineStartRec), manLineColor(0), manLineStyle(0), manLineWidth(0))
                    End If

                    ' lafStopLevel keeps the level tested on each bar.
                    lafStopLevel(lnRec) = lfCurrentLevel
                Next lnRec
            Else
                lfCurrentLevel = laCBLShort(nStartEntryRec)
                lfNextLevel = laCBLShort(nStartEntryRec)
                lafStopLevel(nStartEntryRec) = lfCurrentLevel
                lfExtreme = lfLow(nStartEntryRec)
                lnLineStartRec = nStartEntryRec

                For lnRec = nStartEntryRec + 1 To nCurExitRec
                    ' A new low moves the stop down: close the current step and draw the drop
                    If lfLow(lnRec) < lfExtreme Then
                        lfExtreme = lfLow(lnRec)
                        ' The short side mirrors the long side, with new lows producing falling
                        ' steps.
                        If laCBLShort(lnRec) < lfNextLevel Then
                            lfNextLevel = RoundLevel(laCBLShort(lnRec), oDP.TickSize)
                            oPlot.PlotPriceLine(lnLineStartRec, laCBLShort(lnLineStartRec), lnRec, laCBLShort(lnLineStartRec), manLineColor(0), manLineStyle(0), manLineWidth(0))
                            oPlot.PlotPriceLine(lnRec, laCBLShort(lnLineStartRec), lnRec, laCBLShort(lnRec), manLineColor(0), manLineStyle(0), manLineWidth(0))
                            lnLineStartRec = lnRec
                        End If
                    End If

                    lfCurrentLevel = lfNextLevel

                    If lfHigh(lnRec) >= lfCurrentLevel Then
                        nCurExitRec = lnRec
                        lafStopLevel(lnRec) = lfCurrentLevel
                        oPlot.PlotPriceLine(lnLineStartRec, laCBLShort(lnLineStartRec), lnRec, laCBLShort(lnLineStartRec), manLineColor(0), manLineStyle(0), manLineWidth(0))
                        Exit For
                    ElseIf lnRec = nCurExitRec OrElse lnRec = oDP.NumRec - 1 Then
                        oPlot.PlotPriceLine(lnLineStartRec, laCBLShort(lnLineStartRec), lnRec, laCBLShort(lnLineStartRec), manLineColor(0), manLineStyle(0), manLineWidth(0))
                    End If

                    lafStopLevel(lnRec) = lfCurrentLevel
                Next lnRec
            End If

            ' The search for the next trade continues from where the previous trade ended.
            lbContinue = oSignals.GetNextTrade(nEndEntryRec, nStartEntryRec, nCurExitRec, nEndEntryRec, nRec, lfLevel, lbLong)
        Loop

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "Guppy Trailing CBL Stop."
        End Get
    End Property

End Class
