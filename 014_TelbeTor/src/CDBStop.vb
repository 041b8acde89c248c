' Sets a stop for each bar from the Darvas box of the bar before it: the box bottom minus a
' cushion for longs, or the box top plus a cushion for shorts. GetStop turns the cushion into a
' price distance in points, percent of entry, ATR multiples or pips. It reads box tops and bottoms
' from class arrays, and calls indDarvas to refill them when the symbol differs or the arrays are
' too short for the bar asked for. CalculateExit walks from entry to the current exit bar and
' marks a stop exit on the first bar whose price crosses the level. Plot draws the same levels for
' every trade in the signal list, and CalculateParam runs GetStop backwards to turn a given stop
' level into a cushion.
Imports CallaRo

Public Class CDBStop
    Inherits CStopBase

    ''' <summary>
    ''' Box tops, bottoms and completion flags per bar, filled together by indDarvas and shared by
    ''' GetStop and CalculateParam; they stay valid only for the symbol held in msSymbol.
    ''' </summary>
    Private mafTops() As Single
    Private mafBottoms() As Single
    Private mabCompleteBox() As Boolean
    Private mfPercentOffset As Single

    Public Sub New()
        Dim sDescription As String

        sDescription = "Signals an exit when price crosses the top of the last box for shorts and the bottom of the last box for longs."

        ' A one-element array keeps GetUpperBound callable before any data is loaded, so for any
        ' entry bar above 0 the first cache check triggers the box calculation.
        ReDim mafTops(0)

        InitializeStop(True, True, enuPriceUnit.mcPoints, False, True, False, INorriVo.enuEntryCalcOptions.mcCurrentEntryDayClose, False)
        InitializeDescription("Darvas Box Classic Stop", "Darvas Box Classic Stop", sDescription, "DC")
        InitializeDisplaySettings(1, Nothing, New System.Drawing.Color() {System.Drawing.Color.Red}, New enuLineStyle(0) {}, Nothing)
        ' Index 0 is the cushion, default 0, in whatever unit mnUnit selects; index 1 is the ATR
        ' period count, default 14, which only the ATR unit reads.
        InitializeParameters(2, New String() {"Cushion", "ATR Periods "}, New enuParamType() {enuParamType.mcFloat, enuParamType.mcInteger}, New Single() {0.0F, 14})
        InitializeParameterDisplaySettings( _
            New Single() {0.0F, 6}, _
            New Single() {3, 22}, _
            Nothing, Nothing, Nothing, Nothing)

        ' Each array holds one value for the cushion and then one for the ATR periods, in the same
        ' order as InitializeParameters.
        InitializeOptimization(New Single() {0.0F, 6}, New Single() {3, 22}, New Single() {0.5F, 4}, New Boolean() {True, True})
    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            ' The wording follows the unit; any other unit falls through and the property returns
            ' Nothing.
            Select Case mnUnit
                Case enuPriceUnit.mcPoints
                    Return "Darvas Box Classic Stop with " & mafParamValue(0) & " points cushion."
                Case enuPriceUnit.mcPercent
                    Return "Darvas Box Classic Stop with " & mafParamValue(0) & "% cushion."
                Case enuPriceUnit.mcATR
                    Return "Darvas Box Classic Stop with " & mafParamValue(0) & " ATR cushion."
                Case enuPriceUnit.mcPIP
                    Return "Darvas Box Classic Stop with " & mafParamValue(0) & " PIP cushion."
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

        ' Bar 0 has no earlier bar to read a box or a previous price from, so the exit info is
        ' left untouched.
        If lEntryRec <= 0 Then
            Exit Sub
        End If

        ' With the ATR unit, a non-positive period count gives no usable ATR, so no stop is set.
        If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.mcATR Then Exit Sub

        ' Swaps the caller's entry value for the chosen reference price; the current entry-day
        ' close keeps the value passed in. The percent unit and the ATR fallback scale from this
        ' value.
        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.mcCurrentEntryDayClose
            Case INorriVo.enuEntryCalcOptions.mcNextEntryDayOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.mcPreviousDayClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.mcPreviousDayHighLow
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
        End Select


        ' Closing through the stop tests closes only, so both series point at the close array;
        ' otherwise longs test lows and shorts test highs.
        If bCloseThruStop Then
            afHighVals = oDP.ArrClose
            afLowVals = oDP.ArrClose
        Else
            afHighVals = oDP.ArrHigh
            afLowVals = oDP.ArrLow
        End If

        tExitInfo.bActive = True

        tExitInfo.fCurrentLossLevel = GetStop(oDP:=oDP, bLong:=bLong, lEntryRec:=lEntryRec, fEntryValue:=fEntryValue)
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        If bLong Then 'Long
            For lExit = lEntryRec To tExitInfo.nExitBar

                ' The level tested on bar k is the one GetStop gave on the previous pass, for bar
                ' k-1 from the box of bar k-2. The entry bar and the bar after it both use the box
                ' from before entry.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' Only a true cross counts: the previous low must be above the level and this low
                ' at or below it. Example: with a level of 47, lows of 48 then 46.5 exit on the
                ' second bar, but lows of 46 then 45 do not. If no bar crosses, nExitBar and
                ' nSigExit keep the caller's values.
                If afLowVals(lExit - 1) > tExitInfo.fCurrentLossLevel And afLowVals(lExit) <= tExitInfo.fCurrentLossLevel Then
                    'We've crossed the stop level at least for the first time, lets determine if the stop should have been hit
                    tExitInfo.nExitBar = lExit
                    tExitInfo.nSigExit = enuStops.mcExitStop
                    Exit Sub
                End If

                tExitInfo.fNextLossLevel = GetStop(oDP:=oDP, bLong:=bLong, lEntryRec:=lExit, fEntryValue:=fEntryValue)
            Next

        Else 'Short
            For lExit = lEntryRec To tExitInfo.nExitBar

                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' Mirror of the long test: the previous high is below the level and this high is
                ' at or above it.
                If afHighVals(lExit - 1) < tExitInfo.fCurrentLossLevel And afHighVals(lExit) >= tExitInfo.fCurrentLossLevel Then
                    'We've crossed the stop level at least for the first time, lets determine if the stop should have been hit
                    tExitInfo.nExitBar = lExit
                    tExitInfo.nSigExit = enuStops.mcExitStop
                    Exit For
                End If

                tExitInfo.fNextLossLevel = GetStop(oDP:=oDP, bLong:=bLong, lEntryRec:=lExit, fEntryValue:=fEntryValue)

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
        Dim fPrevStopLevel As Single
        Dim fStopLevel As Single
        Dim bLong As Boolean
        Dim bGoodTrade As Boolean

        ' With no bars there are no trades to draw.
        If oDP.NumRec <= 0 Then Exit Sub

        If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.mcATR Then Exit Sub 'We won't be able to calculate the stops

        'Get the first trade and its information
        bGoodTrade = oSignals.GetNextTrade(0, nEntryBar, nExitBar, nStartingBar, nPrevBar, fEntryPrice, bLong)

        'Loop through the trades
        While bGoodTrade And nEntryBar > 0

            'Figure out the entry value of the trade
            Select Case mnEntryCalcOption
                Case INorriVo.enuEntryCalcOptions.mcCurrentEntryDayClose
                Case INorriVo.enuEntryCalcOptions.mcNextEntryDayOpen
                    fEntryPrice = oDP.Open(nEntryBar)
                Case INorriVo.enuEntryCalcOptions.mcPreviousDayClose
                    fEntryPrice = oDP.Close(nEntryBar - 1)
                Case INorriVo.enuEntryCalcOptions.mcPreviousDayHighLow
                    If bLong Then
                        fEntryPrice = oDP.Low(nEntryBar - 1)
                    Else
                        fEntryPrice = oDP.High(nEntryBar - 1)
                    End If
            End Select

            ' Seeds the comparison with the entry bar's level; the nBar > nEntryBar test keeps
            ' anything from being drawn on the entry bar itself.
            fPrevStopLevel = GetStop(oDP, bLong, nEntryBar, fEntryPrice)

            ' A segment joins bar nBar-1 to nBar only while the level is unchanged, so each box
            ' change leaves a gap rather than a vertical step.
            For nBar = nEntryBar To nExitBar
                'Get the current stop loss level
                fStopLevel = GetStop(oDP, bLong, nBar, fEntryPrice)

                'Plot the current stop loss level
                If fPrevStopLevel = fStopLevel And nBar > nEntryBar Then
                    oPlot.PlotPriceLine(nBar - 1, fPrevStopLevel, nBar, fStopLevel, manLineColor(0), manLineStyle(0), manLineWidth(0))
                End If
                fPrevStopLevel = fStopLevel
            Next

            'Get the next trade
            bGoodTrade = oSignals.GetNextTrade(nStartingBar, nEntryBar, nExitBar, nStartingBar, nPrevBar, fEntryPrice, bLong)
        End While
    End Sub

    ''' <summary>
    ''' Inverts GetStop by setting the cushion to the distance between fStopLevel and the box edge
    ''' of the bar before entry, in the current unit. The parameter stays unchanged when the entry
    ''' bar is 0, the ATR period is not positive, the box calculation fails or the arrays do not
    ''' reach that bar.
    ''' </summary>
    Public Overrides Sub CalculateParam( _
        ByVal fEntryValue As Single, _
        ByRef fStopLevel As Single, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal bLong As Boolean)

        If lEntryRec <= 0 Then
            Exit Sub
        End If

        If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.mcATR Then Exit Sub

        Dim fATR As Single
        Dim fDiff As Single
        Dim na() As Integer

        ' Refills the shared box arrays when they belong to another symbol (compared ignoring
        ' case) or are too short for the entry bar.
        If StrComp(msSymbol, oDP.Symbol, vbTextCompare) <> 0 Or mafTops.GetUpperBound(0) < lEntryRec Then

            If Not indDarvas(oDP, 0, oDP.NumRec, True, True, 3, mafTops, mafBottoms, na, mabCompleteBox) Then Exit Sub
            msSymbol = oDP.Symbol
        End If

        If mafTops.GetUpperBound(0) >= lEntryRec - 1 Then

            ' The sign makes a stop beyond the box edge give a positive cushion. Example: a long
            ' with bottom 50 and stop 47 gives 3.
            fDiff = IIf(bLong, mafBottoms(lEntryRec - 1) - fStopLevel, fStopLevel - mafTops(lEntryRec - 1))

            If mnUnit = enuPriceUnit.mcATR Then
                ' Continuing the example, an ATR of 2 gives a cushion of 1.5; an ATR outside the
                ' finite positive range leaves the parameter unchanged.
                fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(1))
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0.0! Then
                    mafParamValue(0) = fDiff / fATR
                End If
            ElseIf mnUnit = enuPriceUnit.mcPercent Then
                ' A distance of 3 on an entry of 120 gives 2.5 percent.
                mafParamValue(0) = 100.0! * fDiff / fEntryValue
            ElseIf mnUnit = enuPriceUnit.mcPIP Then
                If oDP.SymbolType = enuSymbolType.mcForexQuantities Then
                    ' Forex symbols count the distance in pips; other symbol types use the raw
                    ' price distance.
                    mafParamValue(0) = fDiff / CSng(oDP.ProfitData.Pip)
                Else
                    mafParamValue(0) = fDiff
                End If
            Else
                mafParamValue(0) = fDiff
            End If

        Else
            'No Tops
        End If
    End Sub

    ''' <summary>
    ''' Returns the tick-rounded stop for bar lEntryRec, built from the box of bar lEntryRec-1, or 0
    ''' when the box data cannot be computed or does not reach that bar. Example: with the ATR unit,
    ''' a cushion of 1.5 and an ATR of 2 give a distance of 3, so a long with bottom 50 gets 47
    ''' before rounding.
    ''' </summary>
    Private Function GetStop(ByVal oDP As INSDP, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single
        Dim fATR As Single
        Dim fDiff As Single
        Dim na() As Integer

        If mnUnit = enuPriceUnit.mcATR Then
            fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(1))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0.0! Then
                fDiff = mafParamValue(0) * fATR
            Else
                ' An ATR that is not a finite positive number falls back to 1% of the entry value.
                fDiff = fEntryValue * 0.01!
            End If
        ElseIf mnUnit = enuPriceUnit.mcPercent Then
            ' A cushion of 2 on an entry of 120 gives a distance of 2.4.
            fDiff = fEntryValue * mafParamValue(0) / 100.0!
        ElseIf mnUnit = enuPriceUnit.mcPIP Then
            If oDP.SymbolType = enuSymbolType.mcForexQuantities Then
                fDiff = mafParamValue(0) * CSng(oDP.ProfitData.Pip)
            Else
                fDiff = mafParamValue(0)
            End If
        Else
            fDiff = mafParamValue(0)
        End If

        ' Nothing for a Single is 0, which is returned on each path that skips the final
        ' assignment.
        GetStop = Nothing

        If StrComp(msSymbol, oDP.Symbol, vbTextCompare) <> 0 Or mafTops.GetUpperBound(0) < lEntryRec Then

            If Not indDarvas(oDP, 0, oDP.NumRec, True, True, 3, mafTops, mafBottoms, na, mabCompleteBox) Then Exit Function
            msSymbol = oDP.Symbol
        End If

        If mafTops.GetUpperBound(0) >= lEntryRec - 1 Then
            ' IIf evaluates both branches, so the bottom and top arrays are both read at this
            ' index whatever the side.
            GetStop = CStopBase.RoundLevel(IIf(bLong, mafBottoms(lEntryRec - 1) - fDiff, mafTops(lEntryRec - 1) + fDiff), oDP.TickSize)
        Else
            'No Tops
        End If
    End Function
    ''' <summary>
    ''' Only the cushion can be set through CalculateParam; the ATR period count cannot.
    ''' </summary>
    Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            If nParamIndex = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

End Class
