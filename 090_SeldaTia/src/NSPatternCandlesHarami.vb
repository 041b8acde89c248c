' The three classes here find candlestick patterns in a price series and draw them on a plot. They
' differ only in their description code and in which pattern routines and candle types they
' request. Each search first asks for a point-and-figure calculation built from the two
' parameters, box size and reversal boxes, and passes its columns and boxes to PnFToBar, whose
' direction array then goes to the pattern routines. It then visits the records whose ArrTBO value
' rose by no more than 5 over the previous five records. For each such record it takes candle
' measurements and runs the bullish routine before the bearish one, both writing into the same
' result arrays and counter. FindPatterns returns results for a record range, FindAllPatterns
' returns pattern data over every record, and the plot methods draw one rectangle per pattern.
Option Strict On


Imports System.Drawing
Imports CallaRo

''' <summary>
''' Harami Pattern
''' A smaller body bar is completely inside the prior bar.
''' Shadows are not considered in this pattern -> shadows can exceed the prior candle.
''' </summary>
Public Class CPatternCandleHAM
    Inherits CPatternBase
    ''' <summary>
    ''' Sets up two numeric parameters: box size (default 0.2, range 0.01 to 100) and reversal boxes
    ''' (default 3, range 1 to 100). It also sets up two outputs, four measurement names and five
    ''' strength thresholds. Output order matters: index 0 is "Shorts" in red and index 1 is "Longs"
    ''' in lime green. The plot methods pick one of these two with an index of 0 or 1 into
    ''' manLineColor, manLineStyle and manLineWidth.
    ''' </summary>
    Public Sub New()
        Dim oParamNames As String() = New String() {"Box size", "Reversal boxes"}
        Dim onamTypes As enuParamType() = New enuParamType() {enuParamType.eSingle, enuParamType.eInteger}
        Dim oafDefault As Single() = New Single() {0.2F, 3}
        Dim oafMin As Single() = New Single() {0.01F, 1}
        Dim oafMax As Single() = New Single() {100, 100}
        Dim osOutputNames As String() = New String() {"Shorts", "Longs"}
        Dim onamColor As Color() = New Color() {Color.Red, Color.LimeGreen}
        ' New enuLineStyle(1) {} allocates two elements, since 1 is the upper bound, one per
        ' output, and each is left at the enum's default value.
        Dim onamStyle As enuLineStyle() = New enuLineStyle(1) {}
        Dim onamWidth As Short() = New Short() {1, 1}
        Dim osMeasurements As String() = New String() {"Type", "Shape", "Size", "Bar Increment"}
        ' Both this array and oafDefaults hold five entries and go together to
        ' InitializeDefaultStrengthSettings.
        Dim oanThresholds As Integer() = New Integer() {1, 3, 6, 8, 10}
        Dim oafDefaults As Single() = New Single() {0, 1, 2, 4, 5}
        Dim osDescription As String = "Candlestick patterns were first used by the Japanese to illustrate changes in supply and demand.  " _
            & "These patterns are made up of one to five bars of data and indicate a shift in market psychology."

        ' The leading 2 here and in InitializeDisplaySettings matches the two entries of every
        ' parameter and output array. The measurement count comes from osMeasurements.Length, so
        ' adding a name there also updates the count.
        InitializeParameters(2, oParamNames, onamTypes, oafDefault)
        InitializeParameterDisplaySettings(oafMin, oafMax)
        InitializeDisplaySettings(2, osOutputNames, onamColor, onamStyle, onamWidth)
        InitializeDescription(0, "Candles", "CNHAM", osDescription)
        InitializeSystemMeasurements(osMeasurements.Length, osMeasurements)
        InitializeDefaultStrengthSettings(oanThresholds, oafDefaults)

    End Sub
    ''' <summary>
    ''' Accepts the parameters only when box size and reversal boxes are both above zero. For
    ''' example, 0.2 and 3 pass, while a reversal of 0 fails and fills sErrorDescription. And, not
    ''' AndAlso, is used, so both values are always read.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) > 0 And mafParamValue(1) > 0 Then
            Return True
        Else
            sErrorDescription = "Not all parameters are set!"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Default property, so an indexer call such as oPattern("key") returns the text that
    ''' modPatternUtils.GetDescription gives for that key.
    ''' </summary>
    Default Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            Return modPatternUtils.GetDescription(sKey)
        End Get
    End Property
    ''' <summary>
    ''' Returns the same fixed text whatever code is passed.
    ''' </summary>
    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Return "Dummy Description"
    End Function

    ''' <summary>
    ''' The list holds the single code "All". GetPatternCodeFromKey returns its key unchanged, so
    ''' keys and codes are the same strings.
    ''' </summary>
    Public Overrides Function GetAllPatternCodes() As String()
        Return New String() {"All"}
    End Function
    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        Return sKey
    End Function
    ''' <summary>
    ''' Returns Nothing when the point-and-figure call reports both a zero column start and a zero
    ''' start bar, or when there are no records. Otherwise it returns whatever oResultData holds
    ''' after the scan, which is still Nothing if no pattern call assigns it.
    ''' </summary>
    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atPrevResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()
        ' DirectCast needs oDP to really be a COTDPBase; any other CNSDPBase raises
        ' InvalidCastException at this line.
        Dim oPnFDP As COTDPBase = DirectCast(oDP, COTDPBase)

        ' The settings passed on are a fixed 2, the box size, the reversal boxes rounded by CInt
        ' and stored back as Single, and mnNumBarsToRun. For example, 0.2 and 3 give {2, 0.2, 3,
        ' mnNumBarsToRun}. CInt rounds halves to even, so a reversal of 2.5 becomes 2.
        Dim afSettings As Single() = New Single() {2, Me.mafParamValue(0), CInt(mafParamValue(1)), Me.mnNumBarsToRun}
        Dim oPnFSeries As CCalculationsBase = oPnFDP.GetDPCalculation(enuDPCalculationType.CndNFBullish, enuTerm.Long, afSettings)

        Dim oDirs() As enuDirection
        Dim oBarArr() As Integer
        Dim onColumns() As CPNFColumn
        Dim nColStart As Integer
        Dim nNumColumns As Integer
        Dim anNumBoxes() As Integer
        Dim oBoxes() As CPNFBox
        Dim nStartBar As Integer
        Dim nNumRows As Integer
        Dim anIndex()() As Single
        Dim anSignals() As Integer
        Dim oPatternData() As TypePatternData
        Dim oResultData() As TypePatternResult
        Dim nNumSigs As Integer
        Dim afOpen() As Single
        Dim afClose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single

        Dim fOpenClose_Upper As Single
        Dim fOpenClose_Lower As Single
        Dim fCandleSize As Single
        Dim fShadowSize As Single
        Dim ftopShadowSize As Single
        Dim fbottomShadowSize As Single
        Dim fAvgBodySize As Single
        Dim fAvgCandleSize As Single
        Dim fLow_lower As Single
        Dim fHigh_Upper As Single
        Dim fAvgTotalShadows As Single

        ' Fills the columns, boxes, index table, nColStart and nStartBar. Both starts being 0 is
        ' the only condition here that ends the search before any record is scanned.
        oPnFSeries.PointAndFigureData(onColumns, nColStart, oBoxes, nStartBar, anIndex)
        If nColStart = 0 And nStartBar = 0 Then
            Return Nothing
        Else

            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

            ' Converts over records 0 to nEndRec, so oDirs covers every record the loop can reach,
            ' including records before nStartRec.
            PnFToBar(oDirs, oBarArr, anSignals, onColumns, oBoxes, 0, nEndRec)

            ' Starting at 5 or later keeps nIndex - 5 at 0 or above. With nStartRec = 2 the first
            ' record checked is 5, compared with record 0.
            For nIndex As Integer = System.Math.Max(nStartRec, 5) To nEndRec
                ' A record is examined only when ArrTBO grew by at most 5 across five records. For
                ' example, 37 at nIndex - 5 and 40 at nIndex give 3 and qualify, while 37 and 44
                ' give 7 and skip the record. A fall always qualifies because the difference is
                ' then negative.
                If oPnFDP.ArrTBO(nIndex) - oPnFDP.ArrTBO(nIndex - 5) <= 5 Then

                    ' Get the open/close/high/low series from the bar chart.
                    afOpen = oDP.ArrOpen
                    afClose = oDP.ArrClose
                    afHigh = oDP.ArrHigh
                    afLow = oDP.ArrLow

                    ' Produces the body, shadow, range and average values for record nIndex that
                    ' the two pattern calls receive. It has to run before them in every pass so
                    ' they see values for the current record and not the previous one.
                    CandleMeasurements(afOpen, afClose, afHigh, afLow, fOpenClose_Lower, fOpenClose_Upper, fAvgBodySize, fAvgCandleSize, _
                                       fAvgTotalShadows, fLow_lower, fHigh_Upper, ftopShadowSize, fbottomShadowSize, fCandleSize, _
                                        fShadowSize, nIndex)

                    ' The bullish check runs first on each record. It shares oPatternData,
                    ' oResultData and nNumSigs with the bearish call, so finds from both
                    ' accumulate in one list, in the order they are made. nNumSigs is a local and
                    ' starts at 0 on every call to this method.
                    TwoBarBullishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                               fLow_lower, fOpenClose_Upper, fCandleSize, fHigh_Upper, _
                                               msName, NumMeasurements, enuCandleType.HaramiBull, _
                                               oPatternData, oResultData, nNumSigs, False)

                    ' Gets exactly the same measurements as the bullish call but the bearish
                    ' candle type. The arrays and count continue from where the bullish call left
                    ' them.
                    TwoBarBearishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                               fLow_lower, fOpenClose_Upper, fCandleSize, fHigh_Upper, _
                                               msName, NumMeasurements, enuCandleType.HaramiBear, _
                                               oPatternData, oResultData, nNumSigs, False)

                End If
            Next
            Return oResultData
        End If
    End Function
    ''' <summary>
    ''' Follows the same steps as FindPatterns, but scans every record from 5 to NumRec - 1 and
    ''' returns the TypePatternData array. PlotAllPatterns reads each entry's nStartRec, nEndRec and
    ''' nDirection from it.
    ''' </summary>
    Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
        Dim oPnFDP As COTDPBase = DirectCast(oDP, COTDPBase)

        Dim afSettings As Single() = New Single() {2, Me.mafParamValue(0), CInt(mafParamValue(1)), Me.mnNumBarsToRun}
        ' Requests the same calculation with the same settings as FindPatterns, so both searches
        ' work from one point-and-figure layout for given parameters.
        Dim oPnFSeries As CCalculationsBase = oPnFDP.GetDPCalculation(enuDPCalculationType.CndNFBullish, enuTerm.Long, afSettings)

        Dim oDirs() As enuDirection
        Dim oBarArr() As Integer
        Dim onColumns() As CPNFColumn
        Dim nColStart As Integer
        Dim nNumColumns As Integer
        Dim anNumBoxes() As Integer
        Dim oBoxes() As CPNFBox
        Dim nStartBar As Integer
        Dim nNumRows As Integer
        Dim anIndex()() As Single
        Dim anSignals() As Integer
        Dim oPatternData() As TypePatternData
        Dim oResultData() As TypePatternResult
        Dim nNumSigs As Integer
        Dim afOpen() As Single
        Dim afClose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim nIndex As Integer

        Dim fOpenClose_Upper As Single
        Dim fOpenClose_Lower As Single
        Dim fCandleSize As Single
        Dim fShadowSize As Single
        Dim ftopShadowSize As Single
        Dim fbottomShadowSize As Single
        Dim fAvgBodySize As Single
        Dim fAvgCandleSize As Single
        Dim fLow_lower As Single
        Dim fHigh_Upper As Single
        Dim fAvgTotalShadows As Single

        oPnFSeries.PointAndFigureData(onColumns, nColStart, oBoxes, nStartBar, anIndex)
        ' As in FindPatterns, zero for both the column start and the start bar ends the search
        ' with Nothing.
        If nColStart = 0 And nStartBar = 0 Then
            Return Nothing
        Else

            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

            ' Converts over the whole series, 0 to NumRec - 1, matching the range of the loop
            ' below.
            PnFToBar(oDirs, oBarArr, anSignals, onColumns, oBoxes, 0, oDP.NumRec - 1)

            ' The fixed start at 5 keeps the ArrTBO look-back in range. With five or fewer records
            ' the loop body never runs (For 5 To 4 with NumRec = 5) and oPatternData stays
            ' Nothing.
            For nIndex = 5 To oDP.NumRec - 1
                If oPnFDP.ArrTBO(nIndex) - oPnFDP.ArrTBO(nIndex - 5) <= 5 Then

                    ' Get the open/close/high/low series from the bar chart.
                    afOpen = oDP.ArrOpen
                    afClose = oDP.ArrClose
                    afHigh = oDP.ArrHigh
                    afLow = oDP.ArrLow

                    CandleMeasurements(afOpen, afClose, afHigh, afLow, fOpenClose_Lower, fOpenClose_Upper, fAvgBodySize, fAvgCandleSize, _
                                       fAvgTotalShadows, fLow_lower, fHigh_Upper, ftopShadowSize, fbottomShadowSize, fCandleSize, _
                                        fShadowSize, nIndex)

                    ' The bullish and bearish calls are in the same order and share the same
                    ' arrays as in FindPatterns, so both methods find the same records for the
                    ' same range.
                    TwoBarBullishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                               fLow_lower, fOpenClose_Upper, fCandleSize, fHigh_Upper, _
                                               msName, NumMeasurements, enuCandleType.HaramiBull, _
                                               oPatternData, oResultData, nNumSigs, False)

                    TwoBarBearishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                               fLow_lower, fOpenClose_Upper, fCandleSize, fHigh_Upper, _
                                               msName, NumMeasurements, enuCandleType.HaramiBear, _
                                               oPatternData, oResultData, nNumSigs, False)

                End If
            Next
            ' Returns the pattern data array here, not oResultData, so PlotAllPatterns receives
            ' the span and direction of each find.
            Return oPatternData
        End If
    End Function

    ''' <summary>
    ''' Draws every pattern found over the full series. It returns without drawing when there are no
    ''' records, or when FindAllPatterns gives Nothing or an empty array.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

        Dim aoPatterns() As TypePatternData = FindAllPatterns(oDP, oIndicatorLib)

        If aoPatterns Is Nothing OrElse aoPatterns.Length = 0 Then Exit Sub

        Dim nPattern As Integer
        Dim nSide As Integer
        Dim fHigh, fLow As Single
        Dim nHighOffset As Integer
        Dim nLowOffset As Integer

        For nPattern = 0 To aoPatterns.Length - 1
            With aoPatterns(nPattern)
                ' nSide is 1 for ePositive and 0 for any other direction. That selects the lime
                ' green "Longs" settings or the red "Shorts" settings from the constructor.
                nSide = CInt(IIf(.nDirection = enuSignalSign.ePositive, 1, 0))
                ' Given the pattern's record span, this fills fHigh and fLow, which become the
                ' rectangle's top and bottom.
                GetExtremes(oDP, .nStartRec, .nEndRec, fHigh, fLow, nLowOffset, nHighOffset)

                ' The rectangle runs from the pattern's first to last record. Note the argument
                ' order: low before high.
                oPlot.PlotPriceEngulfRect(.nStartRec, .nEndRec, fLow, fHigh, manLineColor(nSide), manLineStyle(nSide), manLineWidth(nSide))
            End With
        Next

    End Sub

    ''' <summary>
    ''' Draws one given result. Only tResult.nDirection is read, so the records covered come from
    ''' nStartRec and nEndRec, not from tResult.
    ''' </summary>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
                                                ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

        Dim nSide As Integer = CInt(IIf(tResult.nDirection = enuSignalSign.ePositive, 1, 0))
        Dim fHigh, fLow As Single
        Dim nHighOffset As Integer
        Dim nLowOffset As Integer


        GetExtremes(oDP, nStartRec, nEndRec, fHigh, fLow, nLowOffset, nHighOffset)
        oPlot.PlotPriceEngulfRect(nStartRec, nEndRec, fLow, fHigh, manLineColor(nSide), manLineStyle(nSide), manLineWidth(nSide))

    End Sub

    ''' <summary>
    ''' Reports no parameter as editable, for any nIndex.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterEditable(nIndex As Integer) As Boolean
        Get
            Return False
        End Get

    End Property

#Region "CalculateSystemMeasurements and SystemSignalCalculations"
    ''' <summary>
    ''' Returns Nothing for any range, data source and index.
    ''' </summary>
    Public Overrides Function CalculateSystemMeasurements(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
        Return Nothing
    End Function
#End Region

End Class
''' <summary>
''' One bar candle patterns, bullish and bearish.
''' </summary>

Public Class CPatternCandleHMR
    Inherits CPatternBase
    ''' <summary>
    ''' Same parameters, limits, outputs, colours, measurements and strength settings as
    ''' CPatternCandleHAM; only the code passed to InitializeDescription differs.
    ''' </summary>
    Public Sub New()
        Dim oParamNames As String() = New String() {"Box size", "Reversal boxes"}
        Dim onamTypes As enuParamType() = New enuParamType() {enuParamType.eSingle, enuParamType.eInteger}
        Dim oafDefault As Single() = New Single() {0.2F, 3}
        Dim oafMin As Single() = New Single() {0.01F, 1}
        Dim oafMax As Single() = New Single() {100, 100}
        Dim osOutputNames As String() = New String() {"Shorts", "Longs"}
        Dim onamColor As Color() = New Color() {Color.Red, Color.LimeGreen}
        Dim onamStyle As enuLineStyle() = New enuLineStyle(1) {}
        Dim onamWidth As Short() = New Short() {1, 1}
        Dim osMeasurements As String() = New String() {"Type", "Shape", "Size", "Bar Increment"}
        Dim oanThresholds As Integer() = New Integer() {1, 3, 6, 8, 10}
        Dim oafDefaults As Single() = New Single() {0, 1, 2, 4, 5}
        Dim osDescription As String = "Candlestick patterns were first used by the Japanese to illustrate changes in supply and demand.  " _
           & "These patterns are made up of one to five bars of data and indicate a shift in market psychology."

        InitializeParameters(2, oParamNames, onamTypes, oafDefault)
        InitializeParameterDisplaySettings(oafMin, oafMax)
        InitializeDisplaySettings(2, osOutputNames, onamColor, onamStyle, onamWidth)
        InitializeDescription(0, "Candles", "CNHMR", osDescription)
        InitializeSystemMeasurements(osMeasurements.Length, osMeasurements)
        InitializeDefaultStrengthSettings(oanThresholds, oafDefaults)

    End Sub
    ''' <summary>
    ''' Same rule as the other classes: box size and reversal boxes must both be above zero,
    ''' otherwise the message is set and False is returned.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) > 0 And mafParamValue(1) > 0 Then
            Return True
        Else
            sErrorDescription = "Not all parameters are set!"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Description text comes from modPatternUtils.GetDescription for the given key.
    ''' </summary>
    Default Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            Return modPatternUtils.GetDescription(sKey)
        End Get
    End Property
    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Return "Dummy Description"
    End Function

    ''' <summary>
    ''' One code, "All", with GetPatternCodeFromKey returning keys unchanged.
    ''' </summary>
    Public Overrides Function GetAllPatternCodes() As String()
        Return New String() {"All"}
    End Function
    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        Return sKey
    End Function
    ''' <summary>
    ''' Uses the same point-and-figure preparation, record range and ArrTBO filter as
    ''' CPatternCandleHAM.FindPatterns. Each qualifying record goes to the one-bar routines instead
    ''' of the two-bar ones.
    ''' </summary>
    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atPrevResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()
        Dim oPnFDP As COTDPBase = DirectCast(oDP, COTDPBase)

        ' Settings are built as in the other classes: a fixed 2, box size, reversal boxes rounded
        ' by CInt, then mnNumBarsToRun.
        Dim afSettings As Single() = New Single() {2, Me.mafParamValue(0), CInt(mafParamValue(1)), Me.mnNumBarsToRun}
        Dim oPnFSeries As CCalculationsBase = oPnFDP.GetDPCalculation(enuDPCalculationType.CndNFBullish, enuTerm.Long, afSettings)

        Dim oDirs() As enuDirection
        Dim oBarArr() As Integer
        Dim onColumns() As CPNFColumn
        Dim nColStart As Integer
        Dim nNumColumns As Integer
        Dim anNumBoxes() As Integer
        Dim oBoxes() As CPNFBox
        Dim nStartBar As Integer
        Dim nNumRows As Integer
        Dim anIndex()() As Single
        Dim anSignals() As Integer
        Dim oPatternData() As TypePatternData
        Dim oResultData() As TypePatternResult
        Dim nNumSigs As Integer
        Dim afOpen() As Single
        Dim afClose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single

        Dim fOpenClose_Upper As Single
        Dim fOpenClose_Lower As Single
        Dim fCandleSize As Single
        Dim fShadowSize As Single
        Dim ftopShadowSize As Single
        Dim fbottomShadowSize As Single
        Dim fAvgBodySize As Single
        Dim fAvgCandleSize As Single
        Dim fLow_lower As Single
        Dim fHigh_Upper As Single
        Dim fAvgTotalShadows As Single

        ' Zero for both nColStart and nStartBar returns Nothing before any record is checked.
        oPnFSeries.PointAndFigureData(onColumns, nColStart, oBoxes, nStartBar, anIndex)
        If nColStart = 0 And nStartBar = 0 Then
            Return Nothing
        Else

            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

            ' Directions are built from record 0 up to nEndRec, not from nStartRec.
            PnFToBar(oDirs, oBarArr, anSignals, onColumns, oBoxes, 0, nEndRec)

            ' The loop never starts below record 5, so the five-record ArrTBO look-back stays in
            ' range.
            For nIndex As Integer = System.Math.Max(nStartRec, 5) To nEndRec
                ' Same at-most-5 rise in ArrTBO over five records as the two-bar classes. For
                ' example, 10 then 15 qualifies, while 10 then 16 does not.
                If oPnFDP.ArrTBO(nIndex) - oPnFDP.ArrTBO(nIndex - 5) <= 5 Then

                    ' Get the open/close/high/low series from the bar chart.
                    afOpen = oDP.ArrOpen
                    afClose = oDP.ArrClose
                    afHigh = oDP.ArrHigh
                    afLow = oDP.ArrLow

                    ' Measurements have to be taken for nIndex before the one-bar calls read them.
                    CandleMeasurements(afOpen, afClose, afHigh, afLow, fOpenClose_Lower, fOpenClose_Upper, fAvgBodySize, fAvgCandleSize, _
                                       fAvgTotalShadows, fLow_lower, fHigh_Upper, ftopShadowSize, fbottomShadowSize, fCandleSize, _
                                        fShadowSize, nIndex)

                    ' The one-bar bullish call gets the lower body edge, lower shadow size and
                    ' lowest low, and has no candle type argument, unlike the two-bar calls.
                    OneBarBullishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                              fLow_lower, msName, NumMeasurements, oPatternData, oResultData, nNumSigs, False)
                    ' The bearish one-bar check runs second on the same record with the same
                    ' inputs, adding to the same arrays and count.
                    OneBarBearishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                               fLow_lower, msName, NumMeasurements, oPatternData, oResultData, nNumSigs, False)


                End If
            Next
            ' Returns the accumulated result array, or Nothing if no one-bar call assigned it.
            Return oResultData
        End If
    End Function
    ''' <summary>
    ''' Full-series version of FindPatterns for this class, returning pattern data for plotting.
    ''' </summary>
    Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
        Dim oPnFDP As COTDPBase = DirectCast(oDP, COTDPBase)

        Dim afSettings As Single() = New Single() {2, Me.mafParamValue(0), CInt(mafParamValue(1)), Me.mnNumBarsToRun}
        Dim oPnFSeries As CCalculationsBase = oPnFDP.GetDPCalculation(enuDPCalculationType.CndNFBullish, enuTerm.Long, afSettings)

        Dim oDirs() As enuDirection
        Dim oBarArr() As Integer
        Dim onColumns() As CPNFColumn
        Dim nColStart As Integer
        Dim nNumColumns As Integer
        Dim anNumBoxes() As Integer
        Dim oBoxes() As CPNFBox
        Dim nStartBar As Integer
        Dim nNumRows As Integer
        Dim anIndex()() As Single
        Dim anSignals() As Integer
        Dim oPatternData() As TypePatternData
        Dim oResultData() As TypePatternResult
        Dim nNumSigs As Integer
        Dim afOpen() As Single
        Dim afClose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim nIndex As Integer

        Dim fOpenClose_Upper As Single
        Dim fOpenClose_Lower As Single
        Dim fCandleSize As Single
        Dim fShadowSize As Single
        Dim ftopShadowSize As Single
        Dim fbottomShadowSize As Single
        Dim fAvgBodySize As Single
        Dim fAvgCandleSize As Single
        Dim fLow_lower As Single
        Dim fHigh_Upper As Single
        Dim fAvgTotalShadows As Single

        oPnFSeries.PointAndFigureData(onColumns, nColStart, oBoxes, nStartBar, anIndex)
        If nColStart = 0 And nStartBar = 0 Then
            Return Nothing
        Else

            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

            ' Converts the whole series so every record visited below has a direction.
            PnFToBar(oDirs, oBarArr, anSignals, onColumns, oBoxes, 0, oDP.NumRec - 1)

            ' Fewer than six records means no pass at all and a Nothing result.
            For nIndex = 5 To oDP.NumRec - 1
                If oPnFDP.ArrTBO(nIndex) - oPnFDP.ArrTBO(nIndex - 5) <= 5 Then

                    ' Get the open/close/high/low series from the bar chart.
                    afOpen = oDP.ArrOpen
                    afClose = oDP.ArrClose
                    afHigh = oDP.ArrHigh
                    afLow = oDP.ArrLow

                    CandleMeasurements(afOpen, afClose, afHigh, afLow, fOpenClose_Lower, fOpenClose_Upper, fAvgBodySize, fAvgCandleSize, _
                                       fAvgTotalShadows, fLow_lower, fHigh_Upper, ftopShadowSize, fbottomShadowSize, fCandleSize, _
                                        fShadowSize, nIndex)

                    ' Same one-bar calls and order as in FindPatterns, so both methods agree on
                    ' which records produce patterns.
                    OneBarBullishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                               fLow_lower, msName, NumMeasurements, oPatternData, oResultData, nNumSigs, False)
                    OneBarBearishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                              fLow_lower, msName, NumMeasurements, oPatternData, oResultData, nNumSigs, False)


                End If
            Next
            ' Returns the data array that PlotAllPatterns walks.
            Return oPatternData
        End If
    End Function


    ''' <summary>
    ''' Draws every pattern over the full series, skipping the work when there are no records or no
    ''' patterns.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

        Dim aoPatterns() As TypePatternData = FindAllPatterns(oDP, oIndicatorLib)

        If aoPatterns Is Nothing OrElse aoPatterns.Length = 0 Then Exit Sub

        Dim nPattern As Integer
        Dim nSide As Integer
        Dim fHigh, fLow As Single
        Dim nHighOffset As Integer
        Dim nLowOffset As Integer

        For nPattern = 0 To aoPatterns.Length - 1
            With aoPatterns(nPattern)
                ' Positive direction selects output 1 ("Longs"); anything else selects output 0
                ' ("Shorts").
                nSide = CInt(IIf(.nDirection = enuSignalSign.ePositive, 1, 0))
                ' Fills fHigh and fLow for the pattern's record span, giving the rectangle's
                ' vertical extent.
                GetExtremes(oDP, .nStartRec, .nEndRec, fHigh, fLow, nLowOffset, nHighOffset)

                oPlot.PlotPriceEngulfRect(.nStartRec, .nEndRec, fLow, fHigh, manLineColor(nSide), manLineStyle(nSide), manLineWidth(nSide))
            End With
        Next

    End Sub

    ''' <summary>
    ''' Draws the single result over the caller's record span, coloured by the result's direction.
    ''' </summary>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
                                                ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

        ' 1 for ePositive, otherwise 0, matching the output order set in the constructor.
        Dim nSide As Integer = CInt(IIf(tResult.nDirection = enuSignalSign.ePositive, 1, 0))
        Dim fHigh, fLow As Single
        Dim nHighOffset As Integer
        Dim nLowOffset As Integer


        GetExtremes(oDP, nStartRec, nEndRec, fHigh, fLow, nLowOffset, nHighOffset)
        oPlot.PlotPriceEngulfRect(nStartRec, nEndRec, fLow, fHigh, manLineColor(nSide), manLineStyle(nSide), manLineWidth(nSide))

    End Sub

    ''' <summary>
    ''' No parameter is reported as editable.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterEditable(nIndex As Integer) As Boolean
        Get
            Return False
        End Get

    End Property

#Region "CalculateSystemMeasurements and SystemSignalCalculations"
    ''' <summary>
    ''' Returns Nothing whatever arguments are given.
    ''' </summary>
    Public Overrides Function CalculateSystemMeasurements(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
        Return Nothing
    End Function
#End Region

End Class
''' <summary>
''' Inverted Hammer (bullish) and Shooting Star (bearish) patterns.
''' </summary>
Public Class CPatternCandleIHM
    Inherits CPatternBase
    ''' <summary>
    ''' Same setup as the other two classes apart from the code given to InitializeDescription.
    ''' </summary>
    Public Sub New()
        Dim oParamNames As String() = New String() {"Box size", "Reversal boxes"}
        Dim onamTypes As enuParamType() = New enuParamType() {enuParamType.eSingle, enuParamType.eInteger}
        Dim oafDefault As Single() = New Single() {0.2F, 3}
        Dim oafMin As Single() = New Single() {0.01F, 1}
        Dim oafMax As Single() = New Single() {100, 100}
        Dim osOutputNames As String() = New String() {"Shorts", "Longs"}
        Dim onamColor As Color() = New Color() {Color.Red, Color.LimeGreen}
        Dim onamStyle As enuLineStyle() = New enuLineStyle(1) {}
        Dim onamWidth As Short() = New Short() {1, 1}
        Dim osMeasurements As String() = New String() {"Type", "Shape", "Size", "Bar Increment"}
        Dim oanThresholds As Integer() = New Integer() {1, 3, 6, 8, 10}
        Dim oafDefaults As Single() = New Single() {0, 1, 2, 4, 5}
        Dim osDescription As String = "Candlestick patterns were first used by the Japanese to illustrate changes in supply and demand.  " _
           & "These patterns are made up of one to five bars of data and indicate a shift in market psychology."

        InitializeParameters(2, oParamNames, onamTypes, oafDefault)
        InitializeParameterDisplaySettings(oafMin, oafMax)
        InitializeDisplaySettings(2, osOutputNames, onamColor, onamStyle, onamWidth)
        InitializeDescription(0, "Candles", "CNIHM", osDescription)
        InitializeSystemMeasurements(osMeasurements.Length, osMeasurements)
        InitializeDefaultStrengthSettings(oanThresholds, oafDefaults)

    End Sub
    ''' <summary>
    ''' Both parameters must be above zero; for example, a box size of 0 fails even with a valid
    ''' reversal.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) > 0 And mafParamValue(1) > 0 Then
            Return True
        Else
            sErrorDescription = "Not all parameters are set!"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Key lookup is delegated to modPatternUtils.GetDescription.
    ''' </summary>
    Default Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            Return modPatternUtils.GetDescription(sKey)
        End Get
    End Property
    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Return "Dummy Description"
    End Function

    ''' <summary>
    ''' One code, "All"; codes and keys are the same strings.
    ''' </summary>
    Public Overrides Function GetAllPatternCodes() As String()
        Return New String() {"All"}
    End Function
    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        Return sKey
    End Function
    ''' <summary>
    ''' Same steps as CPatternCandleHAM.FindPatterns, but it asks the two-bar routines for the
    ''' InvertedHammer type on the bullish side and the ShootingStar type on the bearish side.
    ''' </summary>
    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atPrevResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()
        ' Raises InvalidCastException if oDP is not a COTDPBase.
        Dim oPnFDP As COTDPBase = DirectCast(oDP, COTDPBase)

        ' A reversal of 3.6 would be rounded by CInt to 4 before it reaches the calculation.
        Dim afSettings As Single() = New Single() {2, Me.mafParamValue(0), CInt(mafParamValue(1)), Me.mnNumBarsToRun}
        Dim oPnFSeries As CCalculationsBase = oPnFDP.GetDPCalculation(enuDPCalculationType.CndNFBullish, enuTerm.Long, afSettings)

        Dim oDirs() As enuDirection
        Dim oBarArr() As Integer
        Dim onColumns() As CPNFColumn
        Dim nColStart As Integer
        Dim nNumColumns As Integer
        Dim anNumBoxes() As Integer
        Dim oBoxes() As CPNFBox
        Dim nStartBar As Integer
        Dim nNumRows As Integer
        Dim anIndex()() As Single
        Dim anSignals() As Integer
        Dim oPatternData() As TypePatternData
        Dim oResultData() As TypePatternResult
        Dim nNumSigs As Integer
        Dim afOpen() As Single
        Dim afClose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single

        Dim fOpenClose_Upper As Single
        Dim fOpenClose_Lower As Single
        Dim fCandleSize As Single
        Dim fShadowSize As Single
        Dim ftopShadowSize As Single
        Dim fbottomShadowSize As Single
        Dim fAvgBodySize As Single
        Dim fAvgCandleSize As Single
        Dim fLow_lower As Single
        Dim fHigh_Upper As Single
        Dim fAvgTotalShadows As Single

        ' Both starts at zero end the search with Nothing.
        oPnFSeries.PointAndFigureData(onColumns, nColStart, oBoxes, nStartBar, anIndex)
        If nColStart = 0 And nStartBar = 0 Then
            Return Nothing
        Else

            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

            ' Directions are built over records 0 to nEndRec, covering the look-back before
            ' nStartRec.
            PnFToBar(oDirs, oBarArr, anSignals, onColumns, oBoxes, 0, nEndRec)

            ' Records below 5 are never checked, since each check reads ArrTBO five records back.
            For nIndex As Integer = System.Math.Max(nStartRec, 5) To nEndRec
                ' A record is checked only if ArrTBO rose by at most 5 over five records.
                If oPnFDP.ArrTBO(nIndex) - oPnFDP.ArrTBO(nIndex - 5) <= 5 Then

                    ' Get the open/close/high/low series from the bar chart.
                    afOpen = oDP.ArrOpen
                    afClose = oDP.ArrClose
                    afHigh = oDP.ArrHigh
                    afLow = oDP.ArrLow

                    ' Measures record nIndex before both pattern calls use the results.
                    CandleMeasurements(afOpen, afClose, afHigh, afLow, fOpenClose_Lower, fOpenClose_Upper, fAvgBodySize, fAvgCandleSize, _
                                       fAvgTotalShadows, fLow_lower, fHigh_Upper, ftopShadowSize, fbottomShadowSize, fCandleSize, _
                                        fShadowSize, nIndex)

                    ' Same two-bar bullish routine as the Harami class, here with the
                    ' InvertedHammer type; its finds go into the shared arrays first.
                    TwoBarBullishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                               fLow_lower, fOpenClose_Upper, fCandleSize, fHigh_Upper, _
                                               msName, NumMeasurements, enuCandleType.InvertedHammer, _
                                               oPatternData, oResultData, nNumSigs, False)

                    ' Same two-bar bearish routine, with the ShootingStar type, appending after
                    ' any bullish find for the same record.
                    TwoBarBearishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                               fLow_lower, fOpenClose_Upper, fCandleSize, fHigh_Upper, _
                                               msName, NumMeasurements, enuCandleType.ShootingStar, _
                                               oPatternData, oResultData, nNumSigs, False)

                End If
            Next
            ' Returns the results gathered over the range, or Nothing if none were assigned.
            Return oResultData
        End If
    End Function
    ''' <summary>
    ''' Scans the whole series for the same two candle types and returns the pattern data used for
    ''' plotting.
    ''' </summary>
    Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
        Dim oPnFDP As COTDPBase = DirectCast(oDP, COTDPBase)

        Dim afSettings As Single() = New Single() {2, Me.mafParamValue(0), CInt(mafParamValue(1)), Me.mnNumBarsToRun}
        Dim oPnFSeries As CCalculationsBase = oPnFDP.GetDPCalculation(enuDPCalculationType.CndNFBullish, enuTerm.Long, afSettings)

        Dim oDirs() As enuDirection
        Dim oBarArr() As Integer
        Dim onColumns() As CPNFColumn
        Dim nColStart As Integer
        Dim nNumColumns As Integer
        Dim anNumBoxes() As Integer
        Dim oBoxes() As CPNFBox
        Dim nStartBar As Integer
        Dim nNumRows As Integer
        Dim anIndex()() As Single
        Dim anSignals() As Integer
        Dim oPatternData() As TypePatternData
        Dim oResultData() As TypePatternResult
        Dim nNumSigs As Integer
        Dim afOpen() As Single
        Dim afClose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim nIndex As Integer

        Dim fOpenClose_Upper As Single
        Dim fOpenClose_Lower As Single
        Dim fCandleSize As Single
        Dim fShadowSize As Single
        Dim ftopShadowSize As Single
        Dim fbottomShadowSize As Single
        Dim fAvgBodySize As Single
        Dim fAvgCandleSize As Single
        Dim fLow_lower As Single
        Dim fHigh_Upper As Single
        Dim fAvgTotalShadows As Single

        oPnFSeries.PointAndFigureData(onColumns, nColStart, oBoxes, nStartBar, anIndex)
        If nColStart = 0 And nStartBar = 0 Then
            Return Nothing
        Else

            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

            ' Conversion spans the full series to match the loop.
            PnFToBar(oDirs, oBarArr, anSignals, onColumns, oBoxes, 0, oDP.NumRec - 1)

            ' With five or fewer records the loop does not run and Nothing is returned.
            For nIndex = 5 To oDP.NumRec - 1
                If oPnFDP.ArrTBO(nIndex) - oPnFDP.ArrTBO(nIndex - 5) <= 5 Then

                    ' Get the open/close/high/low series from the bar chart.
                    afOpen = oDP.ArrOpen
                    afClose = oDP.ArrClose
                    afHigh = oDP.ArrHigh
                    afLow = oDP.ArrLow

                    CandleMeasurements(afOpen, afClose, afHigh, afLow, fOpenClose_Lower, fOpenClose_Upper, fAvgBodySize, fAvgCandleSize, _
                                       fAvgTotalShadows, fLow_lower, fHigh_Upper, ftopShadowSize, fbottomShadowSize, fCandleSize, _
                                        fShadowSize, nIndex)

                    ' Bullish InvertedHammer check first, then the bearish ShootingStar check, as
                    ' in FindPatterns.
                    TwoBarBullishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                               fLow_lower, fOpenClose_Upper, fCandleSize, fHigh_Upper, _
                                               msName, NumMeasurements, enuCandleType.InvertedHammer, _
                                               oPatternData, oResultData, nNumSigs, False)

                    TwoBarBearishPatterns(nIndex, oDP, oDirs, fOpenClose_Lower, fbottomShadowSize, _
                                               fLow_lower, fOpenClose_Upper, fCandleSize, fHigh_Upper, _
                                               msName, NumMeasurements, enuCandleType.ShootingStar, _
                                               oPatternData, oResultData, nNumSigs, False)

                End If
            Next
            ' The data array, with the span and direction of each find, is returned.
            Return oPatternData
        End If
    End Function

    ''' <summary>
    ''' Draws a rectangle for every pattern found, or nothing when the series or the pattern list is
    ''' empty.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

        Dim aoPatterns() As TypePatternData = FindAllPatterns(oDP, oIndicatorLib)

        If aoPatterns Is Nothing OrElse aoPatterns.Length = 0 Then Exit Sub

        Dim nPattern As Integer
        Dim nSide As Integer
        Dim fHigh, fLow As Single
        Dim nHighOffset As Integer
        Dim nLowOffset As Integer

        For nPattern = 0 To aoPatterns.Length - 1
            With aoPatterns(nPattern)
                ' nSide picks lime green for positive finds and red for all others.
                nSide = CInt(IIf(.nDirection = enuSignalSign.ePositive, 1, 0))
                GetExtremes(oDP, .nStartRec, .nEndRec, fHigh, fLow, nLowOffset, nHighOffset)

                ' The rectangle spans the pattern's records and the price range found by
                ' GetExtremes.
                oPlot.PlotPriceEngulfRect(.nStartRec, .nEndRec, fLow, fHigh, manLineColor(nSide), manLineStyle(nSide), manLineWidth(nSide))
            End With
        Next

    End Sub

    ''' <summary>
    ''' Only the direction comes from tResult; the span comes from the two record arguments.
    ''' </summary>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
                                                ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

        Dim nSide As Integer = CInt(IIf(tResult.nDirection = enuSignalSign.ePositive, 1, 0))
        Dim fHigh, fLow As Single
        Dim nHighOffset As Integer
        Dim nLowOffset As Integer


        ' Finds the high and low over the given span before drawing.
        GetExtremes(oDP, nStartRec, nEndRec, fHigh, fLow, nLowOffset, nHighOffset)
        oPlot.PlotPriceEngulfRect(nStartRec, nEndRec, fLow, fHigh, manLineColor(nSide), manLineStyle(nSide), manLineWidth(nSide))

    End Sub

    ''' <summary>
    ''' Reports every parameter as not editable.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterEditable(nIndex As Integer) As Boolean
        Get
            Return False
        End Get

    End Property

#Region "CalculateSystemMeasurements and SystemSignalCalculations"
    ''' <summary>
    ''' Returns Nothing for any arguments.
    ''' </summary>
    Public Overrides Function CalculateSystemMeasurements(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
        Return Nothing
    End Function
#End Region

End Class
