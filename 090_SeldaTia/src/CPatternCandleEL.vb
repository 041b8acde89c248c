Option Strict On
Option Explicit On
Imports System.Drawing
Imports CallaRo

''' <summary>
''' Detects bullish and bearish engulfing candle pairs and checks each against a
''' point-and-figure trend set by box size and reversal boxes. Finds with direction 1 take
''' display setting 1 (Longs); all others take setting 0 (Shorts).
''' </summary>
Public Class CPatternCandleEL : Inherits CPatternBase
    ' ***************************************************************
    ' * Public constructor - initialize the description of the system
    ' ***************************************************************
    Public Sub New()
        ' **************************************************
        ' * Initialize parameters
        ' **************************************************
        Dim asNames(1) As String
        ' Index 0 of every parameter array is box size and index 1 is reversal boxes. Adding a
        ' parameter means resizing all five arrays and raising the count of 2 below.
        Dim aeTypes(1) As enuParamType
        Dim afDefault(1) As Single
        Dim afLowBound(1) As Single
        Dim afHighBound(1) As Single
        ' Define parameter settings
        asNames(0) = "Box size" : asNames(1) = "Reversal boxes"
        aeTypes(0) = enuParamType.Fractional : aeTypes(1) = enuParamType.Integer
        ' The defaults fit inside the bounds that follow: 0.2 within 0.01 to 100, and 3 within
        ' 1 to 100.
        afDefault(0) = 0.2 : afDefault(1) = 3 ' Default values
        afLowBound(0) = 0.01 : afLowBound(1) = 1  ' Minimum value
        afHighBound(0) = 100 : afHighBound(1) = 100 ' Maximum value
        InitializeParameters(2, asNames, aeTypes, afDefault)
        InitializeParameterDisplaySettings(afLowBound, afHighBound)

        ' **************************************************
        ' * Initialize display settings
        ' **************************************************
        Dim asDisplay(1) As String
        Dim aclrColors(1) As Color
        ' aeStyles is left unassigned, so both lines carry the enumeration's zero value.
        Dim aeStyles(1) As enuLineStyle
        Dim anWidths(1) As Short
        ' The plot routines read these arrays through nColor, so the order of Shorts at 0 and
        ' Longs at 1 must not change.
        asDisplay(0) = "Shorts" : asDisplay(1) = "Longs"
        aclrColors(0) = Color.Red : aclrColors(1) = Color.LimeGreen
        anWidths(0) = 1 : anWidths(1) = 1
        InitializeDisplaySettings(2, asDisplay, aclrColors, aeStyles, anWidths)

        ' **************************************************
        ' * Initialize description items
        ' **************************************************
        Dim sOverview As String = "Candlestick patterns were first used by the Japanese to illustrate changes in supply and demand.  These patterns are made up of one to five bars of data and indicate a shift in market psychology."
        ' define the categories and descriptions for the pattern
        InitializeDescription(0, "Candles", "CNEL", sOverview)

        ' **************************************************
        ' * Initialize system settings
        ' **************************************************
        Dim asMeasure(3) As String
        asMeasure(0) = "Type" : asMeasure(1) = "Shape"
        asMeasure(2) = "Size" : asMeasure(3) = "Bar Increment"
        ' Sizing the count from the array keeps it equal to the four measurement names.
        InitializeSystemMeasurements(asMeasure.Length, asMeasure)

        ' *****************************************************
        ' * Default strength measurement settings
        ' *****************************************************
        Dim anBarRanges() As Integer = {1, 3, 6, 8, 10}
        ' Ranges and weights are read as pairs by index: 1 with 0, 3 with 1, 6 with 2, 8 with
        ' 4 and 10 with 5. A new range needs a new weight in the same slot.
        Dim afBarWeights() As Single = {0, 1, 2, 4, 5}
        InitializeDefaultStrengthSettings(anBarRanges, afBarWeights)

    End Sub

    ' **************************************************
    ' * Verify pattern parameters
    ' **************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Both comparisons are evaluated because And does not short-circuit, and the check
        ' passes only when both parameters exceed zero. The minimums of 0.01 and 1 set in the
        ' constructor pass.
        If CBool(mafParamValue(0) > 0 And mafParamValue(1) > 0) Then Return True
        ' The message is assigned only on the failure path, so a passing check leaves the
        ' caller's string untouched.
        sErrorDescription = "Not all parameters are set!"
        Return False
    End Function

    ''' <summary>returns the description of a pattern based on pattern name, code or unique key</summary>
    ''' <param name="sKey">pattern key, code or name</param>
    Default Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            Return GetDescription(sKey)
        End Get
    End Property

    ' ***************************************************************
    ' * Returns a pattern description based on code
    ' ***************************************************************
    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        ' Any code returns this same fixed text.
        PatternDescriptionFromCode = "Dummy Description"
    End Function

    ' ******************************************************
    ' * Provide a list of all the pattern codes that can be
    ' * detected by this system
    ' ******************************************************
    Public Overrides Function GetAllPatternCodes() As String()
        Dim asCodes(0) As String
        ' The only code this pattern offers is "All".
        asCodes(0) = "All"
        Return asCodes
    End Function

    ' ***************************************************************
    ' * Determine the code of a pattern based on its name or code
    ' ***************************************************************
    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        ' The key is passed straight back, with no name-to-code mapping.
        GetPatternCodeFromKey = sKey
    End Function

    ''' <summary>returns the array of pattern results</summary>
    ''' <param name="oDP">price data object</param>
    ''' <param name="oIndicatorLib">indicator library</param>
    ''' <param name="atPrevResults">Array of previous patterns identified on this data series</param>
    ''' <param name="nStartRec">first record for which data is returned</param>
    ''' <param name="nEndRec">last data record for which data is returned</param>
    ''' <remarks>This array is the core of the technical study pattern its returns.  The information
    ''' that is returned includes the pattern code/name, the starting record, the ending record and
    ''' the direction.</remarks>
    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atPrevResults() As CPatternBase.TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()
        ' Scans records nStartRec to nEndRec for engulfing pairs and returns the result
        ' records. FindAllPatterns repeats the same steps over the full series and returns
        ' pattern data. Both arrays pass through the same helper calls, so edits here must be
        ' mirrored there.
        Dim tPatterns() As TypePatternData = Nothing ' array of patterns identified
        Dim atResults() As TypePatternResult = Nothing
        Dim nCount As Integer = Nothing ' index to the current bar
        Dim nPatternCount As Integer = Nothing ' count of the patterns identified
        ' Calculate the x/o data
        Dim aeTrend() As enuDirection = Nothing ' array of the trend for each column
        Dim anColumnStart() As Integer = Nothing, anColumnLength() As Integer = Nothing
        ' In the parameter array that follows, CInt rounds the reversal count to the nearest
        ' integer, sending halves to the even neighbour (4.5 becomes 4), and the result is
        ' stored as a Single again. The leading 2 is passed as written.
        Dim oCalc As CCalculationsBase  ' calculation object
        ' Initialize point and figure calculation parameters from the box size, the reversal boxes
        ' and the number of bars to run
        Dim afCalcParameters() As Single = {CSng(2), mafParamValue(0), CInt(mafParamValue(1)), mnNumBarsToRun}
        ' measurement variables
        Dim atColumns() As CPNFColumn = Nothing ' array of columns
        Dim atBoxes() As CPNFBox = Nothing ' array of boxes
        Dim nColumnCount As Integer = Nothing ' number of columns
        Dim nBoxCount As Integer = Nothing ' number of boxes
        Dim anBoxValue()() As Single = Nothing ' high/low value of the box
        ' candle specific variables
        Dim fBodyTop As Single = Nothing ' top of the candle body
        Dim fCloseBodyBot As Single = Nothing ' bottom of the candle body on a close
        Dim fCloseBodyHigh As Single = Nothing ' high of the candle body on a close
        Dim fCloseBodyTop As Single = Nothing ' top of the candle body on a close
        Dim fCloseBoty As Single = Nothing ' low of the candle body on a close
        Dim fHighBodyHigh As Single = Nothing ' high of the candle body on a high
        Dim fHighBodyTop As Single = Nothing ' top of the candle body on a high
        Dim fHighBoty As Single = Nothing ' low of the candle body on a high
        Dim fLowBodyHigh As Single = Nothing ' high of the candle body on a low
        Dim fLowBodyTop As Single = Nothing ' top of the candle body on a low
        Dim fLowBoty As Single = Nothing ' low of the candle body on a low
        ' CType throws InvalidCastException if the data object is not a COTDPBase.
        With CType(oDP, COTDPBase)
            ' Calculate point and figure data
            oCalc = .GetDPCalculation(enuDPCalculationType.PointAndFigure, enuTerm.None, afCalcParameters)
            ' The arrays and counts come back by reference. The check that follows leaves the
            ' function with Nothing only when the column count and the box count are both
            ' zero. Either count alone being zero lets processing go on.
            oCalc.PointAndFigureData(atColumns, nColumnCount, atBoxes, nBoxCount, anBoxValue)
            ' verify that enough boxes were calculated before continuing
            If nColumnCount = 0 And nBoxCount = 0 Then Exit Function ' nothing calculated, due to inability to find minimum number of records
            ' An empty series returns Nothing, the same as when no point-and-figure data was
            ' produced.
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing ' NO DATA!!!
            ' convert PnF box information into bar equivalents - returns the long trend and the long start/end pair
            PnFToBar(aeTrend, anColumnStart, anColumnLength, atColumns, atBoxes, 0, nEndRec)
            ' loop through the bars within the price series
            For nCount = Math.Max(nStartRec, 5) To nEndRec
                ' limit pattern to 5 bars generate the candle parameters for the current bar
                If .ArrTBO(nCount) - .ArrTBO(nCount - 5) <= 5 Then
                    ' Trends are converted from record 0 through nEndRec, whatever nStartRec
                    ' is. The loop begins at record 5 at the earliest because the ArrTBO test
                    ' reaches back to nCount - 5, and it runs zero times when nEndRec is
                    ' smaller than that start. A bar is examined only if its ArrTBO value is
                    ' at most 5 greater than the value five records before: 50 against 45 is
                    ' examined, 51 against 45 is not. Candle measurements for bar nCount are
                    ' filled by reference and must come before the pattern calls that read
                    ' them. Bullish patterns are checked first on each bar, and both calls get
                    ' the same arrays and nPatternCount.
                    Call CandleMeasurements(oDP.ArrOpen, oDP.ArrClose, oDP.ArrHigh, oDP.ArrLow, fCloseBodyTop, fBodyTop, fCloseBoty, fHighBoty, fLowBoty, fLowBodyHigh, fHighBodyHigh, fCloseBodyHigh, fLowBodyTop, fHighBodyTop, fCloseBodyBot, nCount)
                    ' Evaluate all the bullish candle patterns
                    Call TwoBarBullishPatterns(nCount, oDP, aeTrend, fCloseBodyTop, fLowBodyTop, fLowBodyHigh, fBodyTop, fHighBodyTop, fHighBodyHigh, msName, NumMeasurements, enuCandleType.EngulfingBull, tPatterns, atResults, nPatternCount, False)
                    ' Evaluate all the bearish candle patterns
                    Call TwoBarBearishPatterns(nCount, oDP, aeTrend, fCloseBodyTop, fLowBodyTop, fLowBodyHigh, fBodyTop, fHighBodyTop, fHighBodyHigh, msName, NumMeasurements, enuCandleType.EngulfingBear, tPatterns, atResults, nPatternCount, False)
                End If ' potential engulfing pattern
            Next nCount
            ' The result records are returned; the pattern data filled at the same time is
            ' returned by FindAllPatterns.
            Return atResults
        End With
    End Function

    ' *************************************************************************
    ' * Find all patterns within the data series provided to this function
    ' *************************************************************************
    Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As CPatternBase.TypePatternData()
        ' Same steps as FindPatterns over records 5 to NumRec - 1, returning the pattern data
        ' array in place of result records. The loop is skipped for any series of fewer than
        ' six records.
        Dim tPatterns() As TypePatternData = Nothing ' array of patterns identified
        Dim atResults() As TypePatternResult = Nothing
        Dim nCount As Integer = Nothing ' index to the current bar
        Dim nPatternCount As Integer = Nothing ' count of the patterns identified
        ' Calculate the x/o data
        Dim aeTrend() As enuDirection = Nothing ' array of the trend for each column
        Dim anColumnStart() As Integer = Nothing, anColumnLength() As Integer = Nothing
        ' The reversal count in the array below is rounded by CInt just as in FindPatterns.
        Dim oCalc As CCalculationsBase  ' calculation object
        ' Initialize point and figure calculation parameters from the box size, the reversal boxes
        ' and the number of bars to run
        Dim afCalcParameters() As Single = {CSng(2), mafParamValue(0), CInt(mafParamValue(1)), mnNumBarsToRun}
        ' measurement variables
        Dim atColumns() As CPNFColumn = Nothing ' array of columns
        Dim atBoxes() As CPNFBox = Nothing ' array of boxes
        Dim nColumnCount As Integer = Nothing ' number of columns
        Dim nBoxCount As Integer = Nothing ' number of boxes
        Dim anBoxValue()() As Single = Nothing ' high/low value of the box
        ' candle specific variables
        Dim fBodyTop As Single = Nothing ' top of the candle body
        Dim fCloseBodyBot As Single = Nothing ' bottom of the candle body on a close
        Dim fCloseBodyHigh As Single = Nothing ' high of the candle body on a close
        Dim fCloseBodyTop As Single = Nothing ' top of the candle body on a close
        Dim fCloseBoty As Single = Nothing ' low of the candle body on a close
        Dim fHighBodyHigh As Single = Nothing ' high of the candle body on a high
        Dim fHighBodyTop As Single = Nothing ' top of the candle body on a high
        Dim fHighBoty As Single = Nothing ' low of the candle body on a high
        Dim fLowBodyHigh As Single = Nothing ' high of the candle body on a low
        Dim fLowBodyTop As Single = Nothing ' top of the candle body on a low
        Dim fLowBoty As Single = Nothing ' low of the candle body on a low
        ' A data object that is not a COTDPBase makes CType throw InvalidCastException.
        With CType(oDP, COTDPBase)
            ' Calculate point and figure data
            oCalc = .GetDPCalculation(enuDPCalculationType.PointAndFigure, enuTerm.None, afCalcParameters)
            ' Nothing is returned through Exit Function only when both the column and box
            ' counts are zero.
            oCalc.PointAndFigureData(atColumns, nColumnCount, atBoxes, nBoxCount, anBoxValue)
            ' verify that enough boxes were calculated before continuing
            If nColumnCount = 0 And nBoxCount = 0 Then Exit Function ' nothing calculated, due to inability to find minimum number of records
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing ' NO DATA!!!
            ' convert PnF box information into bar equivalents - returns the long trend and the long start/end pair
            PnFToBar(aeTrend, anColumnStart, anColumnLength, atColumns, atBoxes, 0, oDP.NumRec - 1)
            ' loop through the bars within the price series
            For nCount = 5 To oDP.NumRec - 1
                ' limit pattern to 5 bars generate the candle parameters for the current bar
                If .ArrTBO(nCount) - .ArrTBO(nCount - 5) <= 5 Then
                    ' Trends cover records 0 to NumRec - 1, and starting at 5 keeps the
                    ' five-record ArrTBO look-back in range. A bar passes when its ArrTBO
                    ' value is no more than 5 above the value five records back, for instance
                    ' 18 against 14. Measurements must be filled before the bullish and
                    ' bearish calls, which run in that order.
                    Call CandleMeasurements(oDP.ArrOpen, oDP.ArrClose, oDP.ArrHigh, oDP.ArrLow, fCloseBodyTop, fBodyTop, fCloseBoty, fHighBoty, fLowBoty, fLowBodyHigh, fHighBodyHigh, fCloseBodyHigh, fLowBodyTop, fHighBodyTop, fCloseBodyBot, nCount)
                    ' Evaluate all the bullish candle patterns
                    Call TwoBarBullishPatterns(nCount, oDP, aeTrend, fCloseBodyTop, fLowBodyTop, fLowBodyHigh, fBodyTop, fHighBodyTop, fHighBodyHigh, msName, NumMeasurements, enuCandleType.EngulfingBull, tPatterns, atResults, nPatternCount, False)
                    ' Evaluate all the bearish candle patterns
                    Call TwoBarBearishPatterns(nCount, oDP, aeTrend, fCloseBodyTop, fLowBodyTop, fLowBodyHigh, fBodyTop, fHighBodyTop, fHighBodyHigh, msName, NumMeasurements, enuCandleType.EngulfingBear, tPatterns, atResults, nPatternCount, False)
                End If ' potential engulfing pattern
            Next nCount
            ' The returned array is the pattern data, not the result records.
            Return tPatterns
        End With
    End Function

    ''' <summary>plots all patterns found for the first date series</summary>
    ''' <param name="oDP">price data object</param>
    ''' <param name="oIndicatorLib">indicator library</param>
    ''' <param name="oPlot">plot object used to display the patterns</param>
    ''' <remarks>Plot settings should be reset before the data plot is made.  This routine
    ''' should maintain a reference to the current data object and have another indicator
    '''  calculate function to calculate and plot the indicator</remarks>
    Public Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' The search runs again on every call, and nothing is plotted for an empty series or
        ' when no pattern is found.
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return ' NO DATA!!!
        Dim tPatterns() As TypePatternData = FindAllPatterns(oDP, oIndicatorLib) ' array of patterns identified
        If tPatterns Is Nothing OrElse tPatterns.Length = 0 Then Return
        ' Plot all the patterns
        Dim nCount As Integer, nColor As Integer ' coloring variables
        Dim fBodyHigh As Single, fBodyLow As Single ' high and low of the body
        Dim nBodyHighRec As Integer ' record of the body high
        Dim nBodyLowRec As Integer ' record of the body low
        For nCount = 0 To tPatterns.Length - 1
            With tPatterns(nCount)
                ' Plot a pattern
                nColor = CInt(IIf(.nDirection = 1, 1, 0)) ' determine color based on direction
                ' The rectangle spans the lowest to the highest value GetExtremes returns over
                ' the pattern's start and end records.
                Call GetExtremes(oDP, .nStartRec, .nEndRec, fBodyHigh, fBodyLow, nBodyHighRec, nBodyLowRec)
                oPlot.PlotPriceEngulfRect(.nStartRec, .nEndRec, fBodyLow, fBodyHigh, manLineColor(nColor), manLineStyle(nColor), manLineWidth(nColor))
            End With
        Next nCount
    End Sub

    ''' <summary>plots patterns found for the first date series</summary>
    ''' <param name="oDP">price data object</param>
    ''' <param name="oIndicatorLib">indicator library</param>
    ''' <param name="tResult">pattern result</param>
    ''' <remarks>Plot settings should be reset before the data plot is made.  This routine
    '''  should calculate and plot the indicator occurrences</remarks>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        ' The span drawn is set by the nStartRec and nEndRec arguments, and tResult
        ' contributes only nDirection, for the colour.
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub ' NO DATA!!!
        ' Determine the color of the pattern
        Dim nColor As Integer = CInt(IIf(tResult.nDirection = 1, 1, 0)) ' determine color based on direction
        ' Calculate the position of the rectangle
        Dim fBodyHigh As Single, fBodyLow As Single ' high and low of the body
        Dim nBodyHighRec As Integer ' record of the body high
        Dim nBodyLowRec As Integer
        ' Extremes are taken across the two given records and the records between them.
        Call GetExtremes(oDP, nStartRec, nEndRec, fBodyHigh, fBodyLow, nBodyHighRec, nBodyLowRec)
        ' Plot the pattern
        oPlot.PlotPriceEngulfRect(nStartRec, nEndRec, fBodyLow, fBodyHigh, manLineColor(nColor), manLineStyle(nColor), manLineWidth(nColor))
    End Sub

    ' *****************************************************
    ' * Make determination as to whether a parameter can be
    ' * edited by the system or not
    ' *****************************************************
    Public Overrides ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
        Get
            ' Always False, so no parameter index is editable.
            Return False
        End Get
    End Property

    ' *****************************************************
    ' * Summarizes information about the results for all the patterns
    ' * identified to the level of detail required by the user interface.  The
    ' * information returned in the table can be whatever the designer feels is
    ' * appropriate.  This can be as simple as the number of patterns that succeeded
    ' * vs the number that failed (based on the bars passed into the function) or
    ' * something more detailed as percent gain vs. loss.  The system is designed
    ' * to store 10 measures for each pattern.
    ' *****************************************************
    Public Overrides Function CalculateSystemMeasurements(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
        Return Nothing
    End Function


End Class
