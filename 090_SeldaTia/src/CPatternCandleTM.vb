' Finds a five-bar candlestick pattern, the bullish ThreeMethodsBull check plus the five-bar
' bearish check, on a price series and frames each hit on the chart. The constructor registers two
' point-and-figure parameters, two signal styles (index 0 short, index 1 long) and four
' measurement names with the base class. Both finders follow the same path: they build a
' point-and-figure chart from the parameters, turn it into a per-bar direction vector with
' PnFToBar, then for each bar from 5 on compute candle measurements and pass them to the shared
' five-bar helpers, which append to one growing list. The plot methods either call FindAllPatterns
' or take one given result, then draw a rectangle over that pattern's price range.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports CallaRo
Imports VB = Microsoft.VisualBasic

Public Class CPatternCandleTM
    Inherits CallaRo.CPatternBase

    ''' <summary>
    ''' Fills parallel arrays and hands them to the base-class initializers. Each array is indexed
    ''' the same way, so a new parameter or signal has to be added at the same index in every
    ''' related array, and the counts passed below have to change with it.
    ''' </summary>
    Public Sub New()
        Dim asParamName(1) As String
        asParamName(0) = "Box size"
        asParamName(1) = "Reversal boxes"
        ' Only index 1 is set, so the box size at index 0 keeps the enum's default (zero) member
        ' while the reversal count is an integer.
        Dim aenParamType(1) As CallaRo.enuParamType
        aenParamType(1) = CallaRo.enuParamType.Integer
        Dim afDefaultParamValue(1) As Single
        afDefaultParamValue(0) = 0.2
        afDefaultParamValue(1) = 3
        Dim afMinValue(1) As Single
        afMinValue(0) = 0.01
        afMinValue(1) = 1
        Dim afMaxValue(1) As Single
        afMaxValue(0) = 100
        afMaxValue(1) = 100
        Dim asSignalName(1) As String
        asSignalName(0) = "Shorts"
        asSignalName(1) = "Longs"
        Dim anLineColor(1) As Color
        anLineColor(0) = Color.Red
        anLineColor(1) = Color.LimeGreen
        ' Never assigned, so both the short and the long signal draw with the enum's default line
        ' style.
        Dim anLineStyle(1) As CallaRo.enuLineStyle
        Dim anLineWidth(1) As Short
        anLineWidth(0) = 1
        anLineWidth(1) = 1
        Dim asMeasurementName(3) As String
        asMeasurementName(0) = "Type"
        asMeasurementName(1) = "Shape"
        asMeasurementName(2) = "Size"
        asMeasurementName(3) = "Bar Increment"
        ' Five levels paired index by index with the strengths below, for example level 6 maps to
        ' strength 2.0 and level 1 to strength 0.
        Dim anDefaultLevel(4) As Integer
        anDefaultLevel(0) = 1
        anDefaultLevel(1) = 3
        anDefaultLevel(2) = 6
        anDefaultLevel(3) = 8
        anDefaultLevel(4) = 10
        Dim afDefaultLevelStrength(4) As Single
        afDefaultLevelStrength(0) = 0
        afDefaultLevelStrength(1) = 1.0#
        afDefaultLevelStrength(2) = 2.0#
        afDefaultLevelStrength(3) = 4.0#
        afDefaultLevelStrength(4) = 5.0#
        Dim sDesc As String
        sDesc = "Candlestick patterns were first used by the Japanese to illustrate changes in supply and demand.  These patterns are made up of one to five bars of data and indicate a shift in market psychology."
        ' The count 2 must match the two-element arrays above, and "CNTM" is the code this pattern
        ' is registered under.
        Call InitializeParameters(2, asParamName, aenParamType, afDefaultParamValue)
        Call InitializeParameterDisplaySettings(afMinValue, afMaxValue)
        Call InitializeDisplaySettings(2, asSignalName, anLineColor, anLineStyle, anLineWidth)
        Call InitializeDescription(0, "Candles", "CNTM", sDesc)
        ' Four names are registered here, but CalculateSystemMeasurements returns Nothing for
        ' every index.
        Call InitializeSystemMeasurements(asMeasurementName.Length, asMeasurementName)
        Call InitializeDefaultStrengthSettings(anDefaultLevel, afDefaultLevelStrength)
    End Sub

    ''' <summary>
    ''' Returns True only when box size and reversal count are both above zero. Otherwise it fills
    ''' the message and the result stays at the Boolean default False, so a box size of 0 fails even
    ''' though the reversal count is 3.
    ''' </summary>
    Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If (mafParamValue(0) > 0) And (mafParamValue(1) > 0) Then
            ValidParameters = True
        Else
            sErrorDescription = "Not all parameters are set!"
        End If
    End Function

    Default Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            PatternDescription = GetDescription(sKey)
        End Get
    End Property

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        ' only one key code
        PatternDescriptionFromCode = "Dummy Description"
    End Function

    ''' <summary>
    ''' The class exposes a single code, "All", so callers listing codes get a one-element array.
    ''' </summary>
    Overrides Function GetAllPatternCodes() As String()
        ' only one key code
        Dim sAns(0) As String
        sAns(0) = "All"
        GetAllPatternCodes = sAns
    End Function

    ''' <summary>
    ''' Keys and codes are the same string here, so any key is returned unchanged.
    ''' </summary>
    Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        ' dummy method to conform to general pattern class
        GetPatternCodeFromKey = sKey
    End Function

    ''' <summary>
    ''' Scans bars nStartRec..nEndRec and returns the accumulated TypePatternResult list. The result
    ''' stays Nothing when the point-and-figure chart is empty, the data is empty, or no bar
    ''' matches.
    ''' </summary>
    Overrides Function FindPatterns(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicatorLib As CallaRo.CIndicatorLibBase, ByVal atPrevResults() As CallaRo.CPatternBase.TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As CallaRo.CPatternBase.TypePatternResult()
        Dim atPatterns() As CallaRo.CPatternBase.TypePatternData
        Dim atPatternResults() As CallaRo.CPatternBase.TypePatternResult
        Dim nNumResults As Integer
        Dim nIndex As Integer
        Dim anBuySellVec() As CallaRo.enuDirection
        Dim anDayNumberRef() As Integer
        Dim anLineNumberRef() As Integer
        Dim oCalc As CallaRo.CCalculationsBase
        Dim afParams(3) As Single
        Dim aoPnFColumnAr() As CallaRo.CPNFColumn
        Dim oPnFBox() As CallaRo.CPNFBox
        Dim nNumColumns As Integer
        Dim nNumBoxes As Integer
        Dim afDateRangeAr()() As Single
        Dim fOpen As Single
        Dim fClose As Single
        Dim fHigh As Single
        Dim fLow As Single
        Dim fBodyTop As Single
        Dim fBodyBottom As Single
        Dim fBodyMidLine As Single
        Dim fUpperTail As Single
        Dim fLowerTail As Single
        Dim fBodySize As Single
        Dim fSEMA As Single

        ' Parameter block for the point-and-figure calculation: a fixed 2, the box size, the
        ' reversal count rounded by CInt, and the bar count to run. CInt rounds halves to even, so
        ' 2.5 becomes 2 and 3.6 becomes 4.
        afParams(0) = 2
        afParams(1) = mafParamValue(0)
        afParams(2) = CInt(mafParamValue(1))
        afParams(3) = mnNumBarsToRun
        ' DirectCast requires oDP to be a COTDPBase at run time; any other provider type throws
        ' InvalidCastException here.
        oCalc = DirectCast(oDP, CallaRo.COTDPBase).GetDPCalculation(CallaRo.enuDPCalculationType.TypePNF, CallaRo.enuTerm.NAV, afParams)
        ' The columns, boxes and their counts are all returned through ByRef arguments.
        oCalc.PointAndFigureData(aoPnFColumnAr, nNumColumns, oPnFBox, nNumBoxes, afDateRangeAr)

        ' Each exit jumps to the label before atPatternResults is assigned, so the caller gets
        ' Nothing.
        If (nNumColumns = 0) And (nNumBoxes = 0) Then GoTo NoSignalsFound
        If oDP Is Nothing Then GoTo NoSignalsFound
        If oDP.NumRec = 0 Then GoTo NoSignalsFound

        ' The direction vector is built from bar 0, not from nStartRec, so the five-bar look-back
        ' below can read direction values for bars before the scan start.
        Call PnFToBar(anBuySellVec, anDayNumberRef, anLineNumberRef, aoPnFColumnAr, oPnFBox, 0, nEndRec)

        ' The loop starts no lower than 5 because the checks read bar nIndex-5. With nStartRec = 2
        ' the scan begins at 5, and the earliest bar read is bar 0.
        For nIndex = Math.Max(nStartRec, 5) To nEndRec
            ' Tests a bar only when ArrTBO rose by at most 5 across the five-bar window. For
            ' example, ArrTBO(10)=14 and ArrTBO(5)=10 give 4, which passes, while a gap of 6 skips
            ' the bar.
            If (CType(oDP, CallaRo.COTDPBase).ArrTBO(nIndex) - CType(oDP, CallaRo.COTDPBase).ArrTBO(nIndex - 5)) <= 5 Then
                ' Fills the open, close, high, low, body, tail, mid-line, size and fSEMA values
                ' for bar nIndex through ByRef arguments. The helpers below read those values.
                Call CandleMeasurements(oDP.ArrOpen(), oDP.ArrClose(), oDP.ArrHigh(), oDP.ArrLow(), fOpen, fClose, fHigh, fLow, fBodyTop, fBodyBottom, fUpperTail, fBodyMidLine, fLowerTail, fBodySize, fSEMA, nIndex)
                ' The bullish and bearish helpers share atPatterns, atPatternResults and
                ' nNumResults, so at each bar a bullish hit is appended before a bearish one and
                ' the count keeps the two lists in step.
                Call FiveBarBullishPatterns(nIndex, oDP, anBuySellVec, fOpen, fClose, fHigh, fLow, fBodyTop, msName, NumMeasurements, enuCandleType.ThreeMethodsBull, atPatterns, atPatternResults, nNumResults, False)
                Call FiveBarBearishPatterns(nIndex, oDP, anBuySellVec, fOpen, fClose, fHigh, fLow, fBodyTop, msName, NumMeasurements, atPatterns, atPatternResults, nNumResults, False)
            End If
        Next nIndex

NoSignalsFound:
        FindPatterns = atPatternResults
    End Function

    ''' <summary>
    ''' Same pipeline as FindPatterns but over the whole series, bars 5..NumRec-1. It returns the
    ''' TypePatternData list, which carries the start and end bars the plot code reads.
    ''' </summary>
    Overrides Function FindAllPatterns(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicatorLib As CallaRo.CIndicatorLibBase) As CallaRo.CPatternBase.TypePatternData()
        Dim atPatterns() As CallaRo.CPatternBase.TypePatternData
        Dim atPatternResults() As CallaRo.CPatternBase.TypePatternResult
        Dim nNumResults As Integer
        Dim nIndex As Integer
        Dim anBuySellVec() As CallaRo.enuDirection
        Dim anDayNumberRef() As Integer
        Dim anLineNumberRef() As Integer
        Dim oCalc As CallaRo.CCalculationsBase
        Dim afParams(3) As Single
        Dim aoPnFColumnAr() As CallaRo.CPNFColumn
        Dim oPnFBox() As CallaRo.CPNFBox
        Dim nNumColumns As Integer
        Dim nNumBoxes As Integer
        Dim afDateRangeAr()() As Single
        Dim fOpen As Single
        Dim fClose As Single
        Dim fHigh As Single
        Dim fLow As Single
        Dim fBodyTop As Single
        Dim fBodyBottom As Single
        Dim fBodyMidLine As Single
        Dim fUpperTail As Single
        Dim fLowerTail As Single
        Dim fBodySize As Single
        Dim fSEMA As Single

        afParams(0) = 2
        afParams(1) = mafParamValue(0)
        afParams(2) = CInt(mafParamValue(1))
        afParams(3) = mnNumBarsToRun
        oCalc = DirectCast(oDP, CallaRo.COTDPBase).GetDPCalculation(CallaRo.enuDPCalculationType.TypePNF, CallaRo.enuTerm.NAV, afParams)
        oCalc.PointAndFigureData(aoPnFColumnAr, nNumColumns, oPnFBox, nNumBoxes, afDateRangeAr)

        If (nNumColumns = 0) And (nNumBoxes = 0) Then GoTo NoSignalsFound
        If oDP Is Nothing Then GoTo NoSignalsFound
        If oDP.NumRec = 0 Then GoTo NoSignalsFound

        ' The direction vector covers every bar, because the scan below runs to the last record.
        Call PnFToBar(anBuySellVec, anDayNumberRef, anLineNumberRef, aoPnFColumnAr, oPnFBox, 0, oDP.NumRec - 1)

        For nIndex = 5 To oDP.NumRec - 1
            If (CType(oDP, CallaRo.COTDPBase).ArrTBO(nIndex) - CType(oDP, CallaRo.COTDPBase).ArrTBO(nIndex - 5)) <= 5 Then
                Call CandleMeasurements(oDP.ArrOpen(), oDP.ArrClose(), oDP.ArrHigh(), oDP.ArrLow(), fOpen, fClose, fHigh, fLow, fBodyTop, fBodyBottom, fUpperTail, fBodyMidLine, fLowerTail, fBodySize, fSEMA, nIndex)
                Call FiveBarBullishPatterns(nIndex, oDP, anBuySellVec, fOpen, fClose, fHigh, fLow, fBodyTop, msName, NumMeasurements, enuCandleType.ThreeMethodsBull, atPatterns, atPatternResults, nNumResults, False)
                Call FiveBarBearishPatterns(nIndex, oDP, anBuySellVec, fOpen, fClose, fHigh, fLow, fBodyTop, msName, NumMeasurements, atPatterns, atPatternResults, nNumResults, False)
            End If
        Next nIndex

NoSignalsFound:
        FindAllPatterns = atPatterns
    End Function

    ''' <summary>
    ''' Recomputes every pattern over the full series on each call and draws one rectangle per
    ''' pattern. It exits quietly if there is no data or no pattern.
    ''' </summary>
    Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        '   Input Variables:
        '       oPlot               - Where to draw

        If oDP Is Nothing Then Exit Sub
        If oDP.NumRec = 0 Then Exit Sub

        Dim atPatterns() As CPatternBase.TypePatternData
        Dim n As Integer
        Dim nSignalArrIndex As Integer

        atPatterns = FindAllPatterns(oDP, oIndicatorLib)
        If atPatterns Is Nothing Then Exit Sub
        If atPatterns.Length = 0 Then Exit Sub

        For n = 0 To atPatterns.Length - 1
            With atPatterns(n)
                ' Long maps to index 1 (green), and every other direction maps to 0 (red), which
                ' picks the matching color, style and width set in the constructor.
                nSignalArrIndex = VB.IIf(.nDirection = CallaRo.CPatternBase.enuSignalSign.Long, 1, 0)
                Dim fHigh As Single, fLow As Single
                Dim nRetStartRec As Integer, nRetEndRec As Integer
                ' Returns the highest high and lowest low over the pattern's bars. These become
                ' the rectangle's top and bottom so it encloses the whole pattern.
                Call GetExtremes(oDP, .nStartRec, .nEndRec, fHigh, fLow, nRetStartRec, nRetEndRec)
                Call oPlot.PlotPriceEngulfRect(.nStartRec, .nEndRec, fLow, fHigh, manLineColor(nSignalArrIndex), manLineStyle(nSignalArrIndex), manLineWidth(nSignalArrIndex))
            End With
        Next n
    End Sub

    ''' <summary>
    ''' Draws one result, but the bar span comes from the nStartRec and nEndRec arguments rather
    ''' than from tResult. Only the direction is read from tResult.
    ''' </summary>
    Overrides Sub PlotSpecificPattern(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicatorLib As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal tResult As CallaRo.CPatternBase.TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        '   Input Variables:
        '       oPlot               - Where to draw

        If oDP Is Nothing Then Exit Sub
        If oDP.NumRec = 0 Then Exit Sub

        Dim nSignalArrIndex As Integer

        With oPlot
            nSignalArrIndex = VB.IIf(tResult.nDirection = CallaRo.CPatternBase.enuSignalSign.Long, 1, 0)     'so Short = 0, Long = 1
            Dim fHigh As Single, fLow As Single
            Dim nRetStartRec As Integer, nRetEndRec As Integer
            Call GetExtremes(oDP, nStartRec, nEndRec, fHigh, fLow, nRetStartRec, nRetEndRec)

            Call .PlotPriceEngulfRect(nStartRec, nEndRec, fLow, fHigh, manLineColor(nSignalArrIndex), manLineStyle(nSignalArrIndex), manLineWidth(nSignalArrIndex))
        End With
    End Sub

    ''' <summary>
    ''' Returns False for every index, so no parameter can be edited.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
        Get
            ' This is a pattern system
            ParameterEditable = False
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for any requested measurement index and range, so callers must handle a null
    ''' array.
    ''' </summary>
    Overrides Function CalculateSystemMeasurements(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal nIndex As Integer) As Single()

        '   Input Variables:
        '       nStartRec           - Starting bar number for testing
        '       nEndRec             - Ending bar number for testing
        '       oIndicators         - Indicator object pointer (includes definitions)
        '       oSignals            - Signal Generation Object pointer
        '       nIndex              - Which measurement is required

        CalculateSystemMeasurements = Nothing
    End Function

End Class
