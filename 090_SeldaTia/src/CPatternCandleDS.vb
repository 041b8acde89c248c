Option Strict On
Option Explicit On
Imports System.Drawing
Imports CallaRo

''' <summary>
''' Detects bullish and bearish doji star candle pairs and checks each against a
''' point-and-figure trend from the box size and reversal boxes. A direction of 1 is drawn with
''' display setting 1 (Longs); anything else is drawn with setting 0 (Shorts).
''' </summary>
Public Class CPatternCandleDS : Inherits CPatternBase
    ' ***************************************************************
    ' * Public constructor - initialize the description of the system
    ' ***************************************************************
    Public Sub New()
        ' **************************************************
        ' * Initialize parameters
        ' **************************************************
        Dim asNames(1) As String
        ' Every parameter array has two slots: index 0 is box size and index 1 is reversal
        ' boxes. The count of 2 given to InitializeParameters must change along with these
        ' arrays.
        Dim aeTypes(1) As enuParamType
        Dim afDefault(1) As Single
        Dim afLowBound(1) As Single
        Dim afHighBound(1) As Single
        ' Define parameter settings
        asNames(0) = "Box size" : asNames(1) = "Reversal boxes"
        aeTypes(0) = enuParamType.Fractional : aeTypes(1) = enuParamType.Integer
        ' The defaults of 0.2 and 3 both fall inside the bounds that follow, 0.01 to 100 and 1
        ' to 100.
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
        ' Nothing is written to aeStyles, so both display lines keep the enumeration's zero
        ' value.
        Dim aeStyles(1) As enuLineStyle
        Dim anWidths(1) As Short
        ' nColor in the plot routines indexes these arrays directly, so Shorts stays at 0 and
        ' Longs at 1.
        asDisplay(0) = "Shorts" : asDisplay(1) = "Longs"
        aclrColors(0) = Color.Red : aclrColors(1) = Color.LimeGreen
        anWidths(0) = 1 : anWidths(1) = 1
        InitializeDisplaySettings(2, asDisplay, aclrColors, aeStyles, anWidths)

        ' **************************************************
        ' * Initialize description items
        ' **************************************************
        Dim sOverview As String = "Candlestick patterns were first used by the Japanese to illustrate changes in supply and demand.  These patterns are made up of one to five bars of data and indicate a shift in market psychology."
        ' define the categories and descriptions for the pattern
        InitializeDescription(0, "Candles", "CNDS", sOverview)

        ' **************************************************
        ' * Initialize system settings
        ' **************************************************
        Dim asMeasure(3) As String
        asMeasure(0) = "Type" : asMeasure(1) = "Shape"
        asMeasure(2) = "Size" : asMeasure(3) = "Bar Increment"
        ' The measurement count is taken from the array length, so it always matches the four
        ' names.
        InitializeSystemMeasurements(asMeasure.Length, asMeasure)

        ' *****************************************************
        ' * Default strength measurement settings
        ' *****************************************************
        Dim anBarRanges() As Integer = {1, 3, 6, 8, 10}
        ' Each bar range is weighted by the entry at the same index (1 to 0, 3 to 1, 6 to 2, 8
        ' to 4, 10 to 5), so the two arrays must keep equal lengths.
        Dim afBarWeights() As Single = {0, 1, 2, 4, 5}
        InitializeDefaultStrengthSettings(anBarRanges, afBarWeights)

    End Sub

    ' **************************************************
    ' * Verify pattern parameters
    ' **************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' And does not short-circuit, so both comparisons always run, and either parameter at
        ' zero or below fails the check. Values at the constructor's minimums of 0.01 and 1
        ' pass.
        If CBool(mafParamValue(0) > 0 And mafParamValue(1) > 0) Then Return True
        ' The caller's string is changed only when validation fails.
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
        ' The same fixed text comes back for any code.
        PatternDescriptionFromCode = "Dummy Description"
    End Function

    ' ******************************************************
    ' * Provide a list of all the pattern codes that can be
    ' * detected by this system
    ' ******************************************************
    Public Overrides Function GetAllPatternCodes() As String()
        Dim asCodes(0) As String
        ' This pattern reports the single code "All".
        asCodes(0) = "All"
        Return asCodes
    End Function

    ' ***************************************************************
    ' * Determine the code of a pattern based on its name or code
    ' ***************************************************************
    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        ' The key is returned unchanged, with no lookup from name to code.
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
        ' Scans records nStartRec to nEndRec for doji star pairs and returns the result
        ' records. FindAllPatterns repeats these steps over the whole series and returns the
        ' pattern data. Both arrays are handed to the same helper calls, so any change here
        ' must also be made there.
        Dim tPatterns() As TypePatternData = Nothing ' array of patterns identified
        Dim atResults() As TypePatternResult = Nothing
        Dim nCount As Integer = Nothing ' index to the current bar
        Dim nPatternCount As Integer = Nothing ' count of the patterns identified
        ' Calculate the x/o data
        Dim aeTrend() As enuDirection = Nothing ' array of the trend for each column
        Dim anColumnStart() As Integer = Nothing, anColumnLength() As Integer = Nothing
        ' In the parameter array just below, CInt rounds the reversal count to the nearest
        ' integer, with ties to even (3.5 becomes 4, 2.5 becomes 2), before it is stored as a
        ' Single again. The leading 2 is passed unchanged.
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
        ' A data object of any type other than COTDPBase makes CType throw
        ' InvalidCastException.
        With CType(oDP, COTDPBase)
            ' Calculate point and figure data
            oCalc = .GetDPCalculation(enuDPCalculationType.PointAndFigure, enuTerm.None, afCalcParameters)
            ' The point-and-figure arrays and counts are filled by reference. The next test
            ' exits only when both counts are zero, and the function then returns Nothing. A
            ' single zero count does not stop the scan.
            oCalc.PointAndFigureData(atColumns, nColumnCount, atBoxes, nBoxCount, anBoxValue)
            ' verify that enough boxes were calculated before continuing
            If nColumnCount = 0 And nBoxCount = 0 Then Exit Function ' nothing calculated, due to inability to find minimum number of records
            ' With no records, Nothing is returned, just as in the empty point-and-figure
            ' case.
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing ' NO DATA!!!
            ' convert PnF box information into bar equivalents - returns the long trend and the long start/end pair
            PnFToBar(aeTrend, anColumnStart, anColumnLength, atColumns, atBoxes, 0, nEndRec)
            ' loop through the bars within the price series
            For nCount = Math.Max(nStartRec, 5) To nEndRec
                ' limit pattern to 5 bars generate the candle parameters for the current bar
                If .ArrTBO(nCount) - .ArrTBO(nCount - 5) <= 5 Then
                    ' The bar trend conversion always starts at record 0 and ends at nEndRec,
                    ' whatever nStartRec is. The loop starts at record 5 or later because the
                    ' ArrTBO test reads nCount - 5, and it runs zero times if nEndRec is below
                    ' that start. A bar qualifies only when its ArrTBO value is no more than 5
                    ' above the one five records earlier: 40 against 36 qualifies, 42 against
                    ' 36 does not. The measurements for bar nCount are returned by reference
                    ' and must exist before the two pattern calls read them. The bullish check
                    ' runs before the bearish one, and both share the arrays and
                    ' nPatternCount.
                    Call CandleMeasurements(oDP.ArrOpen, oDP.ArrClose, oDP.ArrHigh, oDP.ArrLow, fCloseBodyTop, fBodyTop, fCloseBoty, fHighBoty, fLowBoty, fLowBodyHigh, fHighBodyHigh, fCloseBodyHigh, fLowBodyTop, fHighBodyTop, fCloseBodyBot, nCount)
                    ' Evaluate all the bullish candle patterns
                    Call TwoBarBullishPatterns(nCount, oDP, aeTrend, fCloseBodyTop, fLowBodyTop, fLowBodyHigh, fBodyTop, fHighBodyTop, fHighBodyHigh, msName, NumMeasurements, enuCandleType.DojiStarBull, tPatterns, atResults, nPatternCount, False)
                    ' Evaluate all the bearish candle patterns
                    Call TwoBarBearishPatterns(nCount, oDP, aeTrend, fCloseBodyTop, fLowBodyTop, fLowBodyHigh, fBodyTop, fHighBodyTop, fHighBodyHigh, msName, NumMeasurements, enuCandleType.DojiStarBear, tPatterns, atResults, nPatternCount, False)
                End If ' potential doji star
            Next nCount
            ' atResults is returned here; the tPatterns array filled alongside it is what
            ' FindAllPatterns returns.
            Return atResults
        End With
    End Function

    ' *************************************************************************
    ' * Find all patterns within the data series provided to this function
    ' *************************************************************************
    Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As CPatternBase.TypePatternData()
        ' Uses the same steps as FindPatterns across records 5 to NumRec - 1 and returns
        ' pattern data instead of result records. A series of fewer than six records skips the
        ' loop entirely.
        Dim tPatterns() As TypePatternData = Nothing ' array of patterns identified
        Dim atResults() As TypePatternResult = Nothing
        Dim nCount As Integer = Nothing ' index to the current bar
        Dim nPatternCount As Integer = Nothing ' count of the patterns identified
        ' Calculate the x/o data
        Dim aeTrend() As enuDirection = Nothing ' array of the trend for each column
        Dim anColumnStart() As Integer = Nothing, anColumnLength() As Integer = Nothing
        ' CInt rounds the reversal count below exactly as it does in FindPatterns.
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
        ' CType throws InvalidCastException unless the data object is a COTDPBase.
        With CType(oDP, COTDPBase)
            ' Calculate point and figure data
            oCalc = .GetDPCalculation(enuDPCalculationType.PointAndFigure, enuTerm.None, afCalcParameters)
            ' Exit Function returns Nothing only when the column and box counts are both zero.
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
                    ' Trends are converted for records 0 to NumRec - 1. Starting the loop at 5
                    ' keeps the five-record ArrTBO look-back inside the array. A bar is tested
                    ' when its ArrTBO value exceeds the one five records earlier by at most 5,
                    ' for example 12 against 8. The measurements must be filled before the
                    ' bullish and then the bearish calls use them.
                    Call CandleMeasurements(oDP.ArrOpen, oDP.ArrClose, oDP.ArrHigh, oDP.ArrLow, fCloseBodyTop, fBodyTop, fCloseBoty, fHighBoty, fLowBoty, fLowBodyHigh, fHighBodyHigh, fCloseBodyHigh, fLowBodyTop, fHighBodyTop, fCloseBodyBot, nCount)
                    ' Evaluate all the bullish candle patterns
                    Call TwoBarBullishPatterns(nCount, oDP, aeTrend, fCloseBodyTop, fLowBodyTop, fLowBodyHigh, fBodyTop, fHighBodyTop, fHighBodyHigh, msName, NumMeasurements, enuCandleType.DojiStarBull, tPatterns, atResults, nPatternCount, False)
                    ' Evaluate all the bearish candle patterns
                    Call TwoBarBearishPatterns(nCount, oDP, aeTrend, fCloseBodyTop, fLowBodyTop, fLowBodyHigh, fBodyTop, fHighBodyTop, fHighBodyHigh, msName, NumMeasurements, enuCandleType.DojiStarBear, tPatterns, atResults, nPatternCount, False)
                End If ' potential doji star
            Next nCount
            ' The pattern data array is the one returned here.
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
        ' Each call repeats the full search, and nothing is drawn when the data is empty or no
        ' pattern is found.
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
                ' The rectangle height runs from the lowest to the highest value GetExtremes
                ' finds between the pattern's start and end records.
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
        ' The drawn span comes from the nStartRec and nEndRec arguments, and tResult supplies
        ' only nDirection for the colour.
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub ' NO DATA!!!
        ' Determine the color of the pattern
        Dim nColor As Integer = CInt(IIf(tResult.nDirection = 1, 1, 0)) ' determine color based on direction
        ' Calculate the position of the rectangle
        Dim fBodyHigh As Single, fBodyLow As Single ' high and low of the body
        Dim nBodyHighRec As Integer ' record of the body high
        Dim nBodyLowRec As Integer
        ' The extremes are measured over the two given records and everything between them.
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
            ' False for every index, so none of the parameters can be edited.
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
