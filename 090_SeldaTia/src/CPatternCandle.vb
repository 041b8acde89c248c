' Detects candlestick patterns on price bars and draws each one as a rectangle. Both search
' methods start the same way: they ask the data provider for a point-and-figure reversal
' calculation built from the box size and reversal-box parameters, then convert its columns into
' per-bar data. They then walk the bars from index 5 on, compute candle measurements for each bar,
' and hand them to the one- to five-bar bullish and bearish detectors, which share the same result
' arrays. FindPatterns returns result records for a range of records, and FindAllPatterns returns
' pattern data for the whole series, which PlotAllPatterns draws. Bullish patterns are drawn with
' display slot 1 and all others with slot 0.
Imports CallaRo

Public Class CPatternCandle
        Inherits CPatternBase

    Sub New()

        ' Two parameters feed the point-and-figure calculation in both search methods: box size
        ' (numeric, default 0.2, step 0.01) and reversal boxes (integer, default 3, step 1), both
        ' with range 100. Their order matters because the search methods read them as
        ' mafParamValue(0) and mafParamValue(1).
        Dim LNames(1) As String
        LNames(0) = "Box size" : LNames(1) = "Reversal boxes"
        Dim LTypes(1) As enuParamType
        LTypes(0) = enuParamType.Numeric : LTypes(1) = enuParamType.Integer
        Dim LDefaults(1) As Single
        LDefaults(0) = 0.2 : LDefaults(1) = 3
        Dim LSteps(1) As Single
        LSteps(0) = 0.01 : LSteps(1) = 1
        Dim LRanges(1) As Single
        LRanges(0) = 100 : LRanges(1) = 100
        InitializeParameters(2, LNames, LTypes, LDefaults)
        InitializeParameterDisplaySettings(LSteps, LRanges)

        ' Slot 0 is Shorts in red and slot 1 is Longs in lime green. The plot methods use slot 1
        ' for bullish patterns and slot 0 for everything else, so swapping these entries swaps the
        ' chart colors.
        Dim LDisplayNames(1) As String
        LDisplayNames(0) = "Shorts" : LDisplayNames(1) = "Longs"
        Dim LColors(1) As System.Drawing.Color
        LColors(0) = System.Drawing.Color.Red : LColors(1) = System.Drawing.Color.LimeGreen
        ' LStyles is never filled, so both entries keep the default enuLineStyle value.
        Dim LStyles(1) As enuLineStyle

        Dim LLineWidths() As Short = {1, 1}
        InitializeDisplaySettings(2, LDisplayNames, LColors, LStyles, LLineWidths)

        InitializeDescription(0, "Candles", "CAN", "Candlestick patterns were first used by the Japanese to illustrate changes in supply and demand.  These patterns are made up of one to five bars of data and indicate a shift in market psychology.")

        ' Four measurement names are registered here, while CalculateSystemMeasurements in this
        ' class returns Nothing.
        Dim LSNames() As String = {"Type", "Shape", "Size", "Bar Increment"}
        InitializeSystemMeasurements(LSNames.Length(), LSNames)

        ' The five durations and five required percent changes are passed in matching order; for
        ' example, the third entries are 6 and 2.
        Dim Duration() As Integer = {1, 3, 6, 8, 10} 'filter duration
        Dim PctChangeRequired() As Single = {0, 1, 2, 4, 5} 'filter strength
        InitializeDefaultStrengthSettings(Duration, PctChangeRequired)
    End Sub

    ''' <summary>
    ''' Accepts the parameters only when box size and reversal boxes are both above zero. On failure
    ''' it sets sErrorDescription and returns False, and on success it leaves sErrorDescription
    ''' unchanged. A reversal value of 0.4 passes this test even though the search methods round it
    ''' with CInt to 0.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) > 0 And mafParamValue(1) > 0 Then
            ValidParameters = True
        Else
            sErrorDescription = "Not all parameters are set!"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Default indexed property; the lookup by key is handed entirely to
    ''' modPatternUtils.GetDescription.
    ''' </summary>
    Default Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            PatternDescription = modPatternUtils.GetDescription(sKey)
        End Get
    End Property

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        PatternDescriptionFromCode = "Dummy Description"
    End Function

    ''' <summary>
    ''' Exposes the single code "All". Because GetPatternCodeFromKey returns its key unchanged, a
    ''' key and its code are the same string.
    ''' </summary>
    Public Overrides Function GetAllPatternCodes() As String()
        Return {"All"}
    End Function

    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        GetPatternCodeFromKey = sKey
    End Function

    ''' <summary>
    ''' Scans bars from the larger of nStartRec and 5 up to nEndRec and returns the
    ''' TypePatternResult array filled by the detectors. It returns Nothing when oDP is missing,
    ''' when the point-and-figure calculation yields no boxes and no columns, or when NumRec is 0.
    ''' </summary>
    Public Overrides Function FindPatterns(ByVal oDP As SolnoRex, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atPrevResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()

        Dim atPattern() As TypePatternData
        Dim atResult() As TypePatternResult = Nothing
        Dim nResultCount As Integer
        Dim aDir() As enuDirection
        Dim anX1() As Integer
        Dim anX2() As Integer

        ' Argument block for the point-and-figure reversal calculation: a fixed 2.0, then box
        ' size, then reversal boxes rounded with CInt (banker's rounding, so 2.5 becomes 2 and 3.5
        ' becomes 4), then mnNumBarsToRun.
        Dim LParameters(3) As Single
        LParameters(0) = 2.0
        LParameters(1) = mafParamValue(0)
        LParameters(2) = CInt(mafParamValue(1))
        LParameters(3) = mnNumBarsToRun

        Dim oCalculations As CCalculationsBase
        ' Checked before the cast to COTDPBase, which is the first place the provider is used.
        If oDP Is Nothing Then Exit Function
        oCalculations = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.dpcPnFReversal, enuTerm.Intermediate, LParameters)
        Dim aoPnFColumns() As CPNFColumn
        Dim aoAllPnFBoxes() As CPNFBox
        Dim nNumBoxes As Integer
        Dim nNumPnFColumns As Integer
        Dim afPnFLogic()() As Single
        ' PointAndFigureData returns the columns, all boxes, their counts and afPnFLogic through
        ' its arguments.
        oCalculations.PointAndFigureData(aoPnFColumns, nNumBoxes, aoAllPnFBoxes, nNumPnFColumns, afPnFLogic)
        ' The search stops only when both counts are zero; if just one of them is zero, it goes
        ' on.
        If nNumBoxes = 0 And nNumPnFColumns = 0 Then Exit Function
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Function
        ' Converts the point-and-figure columns into per-bar direction data for records 0 through
        ' nEndRec. The resulting aDir is passed to every detector below.
        PnFToBar(aDir, anX1, anX2, aoPnFColumns, aoAllPnFBoxes, 0, nEndRec)


        ' The start is held at 5 or higher because the next test reads ArrTBO five records back;
        ' with nStartRec = 2, the loop begins at 5.
        Dim lStart As Integer = Math.Max(nStartRec, 5)
        For lPeriodCounter As Integer = lStart To nEndRec
            ' A bar is skipped when ArrTBO grows by more than 5 over five bars. For example, 14 at
            ' bar 5 and 20 at bar 10 differ by 6, so bar 10 is skipped, while a difference of
            ' exactly 5 is kept.
            If DirectCast(oDP, COTDPBase).ArrTBO(lPeriodCounter) - DirectCast(oDP, COTDPBase).ArrTBO(lPeriodCounter - 5) > 5 Then
                Continue For
            End If


            Dim sngBody As Single
            Dim sngDayRng As Single
            Dim sngBdyPct As Single
            Dim sngROSB As Single
            Dim sngRUSB As Single
            Dim sngROFB As Single
            Dim sngMidPt As Single
            Dim sngBodyMidPt As Single
            Dim sngBdyOpnPct As Single
            Dim sngBdyClsePct As Single
            Dim sng1stPrvBody As Single

            ' Computes the eleven measurements for bar lPeriodCounter from the open, close, high
            ' and low arrays and returns them through its arguments. The detectors below then take
            ' different subsets of these values.
            CandleMeasurements(oDP.ArrOpen(), oDP.ArrClose(), oDP.ArrHigh(), oDP.ArrLow(), sngBody, sngDayRng, sngBdyPct, sngROFB, sngROSB, sngBodyMidPt, sngMidPt, sngRUSB, sngBdyClsePct, sngBdyOpnPct, sng1stPrvBody, lPeriodCounter)

            ' Every detector receives the same atPattern, atResult and nResultCount, so findings
            ' from all detectors and all bars collect in one shared set of arrays.
            OneBarBullishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, msName, NumMeasurements, atPattern, atResult, nResultCount, CPRM3)

            OneBarBearishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, msName, NumMeasurements, atPattern, atResult, nResultCount, CPRM3)

            ' From the two-bar detectors on, enuCandleType.All is passed so that every candle type
            ' of that size is tested; the five-bar bearish detector takes no type argument.
            TwoBarBullishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngBdyOpnPct, sngMidPt, msName, NumMeasurements, enuCandleType.All, atPattern, atResult, nResultCount, CPRM3)

            TwoBarBearishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngBdyOpnPct, sngMidPt, msName, NumMeasurements, enuCandleType.All, atPattern, atResult, nResultCount, CPRM3)

            ThreeBarBullishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngMidPt, sngBdyPct, sngRUSB, msName, NumMeasurements, enuCandleType.All, atPattern, atResult, nResultCount, CPRM3)

            ThreeBarBearishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngBdyOpnPct, sngBdyPct, sng1stPrvBody, msName, NumMeasurements, enuCandleType.All, atPattern, atResult, nResultCount, CPRM3)

            FiveBarBullishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngDayRng, sngBdyPct, sngROFB, sngROSB, msName, NumMeasurements, enuCandleType.All, atPattern, atResult, nResultCount, CPRM3)

            FiveBarBearishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngDayRng, sngBdyPct, sngROFB, sngROSB, msName, NumMeasurements, atPattern, atResult, nResultCount, CPRM3)
        Next

        ' Only the result records are returned here; FindAllPatterns returns the atPattern array
        ' from the same detector calls instead.
        Return atResult
    End Function


    ''' <summary>
    ''' Runs the same pipeline over the whole series: the per-bar conversion covers 0 to NumRec - 1
    ''' and the scan covers 5 to NumRec - 1. It returns the TypePatternData array that
    ''' PlotAllPatterns draws.
    ''' </summary>
    Public Overrides Function FindAllPatterns(ByVal oDP As SolnoRex, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()

        Dim atPattern() As TypePatternData = Nothing
        Dim atResult() As TypePatternResult = Nothing
        Dim nResultCount As Integer
        Dim aDir() As enuDirection
        Dim anX1() As Integer
        Dim anX2() As Integer
        Dim LParameters(3) As Single
        LParameters(0) = 2.0
        LParameters(1) = mafParamValue(0)
        LParameters(2) = CInt(mafParamValue(1))
        LParameters(3) = mnNumBarsToRun

        Dim oCalculations As CCalculationsBase
        oCalculations = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.dpcPnFReversal, enuTerm.Intermediate, LParameters)
        Dim aoPnFColumns() As CPNFColumn
        Dim aoAllPnFBoxes() As CPNFBox
        Dim nNumBoxes As Integer
        Dim nNumPnFColumns As Integer
        Dim afPnFLogic()() As Single
        oCalculations.PointAndFigureData(aoPnFColumns, nNumBoxes, aoAllPnFBoxes, nNumPnFColumns, afPnFLogic)
        If nNumBoxes = 0 And nNumPnFColumns = 0 Then Exit Function
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Function
        PnFToBar(aDir, anX1, anX2, aoPnFColumns, aoAllPnFBoxes, 0, oDP.NumRec - 1)

        ' There is no start argument here, so the scan always begins at 5; a series with five or
        ' fewer records makes no pass at all.
        For lPeriodCounter As Integer = 5 To oDP.NumRec - 1
            If DirectCast(oDP, COTDPBase).ArrTBO(lPeriodCounter) - DirectCast(oDP, COTDPBase).ArrTBO(lPeriodCounter - 5) > 5 Then
                Continue For
            End If

            Dim sngBody As Single
            Dim sngDayRng As Single
            Dim sngBdyPct As Single
            Dim sngROSB As Single
            Dim sngRUSB As Single
            Dim sngROFB As Single
            Dim sngMidPt As Single
            Dim sngBodyMidPt As Single
            Dim sngBdyOpnPct As Single
            Dim sngBdyClsePct As Single
            Dim sng1stPrvBody As Single

            CandleMeasurements(oDP.ArrOpen(), oDP.ArrClose(), oDP.ArrHigh(), oDP.ArrLow(), sngBody, sngDayRng, sngBdyPct, sngROFB, sngROSB, sngBodyMidPt, sngMidPt, sngRUSB, sngBdyClsePct, sngBdyOpnPct, sng1stPrvBody, lPeriodCounter)

            OneBarBullishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, msName, NumMeasurements, atPattern, atResult, nResultCount, CPRM3)

            OneBarBearishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, msName, NumMeasurements, atPattern, atResult, nResultCount, CPRM3)

            TwoBarBullishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngBdyOpnPct, sngMidPt, msName, NumMeasurements, enuCandleType.All, atPattern, atResult, nResultCount, CPRM3)

            TwoBarBearishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngBdyOpnPct, sngMidPt, msName, NumMeasurements, enuCandleType.All, atPattern, atResult, nResultCount, CPRM3)

            ThreeBarBullishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngMidPt, sngBdyPct, sngRUSB, msName, NumMeasurements, enuCandleType.All, atPattern, atResult, nResultCount, CPRM3)

            ThreeBarBearishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngBdyOpnPct, sngBdyPct, sng1stPrvBody, msName, NumMeasurements, enuCandleType.All, atPattern, atResult, nResultCount, CPRM3)

            FiveBarBullishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngDayRng, sngBdyPct, sngROFB, sngROSB, msName, NumMeasurements, enuCandleType.All, atPattern, atResult, nResultCount, CPRM3)

            FiveBarBearishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngDayRng, sngBdyPct, sngROFB, sngROSB, msName, NumMeasurements, atPattern, atResult, nResultCount, CPRM3)
        Next

        ' atPattern starts as Nothing, and PlotAllPatterns checks for both Nothing and an empty
        ' array.
        Return atPattern


    End Function

    ''' <summary>
    ''' Draws one rectangle per pattern found by FindAllPatterns. Each rectangle spans the pattern's
    ''' start to end record and reaches from the low to the high that GetExtremes reports for those
    ''' records.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(ByVal oDP As SolnoRex, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub
        Dim atPattern() As TypePatternData = FindAllPatterns(oDP, oIndicatorLib)
        If atPattern Is Nothing OrElse atPattern.Length = 0 Then Exit Sub

        Dim i As Integer
        Dim nCat As Integer
        Dim sngHigh As Single
        Dim sngLow As Single
        Dim nX1 As Integer
        Dim nX2 As Integer
        For i = 0 To atPattern.Length - 1
            With atPattern(i)
                ' Bullish maps to slot 1 (Longs, lime green); bearish or any other direction maps
                ' to slot 0 (Shorts, red).
                nCat = IIf(.nDirection = CPatternBase.enuSignalSign.Bullish, 1, 0)
                GetExtremes(oDP, .nStartRec, .nEndRec, sngHigh, sngLow, nX1, nX2)
                oPlot.PlotPriceEngulfRect(.nStartRec, .nEndRec, sngLow, sngHigh, manLineColor(nCat), manLineStyle(nCat), manLineWidth(nCat))
            End With
        Next
    End Sub

    ''' <summary>
    ''' Draws a single rectangle over the nStartRec to nEndRec span given by the caller. Only
    ''' tResult.nDirection is read from the result, and only to choose the display slot.
    ''' </summary>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As SolnoRex, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

        Dim nCat As Integer
        Dim sngHigh As Single
        Dim sngLow As Single
        Dim nX1 As Integer
        Dim nX2 As Integer


        nCat = IIf(tResult.nDirection = CPatternBase.enuSignalSign.Bullish, 1, 0)
        GetExtremes(oDP, nStartRec, nEndRec, sngHigh, sngLow, nX1, nX2)
        oPlot.PlotPriceEngulfRect(nStartRec, nEndRec, sngLow, sngHigh, manLineColor(nCat), manLineStyle(nCat), manLineWidth(nCat))
    End Sub

    ''' <summary>
    ''' Returns False for every index, so neither box size nor reversal boxes is offered for
    ''' editing.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for any range and index.
    ''' </summary>
    Public Overrides Function CalculateSystemMeasurements(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As SolnoRex, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
        Return Nothing
    End Function
End Class
