''' <summary>
''' Finds piercing and dark-cloud-cover candlestick signals in daily bars, using point-and-figure
''' output to give each bar a direction. The constructor passes box size and reversal-box
''' parameters, Shorts and Longs display options, four measurement names and a strength table to the
''' base class. Each search builds a one-box-reversal calculation from the current parameter values,
''' takes its columns and boxes, and converts them to bar directions through PnFToBar. It then scans
''' the bars from index 5, sending bars that pass the ArrTBO filter to CandleMeasurements and to the
''' two-bar helpers with the Piercing and DarkCloudCover types. FindPatterns returns results for a
''' chosen range, and FindAllPatterns returns pattern data for all bars. The plot methods draw
''' rectangles from those outputs, coloured by signal direction.
''' </summary>
Public Class CPatternCandlePL
    Inherits CallaRo.CPatternBase

    ''' <summary>
    ''' Fills parallel arrays in which position k describes parameter k or display option k, then
    ''' hands them to the base-class initializers at the end.
    ''' </summary>
    Public Sub New()

        Const GROUP_NAME As String = "Candles"
        Const PATTERN_CODE As String = "CNPL"
        Const DESCRIPTION As String = "Candlestick patterns were first used by the Japanese to illustrate changes in supply and demand.  These patterns are made up of one to five bars of data and indicate a shift in market psychology."

        ' The upper bound NUM_SYSTEM_PARAMS - 1 gives each parameter array indexes 0 and 1.
        Const NUM_SYSTEM_PARAMS As Integer = 2
        ' Index 0 covers non-positive signals and index 1 positive ones; both plot methods rely on
        ' this order.
        Const NUM_DISPLAY_OPTIONS As Integer = 2
        Dim asParamNames(NUM_SYSTEM_PARAMS - 1) As String
        Dim aenuParamTypes(NUM_SYSTEM_PARAMS - 1) As CallaRo.enuParamType
        Dim afParamDefaultValues(NUM_SYSTEM_PARAMS - 1) As Single
        Dim afParamMinValues(NUM_SYSTEM_PARAMS - 1) As Single
        Dim afParamMaxValues(NUM_SYSTEM_PARAMS - 1) As Single

        Dim asDisplayNames(NUM_DISPLAY_OPTIONS - 1) As String
        Dim acolDefaultDisplayColors(NUM_DISPLAY_OPTIONS - 1) As System.Drawing.Color
        Dim aenuDefaultLineStyles(NUM_DISPLAY_OPTIONS - 1) As CallaRo.enuLineStyle
        Dim aenuDefaultLineWidths(NUM_DISPLAY_OPTIONS - 1) As Int16

        Dim asSystemMeasureNames() As String
        Dim anStrengthValues() As Int32
        Dim afStrengthMeasureValues() As Single

        ' Pattern system paramters
        asParamNames(0) = "Box size"
        ' mafParamValue(0) and mafParamValue(1) carry these two settings into the point-and-figure
        ' input.
        asParamNames(1) = "Reversal boxes"

        aenuParamTypes(0) = CallaRo.enuParamType.Float
        aenuParamTypes(1) = CallaRo.enuParamType.Integer

        afParamDefaultValues(0) = 0.2
        ' The defaults 0.2 and 3 fall inside the ranges below (0.01 to 100 and 1 to 100) and above
        ' zero, as ValidParameters requires.
        afParamDefaultValues(1) = 3

        afParamMinValues(0) = 0.01
        afParamMinValues(1) = 1

        afParamMaxValues(0) = 100
        afParamMaxValues(1) = 100

        ' Display variables
        asDisplayNames(0) = "Shorts"
        asDisplayNames(1) = "Longs"

        acolDefaultDisplayColors(0) = System.Drawing.Color.Red
        ' Shorts (index 0) are red and Longs (index 1) lime green.
        acolDefaultDisplayColors(1) = System.Drawing.Color.LimeGreen

        ' This gets set to default style and width if no settings exist on signals worksheet
        ReDim aenuDefaultLineStyles(NUM_DISPLAY_OPTIONS - 1)
        ' The ReDim above has no Preserve, so each style is left at the enum's zero value; widths
        ' are set to 1 for both options.
        aenuDefaultLineWidths(0) = 1
        aenuDefaultLineWidths(1) = 1

        ' Pattern system measurements used for system testing
        asSystemMeasureNames = {"Type", "Shape", "Size", "Bar Increment"}

        ' Strength of signal
        anStrengthValues = {1, 3, 6, 8, 10}
        ' Each strength array holds five entries.
        afStrengthMeasureValues = {0, 1, 2, 4, 5}

        InitializeParameters(NUM_SYSTEM_PARAMS, asParamNames, aenuParamTypes, afParamDefaultValues)
        InitializeParameterDisplaySettings(afParamMinValues, afParamMaxValues)
        InitializeDisplaySettings(NUM_DISPLAY_OPTIONS, asDisplayNames, acolDefaultDisplayColors, aenuDefaultLineStyles, aenuDefaultLineWidths)
        InitializeDescription(0, GROUP_NAME, PATTERN_CODE, DESCRIPTION)
        ' The count passed is asSystemMeasureNames.Length (4), so adding or removing a name
        ' adjusts it automatically.
        InitializeSystemMeasurements(asSystemMeasureNames.Length, asSystemMeasureNames)
        InitializeDefaultStrengthSettings(anStrengthValues, afStrengthMeasureValues)

    End Sub

    ''' <summary>
    ''' Succeeds only if both box size and reversal count exceed zero; for example, 0.2 and 0 fail,
    ''' and sErrorDescription is written only on failure.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' See if custom parameters are OK
        If (mafParamValue(0) > 0 And mafParamValue(1) > 0) Then Return True

        sErrorDescription = "Not all parameters are set!"
        Return False

    End Function

#Region "Overriden methods not included in base class"

    ' Indexer returns description, given dictionary key
    Default Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            ' GetDescription receives the key unchanged.
            Return GetDescription(sKey)
        End Get
    End Property

    ' Return the description for a pattern code
    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Return "Dummy Description"
    End Function

    ' Return all codes in the system
    Public Overrides Function GetAllPatternCodes() As String()
        ' Exactly one code is reported.
        Return New String() {"All"}
    End Function

    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        ' The pattern code is the key itself.
        Return sKey
    End Function

#End Region


    ' Returns array of pattern results.
    Public Overrides Function FindPatterns(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicatorLib As CallaRo.CIndicatorLibBase, ByVal atPrevResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()

        ' Given to the helpers, but only atResults leaves this method.
        Dim atPatternData() As TypePatternData     ' this method does not return pattern data, just pattern results
        Dim atResults() As TypePatternResult
        Dim nNumResults As Integer
        Dim i As Integer
        Dim aenuDirections() As CallaRo.enuDirection
        Dim anReversalIndexes(), anReversalRecs() As Integer

        ' Get data from point and figure calculation
        Dim maf1BoxReversalData() As Single = {2, mafParamValue(0), CInt(mafParamValue(1)), mnNumBarsToRun}
        ' The input above has four slots: the constant 2, the box size, the reversal count rounded
        ' by CInt (banker's rounding, so 2.5 gives 2 and 3.0 gives 3), and mnNumBarsToRun.
        Dim oPointFigure As CallaRo.CCalculationsBase
        Dim atPnfColumns() As CallaRo.CPNFColumn
        Dim atPnfBoxes() As CallaRo.CPNFBox
        Dim nNumColumns, nNumBoxes As Integer
        Dim aanPriceCount As Single()()
        ' Per-bar values come from CandleMeasurements and are passed on, a subset at a time, to
        ' the two-bar helpers.
        Dim nBarIdx2 As Single, nBarIdx1 As Single
        Dim nBarClose2 As Single, nBarClose1 As Single
        Dim nBarHigh2 As Single, nBarHigh1 As Single
        Dim fBarLow2 As Single, fBarLow1 As Single
        Dim nBarOpen2 As Single, nBarOpen1 As Single
        Dim nDaysInTrade1 As Single

        ' A missing provider returns Nothing before anything is called on it.
        If oDP Is Nothing Then Return Nothing
        ' The cast to COTDPBase gives access to GetDPCalculation and ArrTBO.
        Dim oDailyDP As CallaRo.COTDPBase = oDP
        oPointFigure = oDailyDP.GetDPCalculation(CallaRo.enuDPCalculationType.OneBoxReversal, CallaRo.enuTerm.Maximum, maf1BoxReversalData)
        ' The resulting columns, boxes and counts are checked for emptiness and then handed to
        ' PnFToBar.
        oPointFigure.PointAndFigureData(atPnfColumns, nNumColumns, atPnfBoxes, nNumBoxes, aanPriceCount)

        ' And requires both counts to be zero before the method exits early.
        If nNumColumns = 0 And nNumBoxes = 0 Then Return Nothing
        ' An empty provider gives Nothing rather than an empty array.
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

        ' Translate point and figure directions to daily bar directions
        PnFToBar(aenuDirections, anReversalIndexes, anReversalRecs, atPnfColumns, atPnfBoxes, 0, nEndRec)

        ' Starting at no less than 5 keeps i - 5 valid for ArrTBO: nStartRec = 3 starts at 5 and
        ' nStartRec = 9 at 9, with nEndRec included.
        For i = Math.Max(nStartRec, 5) To nEndRec
            ' Don't use if preceded by 5 big bars
            If oDailyDP.ArrTBO(i) - oDailyDP.ArrTBO(i - 5) <= 5 Then
                ' For the filter above, ArrTBO going from 7 to 12 over five bars passes, while 7
                ' to 13 is skipped.
                CandleMeasurements(oDP.ArrOpen, oDP.ArrClose, oDP.ArrHigh, oDP.ArrLow, _
                   nBarIdx1, nBarIdx2, nBarClose1, nBarClose2, nDaysInTrade1, nBarHigh1, nBarHigh2, nBarOpen1, nBarOpen2, fBarLow1, fBarLow2, i)
                ' The bullish and bearish helpers both run for every bar that passes, sharing the
                ' result arrays and the nNumResults counter.
                TwoBarBullishPatterns(i, oDP, aenuDirections, nBarIdx1, nBarOpen2, nBarHigh1, nBarIdx2, fBarLow1, nBarHigh2, _
                   msName, NumMeasurements, enuCandleType.Piercing, atPatternData, atResults, nNumResults, False)
                TwoBarBearishPatterns(i, oDP, aenuDirections, nBarIdx1, nBarOpen2, nBarHigh1, nBarIdx2, fBarLow1, nBarHigh2, _
                    msName, NumMeasurements, enuCandleType.DarkCloudCover, atPatternData, atResults, nNumResults, False)
            End If
        Next

        ' Results are returned here; FindAllPatterns returns pattern data from the same scan.
        Return atResults
    End Function

    ' Returns array of PatternData objects
    Public Overrides Function FindAllPatterns(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicatorLib As CallaRo.CIndicatorLibBase) As TypePatternData()

        ' Same steps as FindPatterns, run over bars 5 through NumRec - 1.
        Dim atPatternData() As TypePatternData
        Dim atResults() As TypePatternResult
        Dim nNumResults As Integer
        Dim i As Integer
        Dim aenuDirections() As CallaRo.enuDirection
        Dim anReversalIndexes(), anReversalRecs() As Integer

        ' Get data from point and figure calculation
        Dim maf1BoxReversalData() As Single = {2, mafParamValue(0), CInt(mafParamValue(1)), mnNumBarsToRun}
        Dim oPointFigure As CallaRo.CCalculationsBase
        Dim atPnfColumns() As CallaRo.CPNFColumn
        Dim atPnfBoxes() As CallaRo.CPNFBox
        Dim nNumColumns, nNumBoxes As Integer
        Dim aanPriceCount As Single()()
        Dim nBarClose2 As Single, nBarClose1 As Single
        Dim nBarHigh2 As Single, nBarHigh1 As Single
        Dim fBarLow2 As Single, fBarLow1 As Single
        Dim nBarOpen2 As Single, nBarOpen1 As Single
        Dim nBarIdx2 As Single, nBarIdx1 As Single
        Dim nDaysInTrade1 As Single

        Dim oDailyDP As CallaRo.COTDPBase = oDP
        oPointFigure = oDailyDP.GetDPCalculation(CallaRo.enuDPCalculationType.OneBoxReversal, CallaRo.enuTerm.Maximum, maf1BoxReversalData)
        oPointFigure.PointAndFigureData(atPnfColumns, nNumColumns, atPnfBoxes, nNumBoxes, aanPriceCount)

        If nNumColumns = 0 And nNumBoxes = 0 Then Return Nothing
        ' PnFToBar below then spans the whole series, 0 to NumRec - 1.
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

        ' Translate point and figure directions to daily bar directions
        PnFToBar(aenuDirections, anReversalIndexes, anReversalRecs, atPnfColumns, atPnfBoxes, 0, oDP.NumRec - 1)

        ' Look for patterns
        For i = 5 To oDP.NumRec - 1
            ' Don't use if preceded by 5 big bars
            If oDailyDP.ArrTBO(i) - oDailyDP.ArrTBO(i - 5) <= 5 Then
                ' Bars 0 to 4 are never tested, because the filter looks five ArrTBO values back.
                CandleMeasurements(oDP.ArrOpen, oDP.ArrClose, oDP.ArrHigh, oDP.ArrLow, _
                   nBarIdx1, nBarIdx2, nBarClose1, nBarClose2, nDaysInTrade1, nBarHigh1, nBarHigh2, nBarOpen1, nBarOpen2, fBarLow1, fBarLow2, i)
                TwoBarBullishPatterns(i, oDP, aenuDirections, nBarIdx1, nBarOpen2, nBarHigh1, nBarIdx2, fBarLow1, nBarHigh2, _
                   msName, NumMeasurements, enuCandleType.Piercing, atPatternData, atResults, nNumResults, False)
                TwoBarBearishPatterns(i, oDP, aenuDirections, nBarIdx1, nBarOpen2, nBarHigh1, nBarIdx2, fBarLow1, nBarHigh2, _
                    msName, NumMeasurements, enuCandleType.DarkCloudCover, atPatternData, atResults, nNumResults, False)
            End If
        Next

        ' PlotAllPatterns loops over this array.
        Return atPatternData
    End Function

    ' Plot function plots extremes of pattern
    Public Overrides Sub PlotAllPatterns(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicatorLib As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
        ' Every call reruns FindAllPatterns over the full series.
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return
        Dim atPatternData() As TypePatternData = FindAllPatterns(oDP, oIndicatorLib)
        Dim nIdx, nDisplayIdx As Integer
        Dim fHigh As Single
        Dim fLow As Single
        Dim nHighIdx, nLowIdx As Integer

        If atPatternData Is Nothing OrElse atPatternData.Length = 0 Then Return
        ' For each entry, GetExtremes gives the price high and low over its records, and one
        ' rectangle spans that range.
        For nIdx = 0 To atPatternData.Length - 1
            With atPatternData(nIdx)
                ' fPositive picks display index 1 (Longs); all other directions pick 0 (Shorts).
                nDisplayIdx = CInt(IIf(.nDirection = enuSignalSign.fPositive, 1, 0))
                GetExtremes(oDP, .nStartRec, .nEndRec, fHigh, fLow, nHighIdx, nLowIdx)
                oPlot.PlotPriceEngulfRect(.nStartRec, .nEndRec, fLow, fHigh, manLineColor(nDisplayIdx), manLineStyle(nDisplayIdx), manLineWidth(nDisplayIdx))
            End With
        Next
    End Sub

    ''' <summary>
    ''' Plots over the caller's nStartRec to nEndRec, reading only nDirection from tResult.
    ''' </summary>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicatorLib As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim nDisplayIdx As Integer
        Dim fHigh As Single
        Dim fLow As Single
        Dim nHighIdx, nLowIdx As Integer

        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return
        nDisplayIdx = CInt(IIf(tResult.nDirection = enuSignalSign.fPositive, 1, 0))
        GetExtremes(oDP, nStartRec, nEndRec, fHigh, fLow, nHighIdx, nLowIdx)
        oPlot.PlotPriceEngulfRect(nStartRec, nEndRec, fLow, fHigh, manLineColor(nDisplayIdx), manLineStyle(nDisplayIdx), manLineWidth(nDisplayIdx))
    End Sub

    ' Only used to determine if we can perform addon system measures for this pattern
    Public Overrides ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
        Get
            ' No index is reported as editable.
            Return False
        End Get
    End Property

    Public Overrides Function CalculateSystemMeasurements( _
     ByVal nStartRec As Integer, _
     ByVal nEndRec As Integer, _
     ByVal oDP As CallaRo.CNSDPBase, _
     ByVal oSignals As CallaRo.CSignalsBase, _
     ByVal oIndicators As CallaRo.CIndicatorLibBase, _
     ByVal nIndex As Integer) As Single()
        Return Nothing
    End Function

End Class
