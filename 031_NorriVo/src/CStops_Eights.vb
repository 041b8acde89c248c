' Implements a trailing exit that moves the stop in fixed steps. The step width comes from
' GetStop; the stop starts one step on the loss side of entry plus a cushion. Whenever price
' clears a band one step on the profit side, stop and band both move one step per band cleared.
' CalculateExit replays this bar by bar to find the exit, CalculateParam back-solves the cushion
' from a given stop level, and GetPlotInfo replays the same stepping over the signals' trades to
' build the stair line that Plot draws. All share the parameter array: 0 band width, 1 ATR
' periods, 2 time limit, 3 cushion.
Option Explicit On

Imports System
Imports System.Math
Imports System.Diagnostics
Imports System.Drawing

Imports CallaRo
Imports CallaRo.modLocalize
Imports CallaRo.HelperFuncs
Imports CallaRo.CNSDPBase
Imports CallaRo.CIndicatorLibBase
Imports CallaRo.CSignalsBase
Imports CallaRo.modNSGlobals

Public Class CStops_Eights
	Inherits CStopBase

	''' <summary>
	''' The arrays are parallel, one entry per parameter in the order the other methods index them.
	''' A time limit of 0 means no limit, since the exit, plot and parameter code apply it only when
	''' it is positive.
	''' </summary>
	Sub New()
		MyBase.New()

        Dim strStopDescription As String = TL("Signals an exit when price moves to the loss side of the band. " + _
                                     "The band is adjusted when price reaches the next level.")

        Dim acolor() As Color = {Color.Purple, Color.DarkGray}
        Dim alinestyle() As enuLineStyle = {SOLID, DOT}
        Dim astrParamNames() As String = {"Eights band width", "ATR Periods", "Time Limit", "Cushion"}
        Dim aenuParamType() As enuParamType = {enuParamType.SingleType, enuParamType.IntegerType, enuParamType.IntegerType, enuParamType.SingleType}
        Dim afParamValue() As Single = {1.5, 14, 0, 0}
        Dim afParamLowLimit() As Single = {0.5, 6, 0, 0}
        Dim afParamHiLimit() As Single = {2.5, 22, 10, 1}
        Dim afParamIncrement() As Single = {0.25, 4, 1, 0.5}
        Dim abParamOptimize() As Boolean = {True, True, False, True}
        Dim afParamDefaultLow() As Single = {0.5, 6, 0, 0}
        Dim afParamDefaultHi() As Single = {2.5, 22, 10, 3}
        Dim abParamHidden() As Boolean = {True, False, False, True}

        InitializeStop(False, True, enuPriceUnit.ATR, True, True, False, INorriVo.enuEntryCalcOptions.EntryValue, False)
        InitializeDescription("Eights Stop", "Eights Stop", strStopDescription, "ES")
        InitializeDisplaySettings(2, Nothing, acolor, alinestyle, Nothing, gofrmPictures.picEights.Image)
        InitializeParameters(4, astrParamNames, aenuParamType, afParamValue)
        InitializeParameterDisplaySettings(afParamDefaultLow, afParamDefaultHi, abParamHidden, Nothing, Nothing, Nothing)
        InitializeOptimization(afParamLowLimit, afParamHiLimit, afParamIncrement, abParamOptimize)

    End Sub

    ''' <summary>
    ''' Builds a one-line description from the band width and the unit it is measured in. An
    ''' unexpected unit trips a debug assertion, and the text then falls back to having no unit.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim strSummary As String
            Select Case Me.mnUnit
                Case enuPriceUnit.Points
                    strSummary = "Rule of Eights exit with bands of " + Me.mafParamValue(0).ToString + " points."
                Case enuPriceUnit.Percent
                    strSummary = "Rule of Eights exit with bands of " + Me.mafParamValue(0).ToString + " percent."
                Case enuPriceUnit.ATR
                    strSummary = "Rule of Eights exit with bands of " + Me.mafParamValue(0).ToString + " ATR."
                Case enuPriceUnit.PIPS
                    strSummary = "Rule of Eights exit with bands of " + Me.mafParamValue(0).ToString + " PIPs."
                Case Else
                    Debug.Assert(False, "")
                    strSummary = "Rule of Eights exit with bands of " + Me.mafParamValue(0).ToString + "."
            End Select

            Return strSummary

        End Get
    End Property

    ''' <summary>
    ''' Scans from the entry bar to the earlier of the time limit and the incoming
    ''' tExitInfo.nExitBar, so nExitBar must already hold the last bar the caller will hold to. On a
    ''' stop hit it writes the exit bar and EightsExit into tExitInfo. With no hit, nExitBar keeps
    ''' its incoming value and only the loss levels and activation fields change.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        Dim faExitIntrabar() As Single
        Dim faEntryHighLow() As Single
        Dim faTriggerIntrabar() As Single
        Dim faTriggerHighLow() As Single
        Dim fLoss As Single
        Dim fStopLevel As Single
        Dim lRec As Integer
        Dim lMaxExitRec As Integer

        ' Both guards leave tExitInfo untouched. A positive entry bar is needed because the entry
        ' adjustments and the ATR both read the bar before entry, and an ATR unit with no periods
        ' has no width to measure.
        If lEntryRec <= 0 Then Exit Sub
        If Me.mafParamValue(1) <= 0.0 And Me.mnUnit = enuPriceUnit.ATR Then Exit Sub

        '	Adjust entry value for optimal entry
        Select Case Me.mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.EntryValue
            Case INorriVo.enuEntryCalcOptions.CurrentOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.LastClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.LastExtreme
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        '	Find initial dollar loss
        fLoss = GetStop(oDP, oIndicators, lEntryRec, fEntryValue)

        ' fLoss is the step width in price. A zero or negative width would keep the stepping below
        ' from ever advancing, so the trade gets no exit from this stop.
        If fLoss <= 0 Then Exit Sub

        '	Initialize exit info
        tExitInfo.bActive = False
        ' The stop starts one step on the loss side plus the cushion, rounded to the tick, while
        ' the band fStopLevel starts one step on the profit side plus the same cushion and stays
        ' unrounded. Example: long entry 100, step 2, cushion 0 gives stop 98 and band 102.
        ' bActive stays False until the band is first cleared, so the starting stop never triggers
        ' an exit by itself.
        tExitInfo.fCurrentLossLevel = RoundLevel(fEntryValue + CSng(IIf(bLong, -fLoss, fLoss)) + Me.mafParamValue(3), oDP.TickSize)
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
        fStopLevel = fEntryValue + CSng(IIf(bLong, fLoss, -fLoss)) + Me.mafParamValue(3)

        '	Set up the time limit and end rec
        If Me.mafParamValue(2) > 0.0 Then
            ' The limit is compared before conversion. A limit of 3 from entry bar 10 caps the
            ' scan at bar 13 only when the incoming exit bar is later than 13.
            If lEntryRec + Me.mafParamValue(2) < tExitInfo.nExitBar Then
                lMaxExitRec = lEntryRec + CInt(Me.mafParamValue(2))
            Else
                lMaxExitRec = tExitInfo.nExitBar
            End If
        Else
            lMaxExitRec = tExitInfo.nExitBar
        End If

        '   Exit on close thru the stop?...
        If bCloseThruStop Then
            ' bCloseThruStop picks the prices tested against the stop: closes, or else highs for
            ' shorts and lows for longs. mbUseClosePrice independently picks the prices tested
            ' against the band.
            faExitIntrabar = oDP.ArrClose()
            faEntryHighLow = oDP.ArrClose()
        Else
            faExitIntrabar = oDP.ArrHigh()
            faEntryHighLow = oDP.ArrLow()
        End If

        '   Execute intrabar or on the closes
        If Me.mbUseClosePrice Then
            faTriggerIntrabar = oDP.ArrClose()
            faTriggerHighLow = oDP.ArrClose()
        Else
            faTriggerIntrabar = oDP.ArrHigh()
            faTriggerHighLow = oDP.ArrLow()
        End If

        '	Execute code specific to the stop
        If bLong Then       ' Long entry
            ' The level raised on a bar is copied into fCurrentLossLevel only at the top of the
            ' next pass. A stop moved on bar N can therefore first be hit on bar N+1, never on the
            ' bar that moved it.
            For lRec = lEntryRec To lMaxExitRec
                '   Have we exited yet?
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                '   If not...
                If (tExitInfo.bActive And (faEntryHighLow(lRec) <= tExitInfo.fCurrentLossLevel)) Then
                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = CallaRo.enuStops.EightsExit
                    Exit Sub
                ElseIf faTriggerHighLow(lRec) > fStopLevel Then         '   Has entry value moved to a new stop level
                    ' These guards bound the While loop below. The first limits it to about 100
                    ' steps; the second keeps single-precision addition from failing to change a
                    ' band that is huge next to the step, which would loop forever. Either guard
                    ' ends the scan with no exit recorded.
                    If ((faTriggerHighLow(lRec) - fStopLevel) / fLoss) > 100 Then Exit Sub
                    If Abs(fStopLevel / fLoss) > 10000 Then Exit Sub
                    tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
                    ' Steps once per band cleared, equality included. Continuing the example, a
                    ' low of 105 moves the stop from 98 to 100 and the band to 104, then the stop
                    ' to 102 and the band to 106, and stops there because 105 is below 106.
                    While (faTriggerHighLow(lRec) >= fStopLevel)
                        tExitInfo.fNextLossLevel = RoundLevel(tExitInfo.fNextLossLevel + fLoss, oDP.TickSize)
                        fStopLevel = fStopLevel + fLoss
                    End While
                    ' Activation happens once and persists, while nActiveBar records the latest
                    ' bar that moved the stop.
                    tExitInfo.bActive = True
                    tExitInfo.nActiveBar = lRec
                End If
            Next lRec
        Else        ' Short entry
            ' Mirrors the long loop with the stop moving down. The band counts as cleared when the
            ' bar's high (or close) is at or below it, and the exit test uses highs or closes
            ' according to bCloseThruStop.
            For lRec = lEntryRec To lMaxExitRec
                '   Have we exited yet?
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                '   If not...
                If (tExitInfo.bActive And (faExitIntrabar(lRec) >= tExitInfo.fCurrentLossLevel)) Then
                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = CallaRo.enuStops.EightsExit
                    Exit For
                ElseIf faTriggerIntrabar(lRec) <= fStopLevel Then        ' Has entry value moved to a new stop level
                    If ((fStopLevel - faTriggerIntrabar(lRec)) / fLoss) > 100 Then Exit Sub
                    If Abs(fStopLevel / fLoss) > 10000 Then Exit Sub
                    tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
                    While (faTriggerIntrabar(lRec) <= fStopLevel)
                        tExitInfo.fNextLossLevel = RoundLevel(tExitInfo.fNextLossLevel - fLoss, oDP.TickSize)
                        fStopLevel = fStopLevel - fLoss
                    End While
                    tExitInfo.bActive = True
                    tExitInfo.nActiveBar = lRec
                End If
            Next lRec
        End If
    End Sub

    ''' <summary>
    ''' Given a stop level wanted at entry, sets the cushion (parameter 3) so the starting stop
    ''' lands there. It then applies any band steps the entry bar already clears, moving the
    ''' caller's ByRef fStopLevel by the same steps, and stores the final offset as the cushion.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Dim faEntryHighLow() As Single
        Dim faTriggerHighLow() As Single
        Dim fLoss As Single
        Dim fEntryLoss As Single
        Dim fBandLevel As Single

        If lEntryRec <= 0 Then Exit Sub
        If Me.mafParamValue(1) <= 0.0 And Me.mnUnit = enuPriceUnit.ATR Then Exit Sub

        If Me.mbUseClosePrice Then
            faTriggerHighLow = oDP.ArrClose()
            faEntryHighLow = oDP.ArrClose()
        Else
            faTriggerHighLow = oDP.ArrHigh()
            faEntryHighLow = oDP.ArrLow()
        End If

        '	Adjust entry value for optimal entry
        Select Case Me.mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.EntryValue
            Case INorriVo.enuEntryCalcOptions.CurrentOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.LastClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.LastExtreme
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select


        '	Find starting dollar loss
        fLoss = GetStop(oDP, oIndicators, lEntryRec, fEntryValue)
        ' fEntryLoss is the starting stop with no cushion and no tick rounding, so the cushion is
        ' just the gap to the requested level. Example: long entry 100, step 2 and requested stop
        ' 99 give fEntryLoss 98 and cushion 1, which puts the first band at 103.
        fEntryLoss = CSng(IIf(bLong, fEntryValue - fLoss, fEntryValue + fLoss))
        '   Set the cushion to the distance from the stop that would have occured using default params and
        '   the value that resulted from the 1st bandwidth step
        Me.mafParamValue(3) = fStopLevel - fEntryLoss
        fBandLevel = fEntryValue + CSng(IIf(bLong, fLoss, -fLoss)) + Me.mafParamValue(3)

        ' Only the entry bar is checked. Continuing the example, a long entry bar whose low is 104
        ' clears band 103 once, moving the stop to 101 and the band to 105. The cushion stored at
        ' the end then becomes 3.
        If bLong Then       ' Long entry
            If faEntryHighLow(lEntryRec) > fBandLevel Then      '   Has entry value moved to a new stop level
                If ((faEntryHighLow(lEntryRec) - fBandLevel) / fLoss) > 100 Then Exit Sub
                If Abs(fBandLevel / fLoss) > 10000 Then Exit Sub
                While (faEntryHighLow(lEntryRec) >= fBandLevel)
                    fStopLevel = fStopLevel + fLoss
                    fBandLevel = fBandLevel + fLoss
                End While
            End If
        Else        ' Short entry
            If faTriggerHighLow(lEntryRec) <= fBandLevel Then       ' Has entry value moved to a new stop level
                If ((fBandLevel - faTriggerHighLow(lEntryRec)) / fLoss) > 100 Then Exit Sub
                If Abs(fBandLevel / fLoss) > 10000 Then Exit Sub
                While (faTriggerHighLow(lEntryRec) <= fBandLevel)
                    fStopLevel = fStopLevel - fLoss
                    fBandLevel = fBandLevel - fLoss
                End While
            End If
        End If
        '   Set the cushion with the difference between bandwidth steped band and the original band
        Me.mafParamValue(3) = fStopLevel - fEntryLoss
    End Sub

    ''' <summary>
    ''' Returns the step width as a price distance, not a level. ATR mode multiplies the band width
    ''' by the ATR at the bar before entry; an ATR outside the finite positive range, or a
    ''' non-positive width, falls back to 1% of entry (entry 50 gives 0.5). Percent mode gives entry
    ''' times width over 100, and pips apply only to forex symbols. Every other case, including pips
    ''' on a non-forex symbol, uses the width as raw price.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single
        Dim fATR As Single

        If (Me.mnUnit = enuPriceUnit.ATR) Then
            fATR = oDP.ATREx(lEntryRec - 1, Me.mafParamValue(1))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 And Me.mafParamValue(0) > 0 Then
                GetStop = Me.mafParamValue(0) * fATR
            Else
                GetStop = fEntryValue * 0.01F
            End If
        ElseIf Me.mnUnit = enuPriceUnit.Percent Then
            GetStop = fEntryValue * Me.mafParamValue(0) / 100
        ElseIf Me.mnUnit = enuPriceUnit.PIPS AndAlso oDP.SymbolType = enuSymbolType.Forex Then
            GetStop = (Me.mafParamValue(0) * CSng(oDP.ProfitData.Pip))
        Else
            GetStop = Me.mafParamValue(0)
        End If

    End Function

    ''' <summary>
    ''' Builds the line series with GetPlotInfo, then draws them over the full record range, using
    ''' its return value as the series count.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim afX()() As Single = Nothing
        Dim afY()() As Single = Nothing
        Dim anStyleIndex() As Short = Nothing
        Dim anNumPoints() As Integer = Nothing
        Dim nNumSeries As Integer

        nNumSeries = GetPlotInfo(oDP, oSignals, oIndicators, anLongAdvisor, anShortAdvisor, afX, afY, anStyleIndex, anNumPoints)
        PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, nNumSeries, manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Replays the band stepping for each trade in oSignals, starting from record 0 and continuing
    ''' from the lExitVal each call returns. For each trade it appends a stair line: a flat run at
    ''' the current stop up to each bar that clears the band, a vertical jump to the new stop on
    ''' that bar, and a final run to the exit bar. Returns nStyle as left by PlotLine; an early Exit
    ''' Function returns 0.
    ''' </summary>
    Public Overrides Function GetPlotInfo(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer
        Dim faTriggerExit() As Single
        Dim faEntryHighLow() As Single
        Dim fLoss As Single
        Dim fEntryLoss As Single
        Dim fPrevLoss As Single
        Dim lEntryRec As Integer
        Dim lExitRec As Integer
        Dim lExitVal As Integer
        Dim lExitAdv As Integer
        Dim lEntryVal As Single
        Dim bEntryLong As Boolean
        Dim bGotTrade As Boolean
        Dim bPlotted As Boolean
        Dim lPrevExitRec As Integer
        Dim fPrevLevel As Single
        Dim lRec As Integer
        Dim nStyle As Integer

        If oDP.NumRec <= 0 Then Exit Function
        If Me.mafParamValue(1) <= 0.0 And Me.mnUnit = enuPriceUnit.ATR Then Exit Function

        nStyle = 0

        If Me.mbUseClosePrice Then
            faTriggerExit = oDP.ArrClose()
            faEntryHighLow = oDP.ArrClose()
        Else
            faTriggerExit = oDP.ArrHigh()
            faEntryHighLow = oDP.ArrLow()
        End If

        bGotTrade = oSignals.GetNextTrade(0, lEntryRec, lExitRec, lExitVal, lExitAdv, lEntryVal, bEntryLong)
        ' An entry bar of 0 or less ends the walk, which also keeps the prior-bar reads below in
        ' range.
        Do While (bGotTrade And lEntryRec > 0)
            bPlotted = False

            ' A trade whose exit lies past the time limit is drawn up to the limit, where
            ' CalculateExit stops.
            If Me.mafParamValue(2) > 0.0 AndAlso lExitRec > (lEntryRec + Me.mafParamValue(2)) Then lExitRec = lEntryRec + CInt(Me.mafParamValue(2))

            '	Adjust entry value for optimal entry
            Select Case Me.mnEntryCalcOption
                Case INorriVo.enuEntryCalcOptions.EntryValue
                Case INorriVo.enuEntryCalcOptions.CurrentOpen
                    lEntryVal = oDP.Open(lEntryRec)
                Case INorriVo.enuEntryCalcOptions.LastClose
                    lEntryVal = oDP.Close(lEntryRec - 1)
                Case INorriVo.enuEntryCalcOptions.LastExtreme
                    If bEntryLong Then
                        lEntryVal = oDP.Low(lEntryRec - 1)
                    Else
                        lEntryVal = oDP.High(lEntryRec - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            '	Find starting dollar loss
            fLoss = GetStop(oDP, oIndicators, lEntryRec, lEntryVal)
            If fLoss <= 0 Then Exit Function
            ' fEntryLoss is the rounded stop drawn on the chart and fPrevLevel is the unrounded
            ' band, both built the same way CalculateExit builds its starting stop and band.
            fEntryLoss = RoundLevel(lEntryVal + CSng(IIf(bEntryLong, -fLoss, fLoss)) + Me.mafParamValue(3), oDP.TickSize)
            fPrevLevel = lEntryVal + CSng(IIf(bEntryLong, fLoss, -fLoss)) + Me.mafParamValue(3)

            lPrevExitRec = lEntryRec
            For lRec = lEntryRec To lExitRec

                '	Execute code specific to the stop
                If (bEntryLong And faEntryHighLow(lRec) >= fPrevLevel) Or (bEntryLong = False And faTriggerExit(lRec) <= fPrevLevel) Then
                    ' fPrevLoss keeps the level in force before this bar, so the flat run and the
                    ' vertical jump both start from it.
                    fPrevLoss = fEntryLoss
                    '   Plot error?..
                    If ((faEntryHighLow(lRec) - fPrevLevel) / fLoss) > 100 Then Exit Function
                    If Abs(fPrevLevel / fLoss) > 10000 Then Exit Function
                    While ((bEntryLong And faEntryHighLow(lRec) >= fPrevLevel) Or (bEntryLong = False And faTriggerExit(lRec) <= fPrevLevel)) And fLoss > 0
                        fEntryLoss = RoundLevel(fEntryLoss + CSng(IIf(bEntryLong, fLoss, -fLoss)), oDP.TickSize)
                        fPrevLevel = fPrevLevel + CSng(IIf(bEntryLong, fLoss, -fLoss))
                    End While
                    ' Only a trade's first segment passes 1 to PlotLine. Segments that continue an
                    ' already drawn run pass 0.
                    If bPlotted Then
                        PlotLine(lPrevExitRec, fPrevLoss, lRec, fPrevLoss, 0, afX, afY, anNumPoints, anStyleIndex, nStyle)
                    Else
                        PlotLine(lPrevExitRec, fPrevLoss, lRec, fPrevLoss, 1, afX, afY, anNumPoints, anStyleIndex, nStyle)
                    End If
                    ' Draws the jump on the clearing bar itself and moves lPrevExitRec there, so
                    ' the next flat run starts at this bar.
                    PlotLine(lRec, fPrevLoss, lRec, fEntryLoss, 1, afX, afY, anNumPoints, anStyleIndex, nStyle)
                    lPrevExitRec = lRec
                    bPlotted = True
                End If
            Next lRec
            ' Draws the final stop from the last change, or from the entry bar when nothing
            ' changed, to the exit bar already capped by the time limit.
            If bPlotted Then
                PlotLine(lPrevExitRec, fEntryLoss, lExitRec, fEntryLoss, 0, afX, afY, anNumPoints, anStyleIndex, nStyle)
            Else
                PlotLine(lPrevExitRec, fEntryLoss, lExitRec, fEntryLoss, 1, afX, afY, anNumPoints, anStyleIndex, nStyle)
            End If

            bGotTrade = oSignals.GetNextTrade(lExitVal, lEntryRec, lExitRec, lExitVal, lExitAdv, lEntryVal, bEntryLong)
        Loop

        GetPlotInfo = nStyle
    End Function

    ''' <summary>
    ''' Only the cushion is reported as adjustable, matching CalculateParam, which writes parameter
    ''' 3 and no other.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Return nParamIndex = 3
        End Get
    End Property

End Class
