' Searches price bars for belt-hold candlestick patterns only and draws each as a rectangle.
' Parameters, validation, descriptions and plotting are set up the same way as in the general
' candle class. The search loops run the same point-and-figure reversal step and the same per-bar
' candle measurements, then call only the three-bar bullish and bearish detectors, restricted to
' enuCandleType.BeltHoldBull and BeltHoldBear with False as the last argument. FindPatterns
' returns result records for a range of records; FindAllPatterns returns pattern data for the
' whole series, and PlotAllPatterns draws it in lime green for bullish patterns and red otherwise.
Imports CallaRo

Public Class CPatternCandleBH
        Inherits CPatternBase

    Sub New()

        ' Box size (numeric, default 0.2) and reversal boxes (integer, default 3) are read by
        ' position as mafParamValue(0) and mafParamValue(1) when building the point-and-figure
        ' arguments.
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

        ' Slot 1 (Longs, lime green) is used for bullish patterns and slot 0 (Shorts, red) for all
        ' others. LStyles stays at its default values.
        Dim LDisplayNames(1) As String
        LDisplayNames(0) = "Shorts" : LDisplayNames(1) = "Longs"
        Dim LColors(1) As System.Drawing.Color
        LColors(0) = System.Drawing.Color.Red : LColors(1) = System.Drawing.Color.LimeGreen
        Dim LStyles(1) As enuLineStyle

        Dim LLineWidths() As Short = {1, 1}
        InitializeDisplaySettings(2, LDisplayNames, LColors, LStyles, LLineWidths)

        ' The short code "CNBH" is the only registration value that differs from the general
        ' candle class.
        InitializeDescription(0, "Candles", "CNBH", "Candlestick patterns were first used by the Japanese to illustrate changes in supply and demand.  These patterns are made up of one to five bars of data and indicate a shift in market psychology.")

        Dim LSNames() As String = {"Type", "Shape", "Size", "Bar Increment"}
        InitializeSystemMeasurements(LSNames.Length(), LSNames)

        Dim Duration() As Integer = {1, 3, 6, 8, 10} 'filter duration
        Dim PctChangeRequired() As Single = {0, 1, 2, 4, 5} 'filter strength
        InitializeDefaultStrengthSettings(Duration, PctChangeRequired)
    End Sub

    ''' <summary>
    ''' Both parameters must be above zero. A reversal value such as 0.3 passes, yet CInt later
    ''' rounds it to 0 in the search methods.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) > 0 And mafParamValue(1) > 0 Then
            ValidParameters = True
        Else
            sErrorDescription = "Not all parameters are set!"
            Return False
        End If
    End Function

    Default Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            PatternDescription = modPatternUtils.GetDescription(sKey)
        End Get
    End Property

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        PatternDescriptionFromCode = "Dummy Description"
    End Function

    ''' <summary>
    ''' A single code, "All", is exposed, and keys pass through GetPatternCodeFromKey unchanged.
    ''' </summary>
    Public Overrides Function GetAllPatternCodes() As String()
        Return {"All"}
    End Function

    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        GetPatternCodeFromKey = sKey
    End Function

    ''' <summary>
    ''' Scans bars from the larger of nStartRec and 5 up to nEndRec, collecting only belt-hold
    ''' results, and returns the result array. It returns Nothing if the point-and-figure
    ''' calculation yields neither boxes nor columns, or if NumRec is 0.
    ''' </summary>
    Public Overrides Function FindPatterns(ByVal oDP As SolnoRex, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atPrevResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()

        Dim atPattern() As TypePatternData
        Dim atResult() As TypePatternResult = Nothing
        Dim nResultCount As Integer
        Dim aDir() As enuDirection
        Dim anX1() As Integer
        Dim anX2() As Integer

        ' A fixed 2.0 comes first, then box size, then reversal boxes rounded by CInt (2.5 becomes
        ' 2), then mnNumBarsToRun.
        Dim LParameters(3) As Single
        LParameters(0) = 2.0
        LParameters(1) = mafParamValue(0)
        LParameters(2) = CInt(mafParamValue(1))
        LParameters(3) = mnNumBarsToRun

        Dim oCalculations As CCalculationsBase
        ' The cast to COTDPBase happens here, before the provider checks a few lines below.
        oCalculations = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.dpcPnFReversal, enuTerm.Intermediate, LParameters)
        Dim aoPnFColumns() As CPNFColumn
        Dim aoAllPnFBoxes() As CPNFBox
        Dim nNumBoxes As Integer
        Dim nNumPnFColumns As Integer
        Dim afPnFLogic()() As Single
        oCalculations.PointAndFigureData(aoPnFColumns, nNumBoxes, aoAllPnFBoxes, nNumPnFColumns, afPnFLogic)
        ' The search continues if either the box count or the column count is non-zero.
        If nNumBoxes = 0 And nNumPnFColumns = 0 Then Exit Function
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Function
        ' Per-bar direction data is built from record 0 to nEndRec and passed to both detectors.
        PnFToBar(aDir, anX1, anX2, aoPnFColumns, aoAllPnFBoxes, 0, nEndRec)

        ' The start is held at 5 or higher because ArrTBO is read five records back; nStartRec = 0
        ' therefore starts at 5.
        Dim lStart As Integer = Math.Max(nStartRec, 5)
        For lPeriodCounter As Integer = lStart To nEndRec
            ' Skips a bar when ArrTBO rises by more than 5 across five bars; a rise from 10 to 16
            ' is skipped, and a rise from 10 to 15 is kept.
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

            ' All eleven measurements are computed even though the two detectors here use only
            ' some of them.
            CandleMeasurements(oDP.ArrOpen(), oDP.ArrClose(), oDP.ArrHigh(), oDP.ArrLow(), sngBody, sngDayRng, sngBdyPct, sngROFB, sngROSB, sngBodyMidPt, sngMidPt, sngRUSB, sngBdyClsePct, sngBdyOpnPct, sng1stPrvBody, lPeriodCounter)

            ' Only the belt-hold type is tested, and False is passed as the final argument.
            ThreeBarBullishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngMidPt, sngBdyPct, sngRUSB, msName, NumMeasurements, enuCandleType.BeltHoldBull, atPattern, atResult, nResultCount, False)

            ' The bearish call takes the same first argument set as the bullish one and uses
            ' BeltHoldBear.
            ThreeBarBearishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngMidPt, sngBdyPct, sngRUSB, msName, NumMeasurements, enuCandleType.BeltHoldBear, atPattern, atResult, nResultCount, False)

        Next

        ' Returns the result records; atPattern is filled by the same calls and is returned by
        ' FindAllPatterns.
        Return atResult
    End Function


    ''' <summary>
    ''' Same belt-hold search over the whole series, with the per-bar conversion from 0 to NumRec -
    ''' 1, returning the pattern data drawn by PlotAllPatterns.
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

        ' Always starts at 5, so a series of five or fewer records makes no pass.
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

            ThreeBarBullishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngMidPt, sngBdyPct, sngRUSB, msName, NumMeasurements, enuCandleType.BeltHoldBull, atPattern, atResult, nResultCount, False)

            ThreeBarBearishPatterns(lPeriodCounter, oDP, aDir, sngBody, sngBdyClsePct, sngBodyMidPt, sngDayRng, sngMidPt, sngBdyPct, sngRUSB, msName, NumMeasurements, enuCandleType.BeltHoldBear, atPattern, atResult, nResultCount, False)

        Next

        ' Remains Nothing unless a detector fills it, and PlotAllPatterns exits when it is Nothing
        ' or empty.
        Return atPattern


    End Function

    ''' <summary>
    ''' Each belt-hold pattern becomes one rectangle from its start to end record, between the low
    ''' and high that GetExtremes returns for that span.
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
                ' A bullish direction picks slot 1 and any other direction picks slot 0.
                nCat = IIf(.nDirection = CPatternBase.enuSignalSign.Bullish, 1, 0)
                GetExtremes(oDP, .nStartRec, .nEndRec, sngHigh, sngLow, nX1, nX2)
                oPlot.PlotPriceEngulfRect(.nStartRec, .nEndRec, sngLow, sngHigh, manLineColor(nCat), manLineStyle(nCat), manLineWidth(nCat))
            End With
        Next
    End Sub

    ''' <summary>
    ''' Uses the caller's nStartRec and nEndRec for the span and reads only nDirection from tResult.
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
    ''' No parameter is editable, whatever the index.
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
