Option Explicit On
#Region "Imports"
Imports System.Math
Imports CallaRo
#End Region

''' <summary>
''' Stop held at one countback line level taken at the entry bar. The level does not move while the
''' position is open.
''' </summary>
<Serializable()>
Public Class CGuppyFixedCBLStop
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

        ' One plotted line, so the name, colour, style and width arrays each hold one entry to
        ' match the count of 1 given to InitializeDisplaySettings.
        lsaLineNames = {"Active Stop Level"}
        laColorCodes = {Drawing.Color.Red}
        lanLineWidth = {1}

        ReDim lsaParamNames(0)
        ReDim ladParamTypes(0)
        ReDim lafDefaultOpPrec(0)
        ReDim lafDefaultOpStart(0)
        ReDim lafDefaultOpStop(0)
        ReDim lafDefaultOpStep(0)

        ' The single parameter Count is the countback depth given to CalculateCountback. It
        ' defaults to 3 and is shown and optimized from 1 to 4 in steps of 1.
        lsaParamNames(0) = "Count"
        ladParamTypes(0) = enuParamType.Integer
        lafDefaultOpPrec(0) = 3
        lafDefaultOpStart(0) = 1
        lafDefaultOpStop(0) = 4
        lafDefaultOpStep(0) = 1
        laafOpFixed(0) = 4

        InitializeStop(False, True, enuPriceUnit.CurrencyPrice, -1, True, True, False, INorriVo.enuEntryCalcOptions.UseEntryPrice, False)
        InitializeDescription("Guppy Fixed CBL Stop", "G-FCBL", psCOMMENTS)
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
        ' Sized to all bars so laCBExit can be indexed by record number, though only the entry bar
        ' is filled below.
        Dim laCBExit(oDP.NumRec - 1) As Single

        ' An entry at or beyond the end of the data leaves tExitInfo untouched, nExitBar included.
        If lEntryRec >= oDP.NumRec Then Exit Sub

        ' lafHigh/lafLow decide when the stop is violated, while lfHigh/lfLow feed the countback
        ' calculation. The two choices are set independently.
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

        If bLong Then
            ' A count of 1 computes the countback level for the entry bar alone, because that one
            ' value is the stop for the whole trade. Long stops count back over lows.
            CDevPivots.CalculateCountback(lEntryRec, 1, lfLow, ParameterValue(0), False, laCBExit)

            tExitInfo.fCurrentLossLevel = RoundLevel(laCBExit(lEntryRec), oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
            tExitInfo.bActive = True

            ' The entry bar itself is never tested. The scan runs from the next bar up to the
            ' incoming nExitBar, and nExitBar keeps that value when no bar breaches.
            For lnRec = lEntryRec + 1 To tExitInfo.nExitBar
                ' A touch counts: a low equal to the level exits.
                If lafLow(lnRec) <= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = lnRec
                    tExitInfo.nSigExit = enuStops.ss_Guppy_CBL
                    GoTo LongExit
                End If
            Next lnRec
        Else
            ' Short stops count back over highs, and a high at or above the level exits.
            CDevPivots.CalculateCountback(lEntryRec, 1, lfHigh, ParameterValue(0), True, laCBExit)

            tExitInfo.fCurrentLossLevel = RoundLevel(laCBExit(lEntryRec), oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
            tExitInfo.bActive = True

            For lnRec = lEntryRec + 1 To tExitInfo.nExitBar
                If lafHigh(lnRec) >= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = lnRec
                    tExitInfo.nSigExit = enuStops.ss_Guppy_CBL
                    GoTo ShortExit
                End If
            Next lnRec
        End If

        Return

LongExit:
        Return

ShortExit:
        Return

    End Sub

    ''' <summary>
    ''' Initialize the starting value of the CBLevel
    ''' </summary>
    Private Sub InitCBL(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal bLong As Boolean, ByRef afCBLevel() As Single)
        Dim n As Integer = ParameterValue(0)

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

        Dim lfLevel As Single        ' The level returned with the trade
        Dim lfStopLevel As Single    ' The current test stop level
        Dim lbLong As Boolean        ' The current position is long
        Dim lbContinue As Boolean

        Dim laCBLExit() As Single
        Dim laCBLEntry() As Single

        Dim lfHigh() As Single      '(Optional bCloseThruStop) & (Optional bUseClosePrice)
        Dim lfLow() As Single       '(Optional bCloseThruStop) & (Optional bUseClosePrice)

        ReDim laCBLEntry(oDP.NumRec - 1)
        ReDim laCBLExit(oDP.NumRec - 1)

        ' With NumRec of 0 the ReDims above give empty arrays, and this returns before any of them
        ' is read.
        If oDP.NumRec <= 0 Then Exit Sub

        If mbUseClosePrice Then
            lfHigh = oDP.ArrClose()
            lfLow = oDP.ArrClose()
        Else
            lfHigh = oDP.ArrHigh()
            lfLow = oDP.ArrLow()
        End If

        ' Both directions are computed once over every bar, so each trade only looks up its entry
        ' bar. laCBLExit comes from highs (short stops) and laCBLEntry from lows (long stops).
        CDevPivots.CalculateCountback(0, oDP.NumRec, lfHigh, ParameterValue(0), True, laCBLExit)
        CDevPivots.CalculateCountback(0, oDP.NumRec, lfLow, ParameterValue(0), False, laCBLEntry)

        ' Preload the first trade
        lbContinue = oSignals.GetNextTrade(0, nStartEntryRec, nCurExitRec, nEndEntryRec, nRec, lfLevel, lbLong)

        Do While lbContinue
            If lbLong Then
                lfStopLevel = RoundLevel(laCBLEntry(nStartEntryRec), oDP.TickSize)
            Else
                lfStopLevel = RoundLevel(laCBLExit(nStartEntryRec), oDP.TickSize)
            End If
            ' One horizontal line per trade, from its entry bar to its exit bar at the fixed
            ' level.
            oPlot.PlotPriceLine(nStartEntryRec, lfStopLevel, nCurExitRec, lfStopLevel, manLineColor(0), manLineStyle(0), manLineWidth(0))

            ' The search for the next trade continues from where the previous trade ended.
            lbContinue = oSignals.GetNextTrade(nEndEntryRec, nStartEntryRec, nCurExitRec, nEndEntryRec, nRec, lfLevel, lbLong)
        Loop

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "Guppy Fixed CBL Stop"
        End Get
    End Property

End Class
