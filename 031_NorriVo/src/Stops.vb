Option Strict On

Imports System.Drawing
Imports CallaRo


''' <summary>
''' Exits a trade that fails to reach the entry value plus the Minimum Gain (minus it for shorts)
''' within Periods bars. Parameters by index: 0 Periods, 1 Minimum Gain in the unit set by mnUnit, 2
''' ATR Periods, read only when the unit is ATR.
''' </summary>
Public Class CStops_Inactivity
    Inherits CStopBase


    Public Sub New()

        '---------------------------------------------------------------------------------------
        '   Treat this constructor as a general template.  It can be called by the COmmon 
        '   Library code CreateStopWithID function with the appropriate GUIDs as ID, or
        '   you can use your own ID scheme.  The COmmon Library CreateStopsWithID is called 
        '   from the Common Library CreateStops function, which in turn is called by at least 
        '   one of the COmmon Library functions that retrieves stop for a system.  
        '
        '   All the system initialization code should appear in a similar constructor in
        '   your system class.  Unlike stops, systems are instantiated by your user interface
        '   code, either directly if a copy is run with systems driving the program rules, or
        '   indircetly via the Common Library code.
        '---------------------------------------------------------------------------------------

        Dim sExplanation As String
        Dim anLineColor() As Color
        Dim anLineType() As enuLineStyle
        Dim sParamName() As String
        Dim anParamType() As enuParamType
        Dim afDefault() As Single, afStep1() As Single, afStep2() As Single
        Dim afMin() As Single, abOptim() As Boolean
        Dim afStep1Display() As Single, afStep2Display() As Single
        Dim abNonInteger() As Boolean
        '-------------------------

        sExplanation = modLocalize.TL("Signals an exit when price does not move to the gain side of the specified level within the specified number of bars.")

        'support for up to three colors, if required:
        'otherwise on DisplayStopSummary function will be called to display the parameters if any.

        ReDim anLineColor(0)
        anLineColor(0) = Color.Green
        ReDim anLineType(0)
        anLineType(0) = enuLineStyle.enuDotted
        '+++++++++++++++++++++++++++++++
        '   These arrays define the names ribbon headers, and defaults for this stop.  By
        '   convention, they should have MaxParams elements, but there are no requirements that they do.
        '   If either the MinValues or OptimStep arrays are not specified arbitrary values are
        '   are coded in the CheckSystemParamValid, GetStartStopValue, and GetNextStopValue functions.
        '   If however the parameter names, display settings, and defaults are not specified, the 
        '   stop will plot no MaxParams parameters can be used.  These arrays can be dimensioned
        '   with 1 to MaxParams elements.
        '___________

        ReDim sParamName(2)     'this sets the maximum number of parameters that can be used in the stop.
        sParamName(0) = "Periods"
        sParamName(1) = "Minimum Gain"
        sParamName(2) = "ATR Periods"

        ReDim anParamType(2)
        anParamType(0) = enuParamType.enuInteger
        anParamType(1) = enuParamType.enuSingle
        anParamType(2) = enuParamType.enuInteger

        ReDim afDefault(2)

        afDefault(0) = 2
        afDefault(1) = 10
        afDefault(2) = 14

        'first stage optim parameters----------

        ReDim afStep1(2)     'this line sets the array size to the maximum number of parameters in this stop.
        afStep1(0) = 1
        afStep1(1) = 5
        afStep1(2) = 6

        ReDim afMin(2)
        afMin(0) = 3
        afMin(1) = 25
        afMin(2) = 22

        ReDim afStep2(2)     'this line sets the array size to the maximum number of parameters in this stop.
        afStep2(0) = 0.5
        afStep2(1) = 5
        afStep2(2) = 4

        ReDim abOptim(2)     'this line sets the array size to the maximum number of parameters in this stop.
        abOptim(0) = True
        abOptim(1) = True
        abOptim(2) = False

        ReDim abNonInteger(2)       'this line sets the array size to the maximum number of parameters in this stop.
                                    'Values for each parameter will be allowed values that are rounded to the nearest integer values  If all values are True you do not need to specify this array.
        abNonInteger(0) = False
        abNonInteger(1) = True
        abNonInteger(2) = False

        ReDim afStep1Display(2)
        afStep1Display(0) = 1
        afStep1Display(1) = 5
        afStep1Display(2) = 6

        ReDim afStep2Display(2)
        afStep2Display(0) = 3
        afStep2Display(1) = 25
        afStep2Display(2) = 22

        InitializeStop(False, True, enuPriceUnit.enuATR, True, False, False, INorriVo.enuEntryCalcOptions.enuEntryToEntryPrice, False)
        InitializeDescription("Inactivity", "Inactivity", sExplanation, "IN")
        InitializeDisplaySettings(1, Nothing, anLineColor, anLineType, Nothing, gofrmPictures.picInactivity.Image)
        ' The count 3 matches indices 0 to 2 of every array above. Summary, GetStop and
        ' ValidParameters read mafParamValue by these positions.
        InitializeParameters(3, sParamName, anParamType, afDefault)
        InitializeParameterDisplaySettings(afStep1Display, afStep2Display, abNonInteger, Nothing, Nothing, Nothing)
        InitializeOptimization(afStep1, afMin, afStep2, abOptim)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnits : Return "Inactivity exit with a minimum gain of " & mafParamValue(1).ToString & " points within " & mafParamValue(0).ToString & " bars."
                Case enuPriceUnit.enuPercent : Return "Inactivity exit with a minimum gain of " & mafParamValue(1).ToString & " percent within " & mafParamValue(0).ToString & " bars."
                Case enuPriceUnit.enuATR : Return "Inactivity exit with a minimum gain of " & mafParamValue(1).ToString & " ATR within " & mafParamValue(0).ToString & " bars."
                Case enuPriceUnit.enuPips : Return "Inactivity exit with a minimum gain of " & mafParamValue(1).ToString & " PIPs within " & mafParamValue(0).ToString & " bars."
                Case Else
                    ' Debug.Assert fires only in debug builds; release builds return the text
                    ' without a unit.
                    System.Diagnostics.Debug.Assert(False, "")
                    Return "Inactivity exit with a minimum gain of " & mafParamValue(1).ToString & " within " & mafParamValue(0).ToString & " bars."
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Can only shorten tExitInfo.nExitBar, never lengthen it. It returns without touching
    ''' tExitInfo when the trade is flat, Periods is negative, or ATR Periods is not positive under
    ''' the ATR unit.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)

        Dim lRec As Integer
        Dim fActLevel As Single
        Dim afHigh() As Single, afLow() As Single

        '-----------------
        If lEntryRec <= 0 Then Exit Sub 'system is flat. there is nothing to do
        ' A Periods of 0 passes here and exits on the entry bar itself unless that bar already
        ' reaches the level.
        If mafParamValue(0) < 0 Then Exit Sub 'period is initialized to 1 to represent on the next day.
        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuATR Then Exit Sub 'atr not initialized yet.

        ' There is no activation phase; the rule applies from the entry bar on.
        tExitInfo.bActive = True    'this stop does not ratchet

        '-------------------------
        '--- establish the Entry Value point
        '--- this may require an adjustment to the actual entry price in the Select Case... below


        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.enuEntryToEntryPrice
                'no adjustments to the entry price
            Case INorriVo.enuEntryCalcOptions.enuEntryPriceDayOpen
                ' The reads of the entry bar and the bar before it rely on lEntryRec being at
                ' least 1, which the first check guarantees.
                fEntryValue = oDP.Open(lEntryRec)                       'open of the entry price day
            Case INorriVo.enuEntryCalcOptions.enuEntryToPriorClose
                fEntryValue = oDP.Close(lEntryRec - 1)       'close on day after entry, use for Donchian System on enuEntryToIfCloserPrices
            Case INorriVo.enuEntryCalcOptions.enuEntryToClose
                ' Long trades take the prior bar's low and short trades its high.
                If bLong Then                'give drawdown adjustment to enter on the close of days up to and including the entry of the move
                    fEntryValue = oDP.Low(lEntryRec - 1)     'high intraday on day after entry
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)    'low intraday on day after entry
                End If
            Case Else
                System.Diagnostics.Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        '--------------------
        '   determine if the bar by bar price highs and lows should be evaluated by calculation period close or actual price highs and lows
        Dim fStopLevel As Single = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue)

        ' mbUseClosePrice makes both sides test the close instead of the high or low.
        If mbUseClosePrice Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        '----------------------
        '   look for a violation
        If bLong Then
            ' Scans from the entry bar up to the current exit bar. The first bar that reaches the
            ' level ends the method with the exit bar unchanged; otherwise the exit is set once
            ' Periods bars have passed. Example: entry bar 50, Periods 2: bars 50, 51 and 52 are
            ' tested for the gain, and if none reaches it the exit is bar 52. If nExitBar is below
            ' 52, nothing changes.
            For lRec = lEntryRec To tExitInfo.nExitBar
                fActLevel = afHigh(lRec)       'bars that did exceed the cushion

                ' The gain test comes before the bar-count test, so reaching the level on the last
                ' allowed bar still keeps the trade open.
                If fActLevel >= fStopLevel Then     'The stop was reached at the previous Lookahead value of parameter so stick with it. 
                    Exit Sub
                End If

                If lRec >= lEntryRec + mafParamValue(0) Then    'we have confirmed an inactive period.
                    ' Periods passes ValidParameters only as a whole number, so CInt converts it
                    ' exactly.
                    tExitInfo.nExitBar = lEntryRec + CInt(mafParamValue(0)) 'exit at the beginning of the next day
                    tExitInfo.nSigExit = enuStops.enuInactivity
                    Exit Sub
                End If
            Next
        Else
            For lRec = lEntryRec To tExitInfo.nExitBar
                fActLevel = afLow(lRec)     'bars that did exceed the cushion

                If fActLevel <= fStopLevel Then     'The stop was reached at the previous Lookahead value of parameter so stick with it. 
                    Exit Sub
                End If

                If lRec >= lEntryRec + mafParamValue(0) Then    'we have confirmed an inactive period.
                    tExitInfo.nExitBar = lEntryRec + CInt(mafParamValue(0)) 'exit at the beginning of the next day
                    tExitInfo.nSigExit = enuStops.enuInactivity
                    ' Exit For ends the method just as Exit Sub does in the long branch, since
                    ' nothing follows the loop.
                    Exit For
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Returns the level that counts as enough gain: the entry value plus the gap for longs, minus
    ''' it for shorts, rounded to the tick size. Example: entry 100, Minimum Gain 1.5 in the ATR
    ''' unit, ATR 2 gives 103 for a long and 97 for a short.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single

        Dim fATR As Single, fPriceGapAmount As Single

        If mnUnit = enuPriceUnit.enuATR Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(2))) 'for long-term systems we may need to use different value for each trade, so take entry date value
            ' Values at or beyond 1E+38 in magnitude mark a missing ATR. A missing or non-positive
            ' ATR falls back to 1 percent of the entry value, whatever the Minimum Gain.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fPriceGapAmount = mafParamValue(1) * fATR
            Else
                fPriceGapAmount = fEntryValue * 0.01F    'allow for a 1% stop when ATR is not meaningful with vlaues in early part of DP file.
            End If
        ElseIf mnUnit = enuPriceUnit.enuPercent Then
            ' Example: entry 100 with a Minimum Gain of 10 gives a gap of 10.
            fPriceGapAmount = fEntryValue * mafParamValue(1) / 100
        ElseIf mnUnit = enuPriceUnit.enuPips AndAlso oDP.SymbolType = enuSymbolType.enuCurrency Then
            fPriceGapAmount = mafParamValue(1) * CSng(oDP.ProfitData.Pip)
        Else
            fPriceGapAmount = mafParamValue(1)
        End If

        ' IIf evaluates both branches and returns Object, hence the CType back to Single.
        GetStop = RoundLevel(fEntryValue + CType(IIf(bLong, fPriceGapAmount, -fPriceGapAmount), Single), oDP.TickSize)

    End Function


    ''' <summary>
    ''' Draws one flat line per trade at the GetStop level, from entry bar to exit bar. All lines
    ''' are collected and drawn in one call at the end.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

        '---------------------------
        If oDP.NumRec <= 0 Then Exit Sub

        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuATR Then Exit Sub 'atr not initialized yet.
        '---------------------------

        Dim lEntry As Integer, lExit As Integer, lIncEntry As Integer, lPos As Integer
        Dim fEntryValue As Single, fStop As Single
        Dim bIsLong As Boolean
        Dim bNext As Boolean
        Dim aafPlotX()() As Single, aafPlotY()() As Single
        Dim anPlotColor() As Integer
        Dim anPlotStyle() As Short
        Dim nPlotLines As Integer


        ' Passing 0 returns the first trade, and each later call passes lIncEntry to continue from
        ' the previous one. The loop ends when no trade is returned or its entry bar is 0 or less.
        bNext = oSignals.GetNextTrade(0, lEntry, lExit, lIncEntry, lPos, fEntryValue, bIsLong)

        Do While bNext And lEntry > 0

            ' Repeats the entry adjustment of CalculateExit so the drawn level matches the one the
            ' exit uses.
            Select Case mnEntryCalcOption
                Case INorriVo.enuEntryCalcOptions.enuEntryToEntryPrice
                    'no adjustments to the entry price
                Case INorriVo.enuEntryCalcOptions.enuEntryPriceDayOpen
                    fEntryValue = oDP.Open(lEntry)                       'open of the entry price day
                Case INorriVo.enuEntryCalcOptions.enuEntryToPriorClose
                    fEntryValue = oDP.Close(lEntry - 1)       'close on day after entry, use for Donchian System on enuEntryToIfCloserPrices
                Case INorriVo.enuEntryCalcOptions.enuEntryToClose
                    If bIsLong Then                'give drawdown adjustment to enter on the close of days up to and including the entry of the move
                        fEntryValue = oDP.Low(lEntry - 1)     'high intraday on day after entry
                    Else
                        fEntryValue = oDP.High(lEntry - 1)    'low intraday on day after entry
                    End If
                Case Else
                    System.Diagnostics.Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            fStop = GetStop(oDP, oIndicators, bIsLong, lEntry, fEntryValue)

            PlotLine(lEntry, fStop, lExit, fStop, 0, aafPlotX, aafPlotY, anPlotColor, anPlotStyle, nPlotLines)

            bNext = oSignals.GetNextTrade(lIncEntry, lEntry, lExit, lIncEntry, lPos, fEntryValue, bIsLong)
        Loop

        PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, aafPlotX, aafPlotY, anPlotColor, anPlotStyle, nPlotLines, manLineColor, manLineStyle, manLineWidth)

    End Sub

    ''' <summary>
    ''' Integer-typed parameters must be whole numbers from 0 to Int32.MaxValue; the others only
    ''' need to be non-negative. Example: Periods 2.5 or -1 fails. sErrorDescription is set only on
    ''' failure.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        '-----------------------------------------
        '   reminder: any stop that can return true from ParamAdjustable, you must validate that it's properties are valid here.  
        '   later is a good explanation of what each minimum parameter should be.
        '   balance this parameter to make the results robust over the parameter selection, 
        '   and selection sample to the holdout sample while maximizing system performance.
        '------------------------------------------
        Dim lPos As Integer
        Dim bResult As Boolean

        bResult = True

        ' manParamType must be at least as long as mafParamValue.
        For lPos = 0 To mafParamValue.Length - 1
            If manParamType(lPos) = enuParamType.enuInteger Then
                If mafParamValue(lPos) < 0 _
                    Or mafParamValue(lPos) > Int32.MaxValue _
                    Or Math.Abs(mafParamValue(lPos) - CInt(mafParamValue(lPos))) > 0 Then
                    bResult = False
                End If
            Else

                If mafParamValue(lPos) < 0 _
                    Or mafParamValue(lPos) > Single.MaxValue Then
                    bResult = False
                End If
            End If
        Next

        If bResult = False Then
            sErrorDescription = modLocalize.TL("Invalid Parameter")
        End If

        Return bResult

    End Function

End Class


Public Class CStops_MovingAvg
    Inherits CStopBase


    Public Sub New()

        '---------------------------------------------------------------------------------------
        '   Treat this constructor as a general template.  It can be called by the COmmon 
        '   Library code CreateStopWithID function with the appropriate GUIDs as ID, or
        '   you can use your own ID scheme.  The COmmon Library CreateStopsWithID is called 
        '   from the Common Library CreateStops function, which in turn is called by at least 
        '   one of the COmmon Library functions that retrieves stop for a system.  
        '
        '   All the system initialization code should appear in a similar constructor in
        '   your system class.  Unlike stops, systems are instantiated by your user interface
        '   code, either directly if a copy is run with systems driving the program rules, or
        '   indircetly via the Common Library code.
        '---------------------------------------------------------------------------------------

        Dim sExplanation As String
        Dim anLineColor() As Color
        Dim anLineType() As enuLineStyle
        Dim sParamName() As String
        Dim anParamType() As enuParamType
        Dim afDefault() As Single, afStep1() As Single, afStep2() As Single
        Dim afMin() As Single, abOptim() As Boolean
        Dim afStep1Display() As Single, afStep2Display() As Single
        Dim abNonInteger() As Boolean
        '-------------------------

        sExplanation = modLocalize.TL("Signals an exit when the price crosses to the loss side of a moving average.")

        'support for up to three colors, if required:
        'otherwise on DisplayStopSummary function will be called to display the parameters if any.
        ReDim anLineColor(2)
        ' Plot uses these entries by index: 0 for the average after activation, 1 for both lines
        ' before activation, 2 for the stop after activation. Each color needs a matching line
        ' style.
        anLineColor(0) = Color.Purple
        anLineColor(1) = Color.DarkGray     'add 20090927
        anLineColor(2) = Color.Purple

        'to support line types, each line color must have a correcsponding line type
        ReDim anLineType(2)
        anLineType(0) = enuLineStyle.enuDotted
        anLineType(1) = enuLineStyle.enuDotted  'add 20090927
        anLineType(2) = enuLineStyle.enuSolid

        '+++++++++++++++++++++++++++++++
        '   These arrays define the names ribbon headers, and defaults for this stop.  By
        '   convention, they should have MaxParams elements, but there are no requirements that they do.
        '   If either the MinValues or OptimStep arrays are not specified arbitrary values are
        '   are coded in the CheckSystemParamValid, GetStartStopValue, and GetNextStopValue functions.
        '   If however the parameter names, display settings, and defaults are not specified, the 
        '   stop will plot no MaxParams parameters can be used.  These arrays can be dimensioned
        '   with 1 to MaxParams elements.
        '___________

        ReDim sParamName(3)     'this sets the maximum number of parameters that can be used in the stop.
        sParamName(0) = "Periods"
        sParamName(1) = "Time Limit"
        sParamName(2) = "Cushion"
        sParamName(3) = "ATR Periods"

        ReDim anParamType(3)
        anParamType(0) = enuParamType.enuInteger
        anParamType(1) = enuParamType.enuInteger
        anParamType(2) = enuParamType.enuSingle
        anParamType(3) = enuParamType.enuInteger

        ReDim afDefault(3)

        'the bars for the time limit
        afDefault(0) = 70                  'optimal result occurs on max 5 for uncushioned, and 70 for cushioned
        ' A Time Limit of 0 or less means no limit in CalculateExit and Plot.
        afDefault(1) = 0                   '0 makes them equivalent
        afDefault(2) = 0                   'points away from average
        afDefault(3) = 14

        'first stage optim parameters----------

        ReDim afStep1(3)     'this line sets the array size to the maximum number of parameters in this stop.
        afStep1(0) = 50
        afStep1(1) = 0
        afStep1(2) = 0.0
        afStep1(3) = 6

        ReDim afMin(3)
        afMin(0) = 90
        afMin(1) = 10
        afMin(2) = 3
        afMin(3) = 22

        ReDim afStep2(3)     'this line sets the array size to the maximum number of parameters in this stop.
        afStep2(0) = 10
        afStep2(1) = 1
        afStep2(2) = 0.5
        afStep2(3) = 4

        ReDim abOptim(3)     'this line sets the array size to the maximum number of parameters in this stop.
        abOptim(0) = True
        abOptim(1) = False
        abOptim(2) = True
        abOptim(3) = True

        ReDim abNonInteger(3)       'this line sets the array size to the maximum number of parameters in this stop.
                                    'Values for each parameter will be allowed values that are rounded to the nearest integer values  If all values are True you do not need to specify this array.
        abNonInteger(0) = False
        abNonInteger(1) = False
        abNonInteger(2) = True
        abNonInteger(3) = False

        '+++
        ReDim afStep1Display(3)
        afStep1Display(0) = 50
        afStep1Display(1) = 0
        afStep1Display(2) = 0
        afStep1Display(3) = 6


        ReDim afStep2Display(3)     'this line sets the array size to the maximum number of parameters in this stop.
        'val*p2 = min value in the values shown in the parameter ranges, when stepp2 = +x*p2
        afStep2Display(0) = 90
        afStep2Display(1) = 10
        afStep2Display(2) = 3
        afStep2Display(3) = 22


        InitializeStop(False, True, enuPriceUnit.enuATR, True, True, True, INorriVo.enuEntryCalcOptions.enuEntryToEntryPrice, False)
        InitializeDescription("Moving Average Crossover Stop", "Moving Average Crossover Stop", sExplanation, "MC")
        ' The line count 3 matches the three colors and styles above.
        InitializeDisplaySettings(3, Nothing, anLineColor, anLineType, Nothing, gofrmPictures.picMovingAvg.Image)
        InitializeParameters(4, sParamName, anParamType, afDefault)
        InitializeParameterDisplaySettings(afStep1Display, afStep2Display, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afStep1, afMin, afStep2, abOptim)

    End Sub


    Public Overrides ReadOnly Property Summary() As String

        Get
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnits : Return "Moving Average CrossOver Stop using a " & mafParamValue(0).ToString & " period moving average, and a cushion of " & mafParamValue(2).ToString & " points."
                Case enuPriceUnit.enuPercent : Return "Moving Average CrossOver Stop using a " & mafParamValue(0).ToString & " period moving average, and a cushion of " & mafParamValue(2).ToString & " percent."
                Case enuPriceUnit.enuATR : Return "Moving Average CrossOver Stop using a " & mafParamValue(0).ToString & " period moving average, and a cushion of " & mafParamValue(2).ToString & " ATR."
                Case enuPriceUnit.enuPips : Return "Moving Average CrossOver Stop using a " & mafParamValue(0).ToString & " period moving average, and a cushion of " & mafParamValue(2).ToString & " PIP."
                Case Else
                    System.Diagnostics.Debug.Assert(False, "")
                    Return "Moving Average CrossOver Stop using a " & mafParamValue(0).ToString & " period moving average, and a cushion of " & mafParamValue(2).ToString & "."
            End Select

        End Get

    End Property


    ' ******************************************************************************
    ' *
    ' * Trailing stop calculation that forms a cushion around a moving average
    ' * of a specified length.  If the stop is crossed, the trade is exited.
    ' *
    ' *  mafParamValues
    ' *      0   = MA Length
    ' *      1   = Time Limit
    ' *      2   = Cushion
    ' *
    ' ******************************************************************************

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)

        Dim afMovAvg() As Single
        Dim afHigh() As Single, afLow() As Single
        Dim afTrailHigh() As Single, afTrailLow() As Single
        Dim lRec As Integer, lTimeLimit As Integer

        '----------------
        If lEntryRec <= 0 Then Exit Sub 'system is flat. there is nothing to do
        If mafParamValue(3) <= 0 AndAlso mnUnit = enuPriceUnit.enuATR Then Exit Sub 'atr not initialized yet.
        ' With mbActive False the stop stays passive until price touches the average. With True it
        ' can exit from the first bar scanned.
        tExitInfo.bActive = mbActive

        '--- establish the low points
        If bCloseThruStop Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        If mbUseClosePrice Then 'use the closing prices for trailing the average.
            afTrailHigh = oDP.ArrClose
            afTrailLow = oDP.ArrClose
        Else    'use the typical price points
            afTrailHigh = oDP.ArrHigh
            afTrailLow = oDP.ArrLow
        End If

        '-------------------------
        '--- establish the Entry Value point
        '--- this may require an adjustment to the actual entry price in the Select Case... below


        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.enuEntryToEntryPrice
                'no adjustments to the entry price
            Case INorriVo.enuEntryCalcOptions.enuEntryPriceDayOpen
                fEntryValue = oDP.Open(lEntryRec)                       'open of the entry price day
            Case INorriVo.enuEntryCalcOptions.enuEntryToPriorClose
                fEntryValue = oDP.Close(lEntryRec - 1)       'close on day after entry, use for Donchian System on enuEntryToIfCloserPrices
            Case INorriVo.enuEntryCalcOptions.enuEntryToClose
                If bLong Then                'give drawdown adjustment to enter on the close of days up to and including the entry of the move
                    fEntryValue = oDP.Low(lEntryRec - 1)     'high intraday on day after entry
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)    'low intraday on day after entry
                End If
            Case Else
                System.Diagnostics.Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        '============================================

        GetMovingAvg(oDP, afMovAvg)

        ' When no array comes back, tExitInfo is left as it was apart from bActive.
        If afMovAvg Is Nothing Then Exit Sub

        '--- establish the last bar allowed by the time limit
        If mafParamValue(1) > 0 Then
            If lEntryRec + mafParamValue(1) < tExitInfo.nExitBar Then
                lTimeLimit = lEntryRec + CInt(mafParamValue(1))
            Else
                lTimeLimit = tExitInfo.nExitBar
            End If
        Else
            lTimeLimit = tExitInfo.nExitBar
        End If

        '--- establish what bar the MA first exists

        Dim lEntryRec1 As Integer = lEntryRec
        ' Bars at the start of the trade whose average is missing (magnitude at or beyond 1E+38)
        ' get their close written into afMovAvg. lEntryRec1 follows them, so it ends on the last
        ' missing bar, not the first valid one. Example: entry 100 with averages missing on bars
        ' 100 to 104 gives lEntryRec1 = 104. A valid average on bar 100 leaves it at 100.
        For lRec = lEntryRec To lTimeLimit
            If afMovAvg(lRec) > -1.0E+38 And afMovAvg(lRec) < 1.0E+38 Then Exit For
            lEntryRec1 = lRec
            afMovAvg(lRec) = oDP.Close(lRec)
        Next

        ' The starting level comes from the average one bar before lEntryRec1. fNextLossLevel is
        ' seeded with the same value so the first pass of the loop tests against it.
        tExitInfo.fCurrentLossLevel = GetStop(oDP, lEntryRec1, fEntryValue, afMovAvg(lEntryRec1 - 1), bLong)
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel 'establish the initial loss level this way

        If bLong Then
            For lRec = lEntryRec1 To lTimeLimit
                ' Each bar is tested against the level computed at the end of the previous bar, so
                ' a bar's own average never sets the stop it is tested against. Moving the GetStop
                ' call above this assignment would make each bar use its own average.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                If tExitInfo.bActive Then   'stop is active
                    ' Only an active stop can exit the trade. No stop test is made on the bar that
                    ' activates it; testing starts on the next bar.
                    If afLow(lRec) <= tExitInfo.fCurrentLossLevel Then   'test for stopout
                        tExitInfo.nExitBar = lRec
                        tExitInfo.nSigExit = enuStops.enuMovingAvg
                        Exit Sub
                    End If
                ElseIf Not tExitInfo.bActive Then
                    ' Activation compares afTrailHigh, chosen by mbUseClosePrice, with the
                    ' average. The stop test above uses afLow, chosen by bCloseThruStop. The two
                    ' switches are independent.
                    tExitInfo.bActive = afTrailHigh(lRec) >= afMovAvg(lRec)     'activation test

                    If tExitInfo.bActive Then tExitInfo.nActiveBar = lRec
                End If

                ' The new level replaces the old one with no ratchet, so it follows the average
                ' down as well as up. GetStop always reads the ATR at lEntryRec1 - 1, so only the
                ' average changes from bar to bar.
                tExitInfo.fNextLossLevel = GetStop(oDP, lEntryRec1, fEntryValue, afMovAvg(lRec), True)         'value good for the next bar
            Next
        Else
            For lRec = lEntryRec1 To lTimeLimit
                'Does not prevent over shooting the move, will exit on the open if the stop gaps through  and open 
                'price outside of the range of prices for the day. 
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                If tExitInfo.bActive Then
                    If afHigh(lRec) >= tExitInfo.fCurrentLossLevel Then 'price reached the line
                        tExitInfo.nExitBar = lRec
                        tExitInfo.nSigExit = enuStops.enuMovingAvg
                        ' Exit For ends the method just as Exit Sub does in the long branch, since
                        ' nothing follows the loop.
                        Exit For
                    End If
                ElseIf Not tExitInfo.bActive Then
                    tExitInfo.bActive = afTrailLow(lRec) <= afMovAvg(lRec)

                    If tExitInfo.bActive Then tExitInfo.nActiveBar = lRec
                End If

                tExitInfo.fNextLossLevel = GetStop(oDP, lEntryRec1, fEntryValue, afMovAvg(lRec), False)
            Next
        End If

    End Sub

    ''' <summary>
    ''' oDP must be a COTDPBase; CType of a reference of another type throws InvalidCastException.
    ''' The average length comes from parameter 0, the daily term is always requested, and afMovAvg
    ''' receives the first array of the result.
    ''' </summary>
    Public Sub GetMovingAvg(ByVal oDP As CNSDPBase, ByRef afMovAvg() As Single)

        Dim oDP2 As COTDPBase   'subtype information is only available in the COmmon_Objects COTDPBAse
        Dim oCalcs As CCalculationsBase
        Dim afCalcParam(1) As Single


        '----------------------
        '   calculatios are stored in the Common_Objects COTDPBase
        oDP2 = CType(oDP, COTDPBase)

        afCalcParam(0) = mafParamValue(0)
        afCalcParam(1) = 4

        '   With the transition to the common calculations store in Common Library Common_Objects
        '   All calculations are obtained via the COTDPBAse.  For arrays and array of arrays
        '   the GetDPCalculation function is used.  The Indexes here are (param, term)
        oCalcs = oDP2.GetDPCalculation(enuDPCalculationType.enuDPMovingAvg, enuTerm.enuDailyTerm, afCalcParam)
        afMovAvg = oCalcs.ArraySingleData(0)    'array type data 

    End Sub


    ''' <summary>
    ''' Works back from a given stop level to the Cushion (parameter 2) that would produce it. The
    ''' result is written into mafParamValue(2) in the unit set by mnUnit. ParamAdjustable returns
    ''' True for index 2 only, matching this.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)

        Dim afMovAvg() As Single
        Dim fCushion As Single, fATR As Single
        Dim lIndex As Integer

        '-----------------------------
        If lEntryRec <= 0 Then Exit Sub 'system is flat. there is nothing to do
        If mafParamValue(3) <= 0 AndAlso mnUnit = enuPriceUnit.enuATR Then Exit Sub 'atr not initialized yet.

        '-------------------------
        '--- establish the Entry Value point
        '--- this may require an adjustment to the actual entry price in the Select Case... below


        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.enuEntryToEntryPrice
                'no adjustments to the entry price
            Case INorriVo.enuEntryCalcOptions.enuEntryPriceDayOpen
                fEntryValue = oDP.Open(lEntryRec)                       'open of the entry price day
            Case INorriVo.enuEntryCalcOptions.enuEntryToPriorClose
                fEntryValue = oDP.Close(lEntryRec - 1)       'close on day after entry, use for Donchian System on enuEntryToIfCloserPrices
            Case INorriVo.enuEntryCalcOptions.enuEntryToClose
                If bLong Then                'give drawdown adjustment to enter on the close of days up to and including the entry of the move
                    fEntryValue = oDP.Low(lEntryRec - 1)     'high intraday on day after entry
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)    'low intraday on day after entry
                End If
            Case Else
                System.Diagnostics.Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        '============================================

        GetMovingAvg(oDP, afMovAvg)

        If afMovAvg Is Nothing Then Exit Sub

        '------------------------------------------
        '   Establish the MAcross value if it is missing for the optmization range.

        For lIndex = lEntryRec To lEndRec
            If afMovAvg(lIndex) <= -1.0E+38 Or afMovAvg(lIndex) >= 1.0E+38 Then
                afMovAvg(lIndex) = oDP.Close(lIndex)
            End If
        Next

        '------------
        '   Find the cushion for the longest consecutive period
        fCushion = GetCushion(lEntryRec, lEndRec, afMovAvg, fStopLevel, oDP, bLong)

        'Establish the Cushion parameter from the Cushion associated with the maximum number of periods.
        'If ATR is in use as the reference value, set the cushion to use the value of the last calculated ATR.

        If mnUnit = enuPriceUnit.enuATR Then
            ' Example: a cushion of 3.0 price units with an ATR of 2.0 gives 1.5. When the ATR is
            ' missing or not positive, mafParamValue(2) keeps its previous value.
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(3)))   'use the atr of the starting date, or rather the day prior to the entry date to establish the ATR.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                mafParamValue(2) = fCushion / fATR
            End If
        ElseIf mnUnit = enuPriceUnit.enuPercent Then
            ' Example: a cushion of 2.0 on an entry value of 100 gives 2 percent. Single division
            ' does not throw on a zero entry value; it yields an infinite or NaN cushion.
            mafParamValue(2) = 100 * fCushion / fEntryValue
        ElseIf mnUnit = enuPriceUnit.enuPips AndAlso oDP.SymbolType = enuSymbolType.enuCurrency Then
            mafParamValue(2) = fCushion / CSng(oDP.ProfitData.Pip)
        Else
            mafParamValue(2) = fCushion
        End If
    End Sub

    ''' <summary>
    ''' Returns the distance from the average to fStopLevel toward the loss side: average minus stop
    ''' for longs, stop minus average for shorts. The average at lEnd is used if any bar's prior
    ''' high (long) or prior low (short) reached that bar's average; otherwise the average at lEntry
    ''' is used. Example: long, average at lEnd 105, stop 102, gives 3. A stop on the gain side of
    ''' the average gives a negative result.
    ''' </summary>
    Private Function GetCushion(ByVal lEntry As Integer, ByVal lEnd As Integer, ByRef afMov() As Single, ByVal fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal bLong As Boolean) As Single

        Dim fAvg As Single
        Dim afHigh() As Single, afLow() As Single
        Dim lPos As Integer
        Dim bCrossed As Boolean


        bCrossed = False

        '--------- implement the cushion:  establish the cushion to be used.
        If mbUseClosePrice Then 'use the closing prices for trailing the average.
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else    'use the typical price points
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        For lPos = lEntry To lEnd
            If bLong Then
                ' The previous bar's price is compared with the current bar's average, so lEntry
                ' must be at least 1. CalculateParam returns before calling when lEntryRec is 0 or
                ' less.
                If afHigh(lPos - 1) >= afMov(lPos) Then
                    bCrossed = True
                    Exit For
                End If
            Else
                If afLow(lPos - 1) <= afMov(lPos) Then
                    bCrossed = True
                    Exit For
                End If
            End If
        Next

        If bCrossed Then    'Get the closest MA value to the stop level if it was ever crossed during th eoptimziation period
            fAvg = afMov(lEnd)  'Long end of the period has the closest cross value to the current price
        Else
            fAvg = afMov(lEntry)    'First values on start iof the trade is the closest value.
        End If
        GetCushion = CType(IIf(bLong, fAvg - fStopLevel, fStopLevel - fAvg), Single) 'cushinon closest to zero, give longer time and cushion to move to the outside.

    End Function

    ''' <summary>
    ''' Long levels sit below fValue and short levels above it, by the cushion converted to price.
    ''' Example: average 50, Cushion 0.5 in the ATR unit, ATR 4, gives a gap of 2. That is 48 for a
    ''' long and 52 for a short, rounded to the tick size. With the default Cushion of 0 the level
    ''' is the average itself, rounded.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal fValue As Single, ByVal bLong As Boolean) As Single

        Dim fATR As Single, fPriceGapAmount As Single


        If mnUnit = enuPriceUnit.enuATR Then
            ' The ATR is read on the bar before lEntryRec, so the gap stays fixed for the trade
            ' while fValue moves.
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(3))) 'for long-term systems we may need to use different value for each trade, so take entry date value
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fPriceGapAmount = mafParamValue(2) * fATR
            Else
                ' Without a usable ATR the gap falls back to 1 percent of the entry value,
                ' whatever the Cushion is. An entry of 80 gives 0.8.
                fPriceGapAmount = fEntryValue * 0.01F
            End If
        ElseIf mnUnit = enuPriceUnit.enuPercent Then
            fPriceGapAmount = fEntryValue * mafParamValue(2) / 100
        ElseIf mnUnit = enuPriceUnit.enuPips AndAlso oDP.SymbolType = enuSymbolType.enuCurrency Then
            fPriceGapAmount = mafParamValue(2) * CSng(oDP.ProfitData.Pip)
        Else
            fPriceGapAmount = mafParamValue(2)
        End If

        GetStop = RoundLevel(fValue + CType(IIf(bLong, -fPriceGapAmount, fPriceGapAmount), Single), oDP.TickSize)

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

        '---------------------------
        If oDP.NumRec <= 0 Then Exit Sub
        If mafParamValue(3) <= 0 AndAlso mnUnit = enuPriceUnit.enuATR Then Exit Sub 'atr not initialized yet.
        '---------------------------

        Dim lRec As Integer, lTrade As Integer, lEntry As Integer, lExit As Integer, lIncEntry As Integer, lPos As Integer
        Dim fEntryValue As Single
        Dim afHigh() As Single, afLow() As Single
        Dim afMovingAvg() As Single, afStopLevel() As Single
        Dim bIsLong As Boolean
        Dim bNext As Boolean
        Dim aafPlotX()() As Single, aafPlotY()() As Single
        Dim anPlotColor() As Integer
        Dim anPlotStyle() As Short
        Dim nPlotLines As Integer

        If mbUseClosePrice Then 'use the closing prices for trailing the average.
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else    'use the typical price points
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        GetMovingAvg(oDP, afMovingAvg)
        bNext = oSignals.GetNextTrade(0, lEntry, lExit, lIncEntry, lPos, fEntryValue, bIsLong)

        Do While bNext And lEntry > 0

            ' Reallocated for each trade, which also zeroes it, so levels from an earlier trade
            ' never appear in this trade's lines.
            ReDim afStopLevel(oDP.NumRec - 1)
            lTrade = -1 'set to indicate uninitialized condition.

            If mafParamValue(1) > 0 Then    'the trade is timed out.
                If lExit > lEntry + mafParamValue(1) Then   'this trade is timed out before the entry of the next trade
                    lExit = lEntry + CInt(mafParamValue(1))
                End If
            End If

            ' Trades whose exit bar index is not greater than Periods are not drawn.
            If lExit > mafParamValue(0) Then    'use the period equal to the longest period lookback for the calculations.

                'Establish the moving average values between the entry and exit for the trade. Have to do this one trade at a 
                'time as each trade has a different entry activation point.

                For lRec = lEntry To lExit
                    If afMovingAvg(lRec) > -1.0E+38 And afMovingAvg(lRec) < 1.0E+38 Then Exit For
                    afMovingAvg(lRec) = oDP.Close(lRec)
                Next

                Select Case mnEntryCalcOption
                    Case INorriVo.enuEntryCalcOptions.enuEntryToEntryPrice
                        'no adjustments to the entry price
                    Case INorriVo.enuEntryCalcOptions.enuEntryPriceDayOpen
                        fEntryValue = oDP.Open(lEntry)                       'open of the entry price day
                    Case INorriVo.enuEntryCalcOptions.enuEntryToPriorClose
                        fEntryValue = oDP.Close(lEntry - 1)       'close on day after entry, use for Donchian System on enuEntryToIfCloserPrices
                    Case INorriVo.enuEntryCalcOptions.enuEntryToClose
                        If bIsLong Then                'give drawdown adjustment to enter on the close of days up to and including the entry of the move
                            fEntryValue = oDP.Low(lEntry - 1)     'high intraday on day after entry
                        Else
                            fEntryValue = oDP.High(lEntry - 1)    'low intraday on day after entry
                        End If
                    Case Else
                        System.Diagnostics.Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
                End Select

                ' The entry value above is taken from the real entry bar, so this move must stay
                ' after it. From here on lEntry is the first bar with a valid average, and both
                ' the drawn lines and the ATR read inside GetStop start from it.
                lEntry = lRec
                afStopLevel(lEntry) = GetStop(oDP, lEntry, fEntryValue, afMovingAvg(lEntry), bIsLong)

                For lRec = lEntry To lExit

                    'will plot the length of active segments where the Opening, High, Close, and Low price of the period exceeded the value of the average.
                    If (bIsLong And afHigh(lRec) >= afMovingAvg(lRec) _
                          Or Not bIsLong And afLow(lRec) <= afMovingAvg(lRec) _
                          Or mbActive) _
                        And lTrade < 0 Then lTrade = lRec  'set to the first bar the threshold is reached

                    'when the threshold has not been reached extend the stop from the entry to the first record the stop price is activated. 
                    If lTrade >= 0 Then
                        afStopLevel(lRec) = GetStop(oDP, lEntry, fEntryValue, afMovingAvg(lRec), bIsLong)
                    Else
                        ' Before activation the drawn stop stays flat at the level of the first
                        ' bar. From activation on it follows the average.
                        afStopLevel(lRec) = GetStop(oDP, lEntry, fEntryValue, afMovingAvg(lEntry), bIsLong)
                    End If
                Next

                If lTrade < 0 Then lTrade = lExit   'set to exit if threshold was never reached
                ' Line index 1 marks the span before activation for both the average and the stop.
                ' After activation the average uses index 0 and the stop uses index 2.
                PlotPolyLine(lEntry, lTrade, afMovingAvg, 1, aafPlotX, aafPlotY, anPlotColor, anPlotStyle, nPlotLines)       'plot the moving avg line during the entry - activation period
                PlotPolyLine(lTrade, lExit, afMovingAvg, 0, aafPlotX, aafPlotY, anPlotColor, anPlotStyle, nPlotLines)        'plot the moving avg line during the passive - exit period
                PlotPolyLine(lEntry, lTrade, afStopLevel, 1, aafPlotX, aafPlotY, anPlotColor, anPlotStyle, nPlotLines)    'plot the stop  line during the entry - activation period
                PlotPolyLine(lTrade, lExit, afStopLevel, 2, aafPlotX, aafPlotY, anPlotColor, anPlotStyle, nPlotLines)     'plot the stop  line during the passive - exit period

            End If

            bNext = oSignals.GetNextTrade(lIncEntry, lEntry, lExit, lIncEntry, lPos, fEntryValue, bIsLong)
        Loop

        PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, aafPlotX, aafPlotY, anPlotColor, anPlotStyle, nPlotLines, manLineColor, manLineStyle, manLineWidth)

    End Sub


    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            ' Only the Cushion, which CalculateParam rewrites, is reported as adjustable.
            If nParamIndex = 2 Then
                Return True
            Else
                Return False
            End If
        End Get

    End Property

End Class

''' <summary>
''' Exits exactly Periods bars after entry. It draws nothing on the chart.
''' </summary>
Public Class CStops_NBar
    Inherits CStopBase

    Public Sub New()

        Dim sExplanation As String
        Dim sParamName() As String
        Dim anParamType() As enuParamType
        Dim afDefault() As Single, afStep1() As Single, afStep2() As Single
        Dim afMin() As Single, abOptim() As Boolean
        Dim afStep1Display() As Single, afStep2Display() As Single

        '----------------------

        sExplanation = modLocalize.TL("Signals an exit after a trade has reached the number of periods specified.")

        '+++++++++++++++++++++++++++++++
        ReDim sParamName(0)     'this sets the maximum number of parameters that can be used in the stop.
        sParamName(0) = "Periods"

        ReDim anParamType(0)
        anParamType(0) = enuParamType.enuInteger

        ReDim afDefault(0)
        afDefault(0) = 5

        '+++++++++++++++++++++++++++++++
        '   First we optimize with large gaps

        ReDim afStep1(0)
        afStep1(0) = 2


        ReDim afMin(0)
        afMin(0) = 14


        ReDim afStep2(0)     'this line sets the array size to the maximum number of parameters in this stop.
        afStep2(0) = 3      'min increment for this value


        ReDim afStep1Display(0)
        afStep1Display(0) = 2

        ReDim afStep2Display(0)
        afStep2Display(0) = 14

        ReDim abOptim(0)     'this line sets the array size to the maximum number of parameters in this stop.
        abOptim(0) = True

        InitializeStop(False, True, enuPriceUnit.enuATR, False, False, False, INorriVo.enuEntryCalcOptions.enuEntryToEntryPrice, False)
        InitializeDescription("N-Bar", "N-Bar", sExplanation, "NB")
        InitializeDisplaySettings(0, Nothing, Nothing, Nothing, Nothing, gofrmPictures.picMovingAvg.Image)
        InitializeParameters(1, sParamName, anParamType, afDefault)
        InitializeParameterDisplaySettings(afStep1Display, afStep2Display, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afStep1, afMin, afStep2, abOptim)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            ' %1 is replaced by the Periods value.
            Return modLocalize.TL("N-Bar stop with an exit firing after %1 period(s).", mafParamValue(0))
        End Get
    End Property

    ''' <summary>
    ''' Sets the exit to lEntryRec + Periods when that is not later than the current exit bar;
    ''' otherwise tExitInfo is left untouched. Example: entry 40, Periods 5: nExitBar 50 becomes 45,
    ''' while nExitBar 43 stays. Periods 0 exits on the entry bar.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        Dim lRec As Integer
        '----------------

        If mafParamValue(0) < 0 Then Exit Sub 'period is initialized to -1, automatic condition.
        ' After this check lEntryRec + Periods lies within the scan range, so the loop below
        ' always sets the exit.
        If mafParamValue(0) > tExitInfo.nExitBar - lEntryRec Then Exit Sub 'The Entrybar + NBar exit Bar exceeds the barcount, will never get exited.

        tExitInfo.bActive = True    'this stop does not ratchet
        For lRec = lEntryRec To tExitInfo.nExitBar
            If lRec >= lEntryRec + mafParamValue(0) Then  'we have confirmed an inactive period.
                tExitInfo.nExitBar = lEntryRec + CInt(mafParamValue(0)) 'exit at the beginning of the next day
                tExitInfo.nSigExit = enuStops.enuNBarStop
                Exit For
            End If
        Next

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

    End Sub


    ''' <summary>
    ''' Every parameter is treated as an integer here and must be a whole number from 0 to
    ''' Int32.MaxValue.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        '-----------------------------------------
        '   reminder: any stop that can return true from ParamAdjustable, you must validate that it's properties are valid here.  
        '   later is a good explanation of what each minimum parameter should be.
        '   balance this parameter to make the results robust over the parameter selection, 
        '   and selection sample to the holdout sample while maximizing system performance.
        '------------------------------------------
        Dim lPos As Integer
        Dim bResult As Boolean

        bResult = True

        For lPos = 0 To mafParamValue.Length - 1
            If mafParamValue(lPos) < 0 _
                Or mafParamValue(lPos) > Int32.MaxValue _
                Or Math.Abs(mafParamValue(lPos) - CInt(mafParamValue(lPos))) > 0 Then
                bResult = False
            End If
        Next

        If bResult = False Then
            sErrorDescription = modLocalize.TL("Invalid Parameter")
        End If

        Return bResult

    End Function

End Class
