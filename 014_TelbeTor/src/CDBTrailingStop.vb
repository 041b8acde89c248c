Imports CallaRo

''' <summary>
''' Trailing stop taken from the latest completed box whose bar closed outside it. It is set a
''' percentage of the box height inside the box, measured from the bottom for longs and from the top
''' for shorts.
''' </summary>
Public Class CDBTrailingStop
    Inherits CStopBase

    Private mafTops() As Single
    Private mafBottoms() As Single
    Private mabCompleteBox() As Boolean

    Public Sub New()
        Dim sDescription As String
        ' One element lets the cache size check in GetStop and CalculateParam run before the first
        ' indDarvas call.
        ReDim mafTops(0)

        sDescription = "Signals an exit when price crosses the top of the box (minus the offset percentage) for shorts and the bottom (plus the offset percentage) for longs."

        InitializeStop(True, True, enuPriceUnit.mcPoints, False, True, False, INorriVo.enuEntryCalcOptions.mcCurrentEntryDayClose, False)
        InitializeDescription("Darvas Box Classic Trailing Stop", "Darvas Box Classic Trailing Stop", sDescription, "DT")
        InitializeDisplaySettings(2, Nothing, New System.Drawing.Color() {System.Drawing.Color.Red, System.Drawing.Color.White}, New enuLineStyle() {enuLineStyle.mcSolid, enuLineStyle.mcDashed}, Nothing)
        ' GetStop reads parameter 0 as a percent of box height whatever mnUnit is.
        InitializeParameters(1, New String() {"Percent Offset"}, New enuParamType(0) {}, New Single() {50.0F})

        ' Across the 0 to 100 range, 0 puts a long stop on the box bottom and 100 on the box top,
        ' and the reverse for shorts.
        InitializeOptimization(New Single() {0.0F}, New Single() {100.0F}, New Single() {1.0F}, New Boolean() {True})

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case enuPriceUnit.mcPoints
                    Return "Darvas Box Trailing Stop with " & mafParamValue(0) & " points offset."

                Case enuPriceUnit.mcPercent
                    Return "Darvas Box Trailing Stop with " & mafParamValue(0) & "% offset."

                Case enuPriceUnit.mcATR
                    Return "Darvas Box Trailing Stop with " & mafParamValue(0) & " ATR."

                Case enuPriceUnit.mcPIP
                    Return "Darvas Box Trailing Stop with " & mafParamValue(0) & " PIP."

            End Select
        End Get
    End Property

    Public Overrides Sub CalculateExit( _
        ByVal bLong As Boolean, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, _
        ByVal bCloseThruStop As Boolean, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short, _
        ByRef tExitInfo As INorriVo.TypeExitInfo)

        Dim lExit As Integer
        Dim afHighVals() As Single
        Dim afLowVals() As Single

        If lEntryRec <= 0 Then
            Exit Sub
        End If

        If bCloseThruStop Then
            afHighVals = oDP.ArrClose
            afLowVals = oDP.ArrClose
        Else
            afHighVals = oDP.ArrHigh
            afLowVals = oDP.ArrLow
        End If

        tExitInfo.bActive = True

        ' No entry value is passed. This stop depends only on box data and closes.
        tExitInfo.fCurrentLossLevel = GetStop(oDP:=oDP, bLong:=bLong, lEntryRec:=lEntryRec)
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        If bLong Then 'Long

            For lExit = lEntryRec To tExitInfo.nExitBar

                ' The level tested on a bar comes from the previous iteration, so a box change
                ' takes effect from the next bar.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' Unlike the fixed stop, no prior-bar cross is needed. Any bar at or below the
                ' level exits, including the entry bar.
                If afLowVals(lExit) <= tExitInfo.fCurrentLossLevel Then
                    'We've crossed the stop level at least for the first time, lets determine if the stop should have been hit
                    tExitInfo.nExitBar = lExit
                    tExitInfo.nSigExit = enuStops.mcExitStop
                    Exit Sub
                End If

                ' GetStop searches back from lExit - 1, so this bar's own box and close can only
                ' move the stop for later bars.
                tExitInfo.fNextLossLevel = GetStop(oDP:=oDP, bLong:=bLong, lEntryRec:=lExit)
            Next

        Else 'Short

            For lExit = lEntryRec To tExitInfo.nExitBar

                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' Mirror of the long test. Any high at or above the level exits; level 0 (no box
                ' yet) is no stop, as it is for a long.
                If tExitInfo.fCurrentLossLevel > 0 And afHighVals(lExit) >= tExitInfo.fCurrentLossLevel Then
                    'We've crossed the stop level at least for the first time, lets determine if the stop should have been hit
                    tExitInfo.nExitBar = lExit
                    tExitInfo.nSigExit = enuStops.mcExitStop
                    Exit For
                End If

                tExitInfo.fNextLossLevel = GetStop(oDP:=oDP, bLong:=bLong, lEntryRec:=lExit)
            Next

        End If

    End Sub

    Public Overrides Sub Plot( _
        ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short)

        Dim nEntryBar As Integer
        Dim nExitBar As Integer
        Dim nStartingBar As Integer
        Dim nPrevBar As Integer
        Dim nBar As Integer
        Dim fEntryPrice As Single
        Dim nPrevPlotBar As Integer
        Dim fPrevStopLevel As Single
        Dim fStopLevel As Single
        Dim bLong As Boolean
        Dim bGoodTrade As Boolean

        If oDP.NumRec <= 0 Then Exit Sub


        'Get the first trade and its information
        bGoodTrade = oSignals.GetNextTrade(0, nEntryBar, nExitBar, nStartingBar, nPrevBar, fEntryPrice, bLong)

        'Loop through the trades
        While bGoodTrade And nEntryBar > 0

            ' Seeded with the entry bar's stop so the first iteration sees no change.
            fStopLevel = GetStop(oDP:=oDP, bLong:=bLong, lEntryRec:=nEntryBar)
            ' Marks the start of the current horizontal run that has not yet been drawn.
            nPrevPlotBar = nEntryBar

            For nBar = nEntryBar To nExitBar
                'Get the current stop loss level
                fPrevStopLevel = fStopLevel
                fStopLevel = GetStop(oDP:=oDP, bLong:=bLong, lEntryRec:=nBar)
                If fPrevStopLevel = fStopLevel Then
                    'The stop is the same as the previous day, do nothing
                Else
                    'The stop is different
                    If nBar <> nExitBar Then
                        'If this is not the exit day, new stop level - We are plotting the current days stop and the next days stop
                        'We do this to avoid possibly confusing stops on the same day. (We are looking at the stop level of the
                        'prior day effective this day and we are looking at the stop level of the same day effective the next day
                        'which could be the same as the exit day. We know we are not on the exit day because that is covered in
                        'the else clause below.)
                        oPlot.PlotPriceLine(nPrevPlotBar, fPrevStopLevel, nBar, fPrevStopLevel, manLineColor(0), manLineStyle(0), manLineWidth(0))
                        oPlot.PlotPriceLine(nBar, fPrevStopLevel, nBar, fStopLevel, manLineColor(1), manLineStyle(1), manLineWidth(1))
                        nPrevPlotBar = nBar
                        fPrevStopLevel = fStopLevel
                    Else
                        'If this is the exit day, then plot the stop from the prior stop change up until but not including this day. Plot the last stop
                        'on the exit date a tick prior to the exit, this makes the areas in-transit to the exit cleaner.
                        '- We only plot the line to the like before exit if the line hasn't already been updated to the exit (i.e. We only process this
                        'condition if this bar is not the day after the stop change.
                        'If we stopped out this way, the out transit area will look odd, but this is minor and good enough for now.
                        If nEntryBar <> nBar - 1 Then
                            oPlot.PlotPriceLine(nPrevPlotBar, fPrevStopLevel, nBar - 1, fPrevStopLevel, manLineColor(0), manLineStyle(0), manLineWidth(0))
                            oPlot.PlotPriceLine(nBar - 1, fPrevStopLevel, nBar - 1, fStopLevel, manLineColor(1), manLineStyle(1), manLineWidth(1))
                        End If
                        'Plot the last stop on the exit date a tick prior to the exit, this makes the areas in-transit to the exit cleaner.
                        'If we stopped out this way, the out transit area will look odd, but this is minor and good enough for now.
                        oPlot.PlotPriceLine(nBar - 1, fStopLevel, nBar, fStopLevel, manLineColor(0), manLineStyle(0), manLineWidth(0))
                    End If
                End If
            Next

            'If the stops are the same from entry until exit, we still need to plot the dot from entry to exit
            If fPrevStopLevel = fStopLevel Then
                'Plot the stop
                oPlot.PlotPriceLine(nPrevPlotBar, fStopLevel, nExitBar, fStopLevel, manLineColor(0), manLineStyle(0), manLineWidth(0))
            End If

            'Get the next trade
            bGoodTrade = oSignals.GetNextTrade(nStartingBar, nEntryBar, nExitBar, nStartingBar, nPrevBar, fEntryPrice, bLong)
        End While
    End Sub

    ''' <summary>
    ''' Back-solves the percent so the stop equals fStopLevel, using the latest qualifying box at or
    ''' before lEndRec. For a box of 40 to 50, a long stop of 45 gives 50 and a short stop of 48
    ''' gives 20.
    ''' </summary>
    Public Overrides Sub CalculateParam( _
        ByVal fEntryValue As Single, _
        ByRef fStopLevel As Single, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal bLong As Boolean)

        Dim fBoxHeight As Single
        Dim lBar As Integer
        Dim na() As Integer

        ' lEntryRec here only drives the cache check. The solve itself works from lEndRec.
        If StrComp(msSymbol, oDP.Symbol, vbTextCompare) <> 0 Or mafTops.GetUpperBound(0) < lEntryRec Then

            If Not indDarvas(oDP, 0, oDP.NumRec, True, True, 3, mafTops, mafBottoms, na, mabCompleteBox) Then Exit Sub
            msSymbol = oDP.Symbol
        End If

        ' The parameter keeps its value when box data does not reach lEndRec or no qualifying box
        ' is found.
        If mafTops.GetUpperBound(0) >= lEndRec Then

            For lBar = lEndRec To 0 Step -1
                ' A bar qualifies only if its box is complete and its close lies outside it. This
                ' is the same test GetStop uses, so the solved percent maps back to the same box.
                If mabCompleteBox(lBar) Then
                    fBoxHeight = mafTops(lBar) - mafBottoms(lBar)
                    If bLong Then
                        If oDP.Close(lBar) > mafTops(lBar) Or oDP.Close(lBar) < mafBottoms(lBar) Then
                            mafParamValue(0) = 100.0! * (fStopLevel - mafBottoms(lBar)) / fBoxHeight
                            Exit For
                        End If
                    Else
                        If oDP.Close(lBar) > mafTops(lBar) Or oDP.Close(lBar) < mafBottoms(lBar) Then
                            mafParamValue(0) = 100.0! * (mafTops(lBar) - fStopLevel) / fBoxHeight
                            Exit For
                        End If
                    End If
                End If
            Next

        Else
            'No Bars
        End If
    End Sub

    Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            If nParamIndex = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when indDarvas fails, the data does not reach lEntryRec, or no qualifying box
    ''' exists before lEntryRec.
    ''' </summary>
    Private Function GetStop(ByVal oDP As INSDP, ByVal bLong As Boolean, ByVal lEntryRec As Integer) As Single

        Dim na() As Integer
        If StrComp(msSymbol, oDP.Symbol, vbTextCompare) <> 0 Or mafTops.GetUpperBound(0) < lEntryRec Then

            If Not indDarvas(oDP, 0, oDP.NumRec, True, True, 3, mafTops, mafBottoms, na, mabCompleteBox) Then Exit Function
            msSymbol = oDP.Symbol
        End If

        ' The data must reach lEntryRec, yet the search starts at lEntryRec - 1, so a bar's stop
        ' never uses that bar's own close.
        If mafTops.GetUpperBound(0) >= lEntryRec Then

            Dim lBar As Integer
            Dim fBoxHeight As Single

            'Find the bar the Darvas Box applies to we can then base our stops on the Darvas Box bounds of that bar
            For lBar = lEntryRec - 1 To 0 Step -1
                fBoxHeight = (mafTops(lBar) - mafBottoms(lBar))
                If bLong Then
                    If mabCompleteBox(lBar) Then
                        If oDP.Close(lBar) > mafTops(lBar) Or oDP.Close(lBar) < mafBottoms(lBar) Then
                            ' Example: a box of 40 to 50 at 25% gives a long stop of 42.5 and a
                            ' short stop of 47.5, before rounding to the tick size.
                            GetStop = CStopBase.RoundLevel(mafBottoms(lBar) + ((fBoxHeight * (mafParamValue(0) / 100.0!))), oDP.TickSize)
                            Exit For
                        End If
                    End If
                Else
                    If mabCompleteBox(lBar) Then
                        If oDP.Close(lBar) > mafTops(lBar) Or oDP.Close(lBar) < mafBottoms(lBar) Then
                            GetStop = CStopBase.RoundLevel(mafTops(lBar) - ((fBoxHeight * (mafParamValue(0) / 100.0!))), oDP.TickSize)
                            Exit For
                        End If
                    End If
                End If
            Next
        Else
            'No Bars
        End If
    End Function

End Class
