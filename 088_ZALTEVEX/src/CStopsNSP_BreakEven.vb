Imports CallaRo
Imports System.Drawing
Imports NSIndicators

''' <summary>
''' Break-even stop. It arms once price reaches the Threshold distance beyond entry, then exits when
''' price comes back to the Stop Level distance from entry, both measured in the unit held in
''' mnUnit.
''' </summary>
Public Class CStopsNSP_BreakEven : Inherits CStopBase

    'Constructor
    Public Sub New()
        Dim sName, sDESC As String

        sDESC = TL("Signals an exit when price moves to the gain side a specified threshold, " & _
             "and then retraces to a specified stop level relative to the entry price.")
        'This constructor currently takes no arguments, but may need to do so in the future.  In this case
        'the arguments should come in pairs of the form: parametername (string), parametervalue (double).
        sName = "NSP Break even stop"
        InitializeStop(False, True, enuPriceUnit.ATR, True, True, True, INorriVo.enuEntryCalcOptions.eCurrentClose, True)
        InitializeDescription("NSP Break even stop", sName, sDESC, "NSPBE")
        'Initial default settings.
        ' Plus parameter ranges for optimization
        ' The last column are booleans which indicate whether a parameter should be included
        ' In the optimization.

        Dim C_LINE_COLOR1 As Color = Color.Purple
        Dim C_LINE_COLOR2 As Color = Color.DarkGray

        'Display Settings:
        InitializeDisplaySettings(2, Nothing, New Color() {C_LINE_COLOR1, C_LINE_COLOR2}, _
                                  New enuLineStyle() {enuLineStyle.Solid, enuLineStyle.Dashed}, Nothing,
                                  modStops.gofrmPictures.picBreakEven.Image)

        Const C_PARAM_NAME_THRESHOLD As String = "Threshold"
        Const C_PARAM_NAME_LOSSLEVEL As String = "Stop Level"
        Const C_PARAM_NAME_ATR_OFFSET As String = "ATR Periods"
        Const C_PARAM_NAME_TIMELIMIT As String = "Time Limit"

        ' The order of these names fixes the indices used as mafParamValue(0) to (3): Threshold,
        ' Stop Level, ATR Periods and Time Limit. The defaults are 2, 1, 14 and 0.
        InitializeParameters(4, {C_PARAM_NAME_THRESHOLD, C_PARAM_NAME_LOSSLEVEL, C_PARAM_NAME_ATR_OFFSET, C_PARAM_NAME_TIMELIMIT}, _
                             {enuParamType.ePercent, enuParamType.ePercent, enuParamType.eInteger, enuParamType.eInteger}, {2.0F, 1.0F, 14.0F, 0.0F})

        ' These bounds match the default optimization ranges below. With the steps given there,
        ' Threshold 1 to 3 by 0.5, Stop Level 0.5 to 1.5 by 0.25 and ATR Periods 6 to 22 by 4 each
        ' give five values. Time Limit is left out of optimization.
        InitializeParameterDisplaySettings(
            {1.0F, 0.5F, 6.0F, 0.0F},
            {3.0F, 1.5F, 22.0F, 10.0F}, {True, True, False, False}, Nothing, Nothing, Nothing)

        '---- Default optimization ranges ----
        InitializeOptimization(New Single() {1.0F, 0.5F, 6.0F, 0.0F}, New Single() {3.0F, 1.5F, 22.0F, 10.0F}, _
                               New Single() {0.5F, 0.25F, 4.0F, 1.0F}, _
                               New Boolean() {True, True, True, False})
    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            ' A unit outside these four cases falls through, and the property then returns
            ' Nothing.
            Select Case mnUnit

                Case enuPriceUnit.FixedValue
                    Return "Break even stop with a threshold of " & mafParamValue(0).ToString & " points, and a stop of " & mafParamValue(1).ToString & " points."
                Case enuPriceUnit.Percent
                    Return "Break even stop with a threshold of " & mafParamValue(0).ToString & " percent, and a stop of " & mafParamValue(1).ToString & " percent."
                Case enuPriceUnit.ATR
                    Return "Break even stop with a threshold of " & mafParamValue(0).ToString & " ATR, and a stop of " & mafParamValue(1).ToString & " ATR."
                Case enuPriceUnit.Pip
                    Return "Break even stop with a threshold of " & mafParamValue(0).ToString & " PIP, and a stop of " & mafParamValue(1).ToString & " PIP."

            End Select

        End Get
    End Property


    ''' <summary>
    ''' Scans the bars after lEntryRec and records arming and exit in tExitInfo. It returns before
    ''' any change when the entry bar is 0 or less, or when ATR units have no period count.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        Dim fRef1() As Single, fRef2() As Single, fRef3() As Single, fRef4() As Single
        Dim lLastExit As Integer
        Dim l As Integer

        'Quick check for valid data
        If lEntryRec <= 0 Then Exit Sub

        'Quick check for required data
        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.ATR Then Exit Sub 'not enough data to calculate

        'Set internal active value to previously saved value
        tExitInfo.bActive = mbActive
        'Determine the array of values to use for exiting stops, highest entered trade,
        'and perform other initialization

        If mafParamValue(3) > 0 Then
            ' A Time Limit of zero means no limit. Otherwise the scan stops at the earlier of
            ' entry plus the limit and the incoming nExitBar. For example, entry 100, limit 10 and
            ' nExitBar 120 scan bars 101 to 110.
            If lEntryRec + mafParamValue(3) < tExitInfo.nExitBar Then
                lLastExit = lEntryRec + CInt(mafParamValue(3))
            Else
                lLastExit = tExitInfo.nExitBar
            End If
        Else
            lLastExit = tExitInfo.nExitBar
        End If

        ' The exit test reads closes or highs and lows according to bCloseThruStop, while arming
        ' follows mbUseClosePrice, so the two tests can read different prices.
        If bCloseThruStop Then
            fRef3 = oDP.ArrClose
            fRef4 = oDP.ArrClose
        Else
            fRef3 = oDP.ArrHigh
            fRef4 = oDP.ArrLow
        End If

        If Me.mbUseClosePrice Then
            fRef1 = oDP.ArrClose
            fRef2 = oDP.ArrClose
        Else
            fRef1 = oDP.ArrHigh
            fRef2 = oDP.ArrLow
        End If

        'Determine entry value based on option
        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.eCurrentClose
                ' do nothing, current close = entry value
            Case INorriVo.enuEntryCalcOptions.eCurrentOpen
                fEntryValue = oDP.Open(lEntryRec) ' current open
            Case INorriVo.enuEntryCalcOptions.eLastClose
                ' eLastClose and eLastHighLow read the bar before entry. The lEntryRec check above
                ' keeps that index at 0 or later.
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.eLastHighLow
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
        End Select
        'Find the current loss level, and the threshold to activate the stop
        tExitInfo.fCurrentLossLevel = Me.GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, tExitInfo.fThreshold)

        'NOTE that this code will currently only work if ParamAdjustable(0) = False
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        ' Both levels are fixed for the whole trade. Only bActive, nActiveBar, nExitBar and
        ' nSigExit change in these loops.
        If bLong Then
            'Loop through array exiting on first price that drops below stop level
            '  or move active to True when price increases to threshold
            For l = lEntryRec + 1 To lLastExit
                ' A bar can arm the stop or test it, never both. The bar that first reaches the
                ' threshold is not checked for an exit, so the earliest exit is the bar after it.
                ' When mbActive was already set, exit tests start at the bar after entry.
                If tExitInfo.bActive Then
                    If fRef4(l) <= tExitInfo.fCurrentLossLevel Then
                        ' nExitBar is both the scan bound and the result. When no bar hits the
                        ' stop, it keeps the value passed in.
                        tExitInfo.nExitBar = l
                        tExitInfo.nSigExit = enuStops.eSigNSP_BreakEvenStop
                        Exit For
                    End If
                Else
                    If Not tExitInfo.bActive Then
                        tExitInfo.bActive = (fRef1(l) >= tExitInfo.fThreshold)
                        If tExitInfo.bActive Then tExitInfo.nActiveBar = l
                    End If
                End If
            Next l
        Else 'Short
            'Loop through array exiting on first price that rises above stop level
            '  or move active to True when price decreases to threshold
            For l = lEntryRec + 1 To lLastExit
                If tExitInfo.bActive Then
                    If fRef3(l) >= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = l
                        tExitInfo.nSigExit = enuStops.eSigNSP_BreakEvenStop
                        Exit For
                    End If
                Else
                    If Not tExitInfo.bActive Then
                        tExitInfo.bActive = (fRef2(l) <= tExitInfo.fThreshold)
                        If tExitInfo.bActive Then tExitInfo.nActiveBar = l
                    End If
                End If
            Next l
        End If
    End Sub

    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Dim fATR As Single
        Dim fOffset As Single
        'Quick check for valid data
        If lEntryRec <= 0 Then Exit Sub

        'Quick check for required data
        If fStopLevel <= 0 Then Exit Sub 'no stop level

        ' In ATR units, a period count of zero or less gives no ATR, so nothing is derived.
        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.ATR Then Exit Sub 'not enough data to calculate

        'Determine entry value based on option
        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.eCurrentClose
                ' do nothing, current close = entry value
            Case INorriVo.enuEntryCalcOptions.eCurrentOpen
                fEntryValue = oDP.Open(lEntryRec) ' current open
            Case INorriVo.enuEntryCalcOptions.eLastClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.eLastHighLow
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
        End Select
        'Within, use ATR from at the entry time.
        If bLong Then
            ' The offset is positive when the stop lies on the gain side of the entry, matching
            ' the sign GetStop adds back.
            fOffset = fStopLevel - fEntryValue
        Else
            fOffset = fEntryValue - fStopLevel
        End If
        ' This inverts GetStop for Stop Level, turning a chosen stop price into parameter 1 in the
        ' current unit. In Percent, a long entry at 50 with a stop at 50.5 gives an offset of 0.5
        ' and a Stop Level of 1. ATR units use the ATR at the entry bar, as GetStop does. An
        ' unusable ATR leaves the parameter unchanged.
        If Me.mnUnit = enuPriceUnit.ATR Then
            fATR = oDP.ATREx(lEntryRec, CInt(mafParamValue(2)))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then mafParamValue(1) = fOffset / fATR
        ElseIf Me.mnUnit = enuPriceUnit.Percent Then
            mafParamValue(1) = 100 * fOffset / fEntryValue
        ElseIf Me.mnUnit = enuPriceUnit.Pip AndAlso oDP.SymbolType = enuSymbolType.apForex Then
            mafParamValue(1) = fOffset / CSng(oDP.ProfitData.Pip)
        Else 'fixed
            mafParamValue(1) = fOffset
        End If

    End Sub

    Public Overrides Sub CalculateThreshold(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Dim fOffset As Single
        Dim fATR As Single
        'Quick check for valid data
        If lEntryRec <= 0 Then Exit Sub

        'Quick check for required data
        If fStopLevel <= 0 Then Exit Sub ' not enough data to calculate
        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.ATR Then Exit Sub ' not enough data to calculate

        'Determine entry value based on option
        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.eCurrentClose
                ' do nothing, current close = entry value
            Case INorriVo.enuEntryCalcOptions.eCurrentOpen
                fEntryValue = oDP.Open(lEntryRec) ' current open
            Case INorriVo.enuEntryCalcOptions.eLastClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.eLastHighLow
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
        End Select

        'CALC_THRESHOLD
        'Values are relative to entry time.
        fOffset = IIf(bLong, fStopLevel - fEntryValue, fEntryValue - fStopLevel)

        ' Derives Threshold, parameter 0, from a chosen price in the same way. An unusable ATR
        ' leaves it unchanged.
        If Me.mnUnit = enuPriceUnit.ATR Then
            fATR = CSng(oDP.ATREx(lEntryRec, CInt(mafParamValue(2))))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then mafParamValue(0) = fOffset / fATR
        ElseIf Me.mnUnit = enuPriceUnit.Percent Then
            mafParamValue(0) = 100 * fOffset / fEntryValue
        ElseIf Me.mnUnit = enuPriceUnit.Pip AndAlso oDP.SymbolType = enuSymbolType.apForex Then
            mafParamValue(0) = fOffset / CSng(oDP.ProfitData.Pip)
        Else
            mafParamValue(0) = fOffset
        End If

    End Sub

    'HELPER FUNCTIONS FOR THIS STOP
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByRef fThresHold As Single) As Single
        Dim fOffset As Single
        Dim fATR As Single

        'CALC_STOP_LEVEL
        'Define the offset from entry using the current ATRmultiplier and fEntryValue
        If Me.mnUnit = enuPriceUnit.ATR Then
            fATR = oDP.ATREx(lEntryRec, CInt(mafParamValue(2)))
            ' Only an ATR above zero and below 1E+38 is used.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fThresHold = mafParamValue(0) * fATR
                fOffset = mafParamValue(1) * fATR
            Else 'cannot determine ATR at this time, default to a fraction of the entry value.
                ' When ATR is not usable, the levels fall back to fixed fractions of the entry. A
                ' long entry at 100 gives a threshold of 120 and a stop of 101 before rounding.
                fThresHold = fEntryValue * 0.2F
                fOffset = fEntryValue * 0.01F
            End If
        ElseIf Me.mnUnit = enuPriceUnit.Percent Then
            ' In Percent units, an entry of 100 with Threshold 2 and Stop Level 1 gives 102 and
            ' 101 for a long, and 98 and 99 for a short, before tick rounding.
            fThresHold = fEntryValue * mafParamValue(0) / 100
            fOffset = fEntryValue * mafParamValue(1) / 100
        ElseIf Me.mnUnit = enuPriceUnit.Pip AndAlso oDP.SymbolType = enuSymbolType.apForex Then
            fThresHold = mafParamValue(0) * CSng(oDP.ProfitData.Pip)
            fOffset = mafParamValue(1) * CSng(oDP.ProfitData.Pip)
        Else 'fixed
            fThresHold = mafParamValue(0)
            fOffset = mafParamValue(1)
        End If

        'Calculate directional threshold output value using IIF.
        fThresHold = RoundLevel(fEntryValue + IIf(bLong, fThresHold, -fThresHold), oDP.TickSize)

        'Calculate directional output stop value using IIF.
        GetStop = RoundLevel(fEntryValue + IIf(bLong, fOffset, -fOffset), oDP.TickSize)

    End Function

    'Break_EVEN STOP
    'FUNCTION -
    '(When price reaches a threshold the stop level will be raised to a specified point.)

    'BAR VARIABLES
    'fThreshold - If the price reaches the threshold the stop level will be activated.
    'fLossLevel - The current stop level.
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim fHigh() As Single, fLow() As Single
        Dim fLossLevel As Single
        Dim fThreshold As Single
        Dim lEntry As Integer
        Dim lEnd As Integer
        Dim bLong, bValidTrade As Boolean
        Dim fEntryValue As Single
        Dim l As Integer
        Dim fStartPrice, fEndPrice As Single
        Const nLine As Integer = 1
        Dim nPlotCount As Integer
        Dim mafPlotY()() As Single, mafPlotX()() As Single, anPlotLineStyle() As Short
        Dim manPlotType() As Integer
        Dim lCount As Integer
        Dim lExitBarLast As Integer
        Dim lOpposite As Integer

        'Quick check for valid data
        If oDP.NumRec <= 0 Then Exit Sub

        'Quick check for required data
        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.ATR Then Exit Sub 'not enough data to calculate

        'Determine the array of values to use for exiting stops, highest entered trade,
        'and perform other initialization
        If Me.mbUseClosePrice Then
            fHigh = oDP.ArrClose
            fLow = oDP.ArrClose
        Else
            fHigh = oDP.ArrHigh
            fLow = oDP.ArrLow
        End If

        ' The first search starts at bar 0. Later searches resume from the previous trade's
        ' lOpposite, and the loop ends when no valid trade remains or the entry is at bar 0 or
        ' before.
        bValidTrade = oSignals.GetNextTrade(0, lEntry, lEnd, lOpposite, lCount, fEntryValue, bLong)

        Do While bValidTrade And lEntry > 0
            If mafParamValue(3) > 0 Then
                If lEnd > lEntry + mafParamValue(3) Then
                    lEnd = lEntry + CInt(mafParamValue(3))
                End If
            End If
            'Determine entry value based on option
            Select Case mnEntryCalcOption
                Case INorriVo.enuEntryCalcOptions.eCurrentClose
                    ' do nothing, current close = entry value
                Case INorriVo.enuEntryCalcOptions.eCurrentOpen
                    fEntryValue = oDP.Open(lEntry) ' current open
                Case INorriVo.enuEntryCalcOptions.eLastClose
                    fEntryValue = oDP.Close(lEntry - 1)
                Case INorriVo.enuEntryCalcOptions.eLastHighLow
                    If bLong Then
                        fEntryValue = oDP.Low(lEntry - 1)
                    Else
                        fEntryValue = oDP.High(lEntry - 1)
                    End If
            End Select

            'Find the current loss level, and the threshold to activate the stop
            fLossLevel = Me.GetStop(oDP, oIndicators, bLong, lEntry, fEntryValue, fThreshold)

            'Find the Active Bar that activates the stop
            lExitBarLast = lEnd
            ' lExitBarLast marks the arming bar, or the bar after entry when mbActive is already
            ' set. If the threshold is never reached, it stays at lEnd, so the threshold and stop
            ' lines run the whole trade.
            For l = lEntry + 1 To lEnd
                'If price reaches the threshold level, or the stop is already active.
                If (bLong And fHigh(l) >= fThreshold) Or (Not bLong And fLow(l) <= fThreshold) Or mbActive Then
                    'Marks the bar the stop is activated
                    lExitBarLast = l
                    Exit For
                End If
            Next l
            'Set to where the trade crosses the active line.
            fStartPrice = IIf(bLong, fHigh(lEntry), fLow(lEntry))
            ' The vertical line at the entry bar spans from the lowest to the highest of the entry
            ' bar's price, the threshold and the stop. For a long with a high of 100.5, threshold
            ' 102 and stop 101, it runs from 100.5 to 102.
            fStartPrice = IIf(fStartPrice < fThreshold, fStartPrice, fThreshold)
            fStartPrice = IIf(fStartPrice < fLossLevel, fStartPrice, fLossLevel)
            fEndPrice = IIf(bLong, fHigh(lEntry), fLow(lEntry))
            fEndPrice = IIf(fEndPrice > fThreshold, fEndPrice, fThreshold)
            fEndPrice = IIf(fEndPrice > fLossLevel, fEndPrice, fLossLevel)
            'Trade line

            'Build vertical line.
            PlotLine(lEntry, fStartPrice, lEntry, fEndPrice, nLine, mafPlotY, mafPlotX, manPlotType, anPlotLineStyle, nPlotCount)
            'Active line
            PlotLine(lEntry, fThreshold, lExitBarLast, fThreshold, nLine, mafPlotY, mafPlotX, manPlotType, anPlotLineStyle, nPlotCount)
            'Stop line
            PlotLine(lEntry, fLossLevel, lExitBarLast, fLossLevel, nLine, mafPlotY, mafPlotX, manPlotType, anPlotLineStyle, nPlotCount)
            'paint to the end of the trade
            PlotLine(lExitBarLast, fLossLevel, lEnd, fLossLevel, 0, mafPlotY, mafPlotX, manPlotType, anPlotLineStyle, nPlotCount)
            'Jump to next trade
            bValidTrade = oSignals.GetNextTrade(lOpposite, lEntry, lEnd, lOpposite, lCount, fEntryValue, bLong)

        Loop
        ' All segments are collected first and drawn in one call across the whole data range.
        PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, mafPlotY, mafPlotX, manPlotType, anPlotLineStyle, nPlotCount, manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Only Stop Level, index 1, reports as adjustable. Threshold and the other parameters do not.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Return nParamIndex = 1 'We only allow adjustment of the stop level, not the threshold.
        End Get
    End Property


End Class
