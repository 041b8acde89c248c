' Generates long and short entry signals from price data and registers the system's description,
' display settings and empty parameter settings with the host framework. The constructor does all
' of the registration. CreateSignals computes 200-bar and 5-bar close averages and a 14-bar
' Wilder's volatility, seeds the pivot state, then walks the records past the 200-bar warmup. On
' each record the pivot state is updated, and when a new signal is flagged the reference low and
' high levels are refreshed. A signal is added when the close breaks a level by three volatility
' units, sits between the two averages, and the last four bars step steadily in that direction.
Imports System.Drawing
Imports CallaRo

Public Class CNSP41System
    Inherits CallaRo.CSystemBase

#Region "Specific data for system - constants"

    'NOTE: THIS SYSTEM SHOULD NOT HAVE ANY SYSTEM-SPECIFIC INPUTS EACH INPUT IS A PARAMETER IF NEEDED    
#End Region

#Region "Specific to the system: members and methods"

    'Implement your private indicators and functions here
    'CAREFUL!
    '   -If you INSIST on naming functions/sub like the ones in indicators
    '    prepend a system-specific prefix (ex 'gap_')
    '       -Do not copy public interfaces exactly like 'indgap' 
    '        or you will have problems further along and upon calls

#End Region

#Region "Sub New"
    ''' <summary>
    ''' Registration follows the framework's MANDATORY markers in order: proprietary flag, system
    ''' class, description, then display, parameter, parameter-display and optimization settings.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'MANDATORY: Make system Proprietary
        MakeProperietary()

        'MANDATORY: Set OT explorer IDs and Product Information 
        InitializeSystem(enuSystemClass.Technical)

        'MANDATORY : Set Name and Description
        Const SYSTEM_DESCRIPTION = "Contoso Proprietary"
        Const SYSTEM_NAME = "Contoso Proprietary - 41"
        Const SYSTEM_LABEL = "NSP-41"
        Const SYSTEM_ABBREVIATION = "NSP-41"

        ' 230 is the same ID that CSystemsLib.LibraryID returns, which ties this system to its
        ' library group.
        Call InitializeDescription(230, SYSTEM_NAME, SYSTEM_LABEL, SYSTEM_ABBREVIATION)

        'INDICATOR SYSTEM ONLY: Set Graph settings
        Const NUM_GRAPHS = 1
        ' There is one graph, and each single-element array holds that graph's title, color, line
        ' style (left at the enum default) and width of 3.
        Dim asIndicator(0) As String
        Dim asGraphColor(0) As Color
        Dim anLineStyle(0) As enuLineStyle
        Dim anLineWidth() As Short = {3}
        asIndicator(0) = "Indicator" 'Title or indicator name
        asGraphColor(0) = Color.Blue

        'General Use
        InitializeDisplaySettings(NUM_GRAPHS, asIndicator, asGraphColor, anLineStyle, anLineWidth)

        'Parameters (none in this example)
        Dim afDefaultVal(-1) As Single
        ' Dim x(-1) creates zero-length arrays, so with a count of 0 no parameters, display scales
        ' or optimization ranges are registered.
        Dim asParam(-1) As String
        Dim anParamType(-1) As enuParamType
        InitializeParameters(0, asParam, anParamType, afDefaultVal)

        Dim afStep(-1) As Single
        Dim afMin(-1) As Single
        Dim afMax(-1) As Single
        Dim abEnabled(-1) As Boolean

        Dim afGrayScale(-1) As Single
        Dim afDisplayStep(-1) As Single
        Dim abColorScale(-1) As Boolean
        Call InitializeParameterDisplaySettings(afGrayScale, afDisplayStep, abColorScale)

        Call InitializeOptimization(afStep, afMin, afMax, abEnabled)

    End Sub
#End Region

#Region "Overrides"
    ''' <summary>
    ''' With no parameters there is nothing to check, so validation always succeeds.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True 'Parameters are automatically within (min,max) range
    End Function

    Public Overrides Sub CreatePlot(oDP As CallaRo.CNSDPBase, _
                                    oSignals As CallaRo.CSignalsBase, _
                                    oIndicators As CallaRo.CIndicatorLibBase, _
                                    oPlot As CallaRo.CSystemPlotBase)

    End Sub

    ''' <summary>
    ''' This is a fixed 200 bars, matching the longest moving average, and CreateSignals also uses
    ''' it as the first record it evaluates.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return 200
    End Function

    Public Overrides Sub CreateSignals(nStartRec As Integer, _
                                       nEndRec As Integer, _
                                       oDP As CallaRo.CNSDPBase, _
                                       oSignals As CallaRo.CSignalsBase, _
                                       oIndicators As CallaRo.CIndicatorLibBase)

        Dim lRec As Integer
        Dim afClose(), afHigh(), afLow() As Single
        Dim lOpHighBar, lOpLowBar As Integer
        Dim fOpHighPrice, fOpLowPrice, fOpHighLine As Single
        Dim bNewSignal, bIsEquityType As Boolean
        Dim afWildersVolatility() As Single
        Dim afOverBoughtLines(), afOverBoughtPrice() As Single
        Dim aanPointerOverBought(), aanLineOverangleOverBought() As Integer
        Dim afClosingSimpleMovingAverage(), afSimpleMovingAverage() As Single
        'parameters: Currently not using any 
        'input parameters are stored in inherited property mafParamValue()

        Const lEffectivePeakCount = 1
        ' The pivot arrays hold nMaxRecNumber + 1 = 2 slots, and slot 0 is read as the latest
        ' level after a new signal.
        Const nMaxRecNumber = 0

        ReDim afWildersVolatility(oDP.NumRec - 1)
        ReDim afOverBoughtLines(nMaxRecNumber + 1)
        ReDim afOverBoughtPrice(nMaxRecNumber + 1)
        ReDim aanPointerOverBought(nMaxRecNumber + 1)
        ReDim aanLineOverangleOverBought(nMaxRecNumber + 1)

        ReDim afClosingSimpleMovingAverage(oDP.NumRec - 1)
        ReDim afSimpleMovingAverage(oDP.NumRec - 1)

        Dim lMinVolDays = WarmupPeriod(mafParamValue)

        ' An empty or reversed record range produces no signals.
        If nEndRec < nStartRec Then Exit Sub

        'Get Raw Data
        bIsEquityType = (oDP.SymbolType = enuSymbolType.Stock)
        afClose = oDP.ArrClose()
        afHigh = oDP.ArrHigh()
        afLow = oDP.ArrLow()

        'Check
        If oIndicators.indSimpleMovAvg(0, nEndRec + 1, afClose, 200, afClosingSimpleMovingAverage) = False Then Exit Sub
        If oIndicators.indSimpleMovAvg(0, nEndRec + 1, afClose, 5, afSimpleMovingAverage) = False Then Exit Sub
        If oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, 14, afWildersVolatility) = False Then Exit Sub

        'Initialize Pivot
        oIndicators.indInitializeWTPivots(afHigh, afLow, afClose, lOpHighBar,
                                          fOpHighPrice, lOpLowBar, aanPointerOverBought,
                                          afOverBoughtLines, aanLineOverangleOverBought,
                                          afOverBoughtPrice, bNewSignal, nMaxRecNumber,
                                          29)


        'For each record, write the signals
        For lRec = Math.Max(nStartRec, lMinVolDays) To nEndRec

            ' This updates the shared pivot state for the current record. The lRec-3 reads below
            ' stay in range because the loop starts at record 200 or later; for example, nStartRec
            ' 50 starts at 200.
            oIndicators.indWTPivots(afHigh(lRec), afLow(lRec), afClose(lRec), afClose, lRec, lOpHighBar, fOpHighPrice, lOpLowBar, aanPointerOverBought, afOverBoughtLines, aanLineOverangleOverBought, afOverBoughtPrice, lEffectivePeakCount, bNewSignal, afWildersVolatility)
            ' The reference levels stay fixed between new signals, and the flag is cleared so that
            ' only another pivot signal refreshes them.
            If bNewSignal Then
                fOpLowPrice = afOverBoughtPrice(nMaxRecNumber)

                fOpHighLine = afOverBoughtLines(nMaxRecNumber)
                bNewSignal = False
            End If
            ' The short test needs the close to be more than three volatility units below the
            ' reference low (level 100 with volatility 2 means below 94). The close must also be
            ' above the 200-bar average but below the 5-bar average, with highs and lows falling
            ' on each of the last three steps.
            If (afClose(lRec) < fOpLowPrice - 3 * afWildersVolatility(lRec) AndAlso _
                afClose(lRec) > afClosingSimpleMovingAverage(lRec) AndAlso _
                afClose(lRec) < afSimpleMovingAverage(lRec) AndAlso _
                afHigh(lRec - 2) < afHigh(lRec - 3) AndAlso _
                afLow(lRec - 2) < afLow(lRec - 3) AndAlso _
                afHigh(lRec - 1) < afHigh(lRec - 2) AndAlso _
                afLow(lRec - 1) < afLow(lRec - 2) AndAlso _
                afHigh(lRec) < afHigh(lRec - 1)) AndAlso _
                afLow(lRec) < afLow(lRec - 1) Then
                oSignals.AddSignal(enuSignals.S_SHORT, lRec)
            ElseIf (CBool(IIf(bIsEquityType, afClose(lRec) > 10, True)) AndAlso _
                    afClose(lRec) > fOpHighLine + 3 * afWildersVolatility(lRec) AndAlso _
                    afClose(lRec) < afClosingSimpleMovingAverage(lRec) AndAlso _
                    afClose(lRec) > afSimpleMovingAverage(lRec) AndAlso _
                    afHigh(lRec - 2) > afHigh(lRec - 3) AndAlso _
                    afLow(lRec - 2) > afLow(lRec - 3) AndAlso _
                    afHigh(lRec - 1) > afHigh(lRec - 2) AndAlso _
                    afLow(lRec - 1) > afLow(lRec - 2) AndAlso _
                    afHigh(lRec) > afHigh(lRec - 1)) AndAlso _
                    afLow(lRec) > afLow(lRec - 1) Then
                ' The long test mirrors the short one, using the high line, the averages reversed
                ' and rising bars; stocks must also close above 10, while other symbol types skip
                ' that filter.
                oSignals.AddSignal(enuSignals.S_LONG, lRec)
            End If

        Next lRec
        'all done
    End Sub
#End Region
End Class
