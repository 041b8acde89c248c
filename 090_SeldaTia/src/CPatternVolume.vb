' Detects volume climax and volume trend patterns by combining point-and-figure trend data with
' bar volume, and draws them on the price and volume panes. The constructor registers nine
' parameters with the base class. FindPatterns scans a record range and FindAllPatterns scans the
' whole series, and both follow the same steps: fetch point-and-figure columns and boxes, map them
' to per-bar arrays with PnFToBar, build volume averages with MovingAverageVolume, then look for a
' volume spike bar followed by a price break. Each hit goes through AddPattern, which fills the
' pattern and result records and names them with GetDescription. PlotAllPatterns reruns the full
' scan and draws every hit, while PlotSpecificPattern draws one given range.
Imports System.Drawing
Imports CallaRo

Public Class CPatternVolume
  Inherits CPatternBase

  ''' <summary>
  ''' One flag per parameter, in the same order as the parameter names in the constructor; only
  ''' Volume MA Period, Type and the two spike factors are set editable. NumUserParms and
  ''' ParameterEditable read these flags.
  ''' </summary>
  Public mabParmIsEditable() As Boolean
  Private mnNumUserEditable As Integer
  ''' <summary>
  ''' The values match the Type parameter list (0 All, 1 Climax Only, 2 Trend Only); the scanners
  ''' compare the rounded parameter against the raw numbers 1 and 2.
  ''' </summary>
  Private Enum enuVolumeType
    All
    ClimaxOnly
    TrendOnly
  End Enum

  Public Sub New()
    '------------------------------------------------------------------------------
    'Purpose:    Initialization code for this measurement
    '------------------------------------------------------------------------------
    Dim sParamName() As String = {"Climax boxes", "Trend boxes", "Confirmation bars", "Volume MA Period", "Box size", "Reversal box", "Type", "Min Volume Spike Factor", "Max Volume Spike Factor"}
    ' Each per-parameter array here has nine entries in the order of sParamName, from index 0
    ' (Climax boxes) to index 8 (Max Volume Spike Factor); the scanning code reads mafParamValue
    ' by these indices.
    Dim anParamType() As enuParamType = {enuParamType.maximum_bars_value, enuParamType.maximum_bars_value, enuParamType.maximum_bars_value, enuParamType.period_value, enuParamType.maximum_bars_value, enuParamType.maximum_bars_value, enuParamType.list_value, enuParamType.maximum_bars_value, enuParamType.maximum_bars_value}
    Dim asTypeList() As String = {"0 - All", "1 - Climax Only", "2 - Trend Only"}
    Dim anTypeValues() As Integer = {0, 1, 2}
    ' The defaults give 5 climax and 5 trend boxes, 1 confirmation bar, a 90-bar volume average,
    ' box size 1, a 3-box reversal, type All, and a spike window of 2.5 to 20 times the average.
    Dim afParamValueDefault() As Single = {5, 5, 1, 90, 1, 3, 0, 2.5, 20}
    Dim afParamIncrement() As Single = {1, 1, 1, 1, 0.01, 1, 0, 0.1, 0}
    Dim afParamMax() As Single = {100, 100, 100, 250, 100, 100, 2, 10, 100}
    Dim asSignalNames() As String = {"Shorts", "Longs"}
    Dim anSignalColor() As Color = {Color.Red, Color.LimeGreen}
    Dim anSignalStyle(1) As enuLineStyle
    Dim anSignalWidth() As Int16 = {1, 1}
    Dim sSystemMeasurement() As String = {"Type", "No of bars", "Size"}
    Dim anX1() As Integer = {1, 5, 8, 10, 13}
    Dim anScoreDefaults() As Single = {0, 1, 3, 4, 5}
    Dim sOverview As String = "Volume climax and trend patterns occur when a sudden increase in volume is observed. " & _
                              "They are powerful pattern to predict price reversals and continuation."

    mabParmIsEditable = {False, False, False, True, False, False, True, True, True}

    Dim abParamDisplay(8) As Boolean
    ' Only the Type parameter (index 6) carries a value list; every other entry takes Nothing and
    ' a count of 0.
    Dim asValueList()() As String = {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, asTypeList, Nothing, Nothing}
    Dim anValueList()() As Integer = {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, anTypeValues, Nothing, Nothing}
    Dim anValueCount() As Integer = {0, 0, 0, 0, 0, 0, asTypeList.Length, 0, 0}
    Dim abOptFixed(8) As Boolean
    Dim afOptFinish() As Single = {1, 1, 1, 10, 0.1, 1, 1, 0.5, 2.5}

    'Initialize the global variables
    InitializeDescription(206, "Volume", "VOL", sOverview)
    InitializeParameters(sParamName.Length, sParamName, anParamType, afParamValueDefault)
    InitializeParameterDisplaySettings(afParamIncrement, afParamMax, _
                                       abParamDisplay, anValueCount, anValueList, asValueList)
    InitializeDisplaySettings(asSignalNames.Length, asSignalNames, anSignalColor, anSignalStyle, anSignalWidth)
    InitializeSystemMeasurements(sSystemMeasurement.Length, sSystemMeasurement)
    InitializeDefaultStrengthSettings(anX1, anScoreDefaults)
    InitializeOptimization(afParamIncrement, afParamMax, afOptFinish, abOptFixed)

  End Sub

  ''' <summary>
  ''' Type (index 6) is left out of the check because 0 (All) is a legal value; every other
  ''' parameter must be positive.
  ''' </summary>
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
    '------------------------------------------------------------------------------
    'Purpose: Check the current parameter settings to be true
    '
    'Inputs:  sErrorDescription     Any error that occurs
    '
    'Returns: True if parameters are valid
    '------------------------------------------------------------------------------
    If mafParamValue(0) > 0 And mafParamValue(1) > 0 And mafParamValue(2) > 0 And mafParamValue(3) > 0 And mafParamValue(4) > 0 And mafParamValue(5) > 0 And mafParamValue(7) > 0 And mafParamValue(8) > 0 Then
      ValidParameters = True
      Exit Function
    Else
      ' The message is written only on failure; on success sErrorDescription keeps whatever the
      ' caller passed in.
      sErrorDescription = "Not all parameters are set!"
      ValidParameters = False
    End If
  End Function

  ''' <summary>
  ''' Delegates to GetDescription, so the fifth character of the key decides between Volume Trend
  ''' and Volume Climax.
  ''' </summary>
  Default Public Overloads Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
    Get
      PatternDescription = GetDescription(sKey)
    End Get
  End Property
  Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
    Return "Dummy Description"
  End Function

  ''' <summary>
  ''' Only one code, All, is offered, and GetPatternCodeFromKey uses a key directly as its code.
  ''' </summary>
  Public Overrides Function GetAllPatternCodes() As String()
    Return {"All"}
  End Function
  Public Overrides Function GetPatternCodeFromKey(sKey As String) As String
    Return sKey
  End Function

  ''' <summary>
  ''' Counts the True entries of mabParmIsEditable on every read; with the constructor's flags the
  ''' count is 4.
  ''' </summary>
  Public ReadOnly Property NumUserParms() As Integer
    Get
      Dim nIndex As Integer
      For nIndex = 0 To UBound(mabParmIsEditable)
        If mabParmIsEditable(nIndex) Then NumUserParms = NumUserParms + 1
      Next nIndex
    End Get
  End Property

  ''' <summary>
  ''' Scans records nStartRec to nEndRec with the same test as FindAllPatterns. It returns the
  ''' TypePatternResult array built by AddPattern, or Nothing when the point-and-figure data is
  ''' empty, there are no records, or no bar qualifies.
  ''' </summary>
  Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atPrevResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()
    Dim atPatterns() As TypePatternData
    Dim nPattern As Integer
    Dim atPattern As TypePatternResult()
    Dim nRec As Integer
    Dim anTrend() As enuDirection
    Dim anClx() As Integer
    Dim anBarsSinceRev() As Integer
    ' Calculation inputs are 1, the box size, the reversal box count rounded to an integer, and
    ' mnNumBarsToRun; FindAllPatterns builds the same array, so both scans see the same
    ' point-and-figure data.
    Dim afParam() As Single = {1, mafParamValue(4), CInt(mafParamValue(5)), mnNumBarsToRun}
    Dim oCalc As CCalculationsBase
    Dim oOTDP As COTDPBase
    Dim atColumn() As CPNFColumn
    Dim nNumColumns As Integer
    Dim atBox() As CPNFBox
    Dim nNumBoxes As Integer
    Dim afBoxSize()() As Single
    Dim afVol() As Single
    Dim afVolMA() As Single, afMaxVolume() As Single
    Dim nPointer As Integer
    Dim fVolumeSpike As Single

    ' The data provider is used through its COTDPBase type to request the point-and-figure
    ' calculation.
    oOTDP = oDP

    'the calculation type here combines price and time, 2 different systems in one.
    oCalc = oOTDP.GetDPCalculation(enuDPCalculationType.LastPriceMoveEx, enuTerm.Short_Term, afParam)
    oCalc.PointAndFigureData(atColumn, nNumColumns, atBox, nNumBoxes, afBoxSize)
    If nNumColumns = 0 And nNumBoxes = 0 Then Return Nothing
    If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
    ' PnFToBar fills anTrend, anClx and anBarsSinceRev; the scan below reads them by record number
    ' at the spike bar.
    PnFToBar(anTrend, anClx, anBarsSinceRev, atColumn, atBox, 0, nEndRec)

    'Calculate the trend and clx counts
    ReDim afVol(oDP.NumRec - 1)
    afVol = oDP.ArrVolume
    ' Averages start confirmation + 3 bars before nStartRec because the scan looks back to
    ' nPointer - 2 = nRec - confirmation - 3; MovingAverageVolume itself never starts below the MA
    ' period.
    MovingAverageVolume(System.Math.Max(0, nStartRec - CInt(mafParamValue(2)) - 3), nEndRec, afVol, afMaxVolume, afVolMA)

    ' This start bound keeps nPointer - 2 at or above the MA period, which is the first index
    ' MovingAverageVolume fills. With period 90 and 1 confirmation bar, nRec starts at 94,
    ' nPointer is 92 and the earliest average read is at 90.
    For nRec = System.Math.Max(nStartRec, CInt(mafParamValue(3)) + CInt(mafParamValue(2)) + 3) To nEndRec
      ' nPointer is the spike bar, which lies confirmation + 1 bars before the break bar nRec.
      nPointer = nRec - CInt(mafParamValue(2)) - 1
      ' The loop stops once fewer than the confirmation count of bars follow nRec in the data.
      If nRec + CInt(mafParamValue(2)) > oDP.NumRec - 1 Then Exit For

      ' The spike bar's volume must lie strictly between the min and max factors times its
      ' average. The two-bar average must rise across nPointer - 2, nPointer - 1 and nPointer, and
      ' the average at nPointer + 1 must exceed the one at nRec. When the average is 0, no volume
      ' can pass both bounds. When the confirmation count rounds to 0, nPointer + 1 equals nRec
      ' and the last test cannot pass.
      If afVol(nPointer) > mafParamValue(7) * afMaxVolume(nPointer) And afVol(nPointer) < mafParamValue(8) * afMaxVolume(nPointer) And afVolMA(nPointer - 2) < afVolMA(nPointer - 1) And afVolMA(nPointer - 1) < afVolMA(nPointer) And afVolMA(nPointer + 1) > afVolMA(nRec) Then
        ' Gives the spike size relative to the average: volume 300 over an average of 100 gives
        ' 2.0. The ElseIf chain below adds at most one pattern per bar, tested in the order climax
        ' buy, trend buy, climax sell, trend sell.
        fVolumeSpike = (afVol(nPointer) - afMaxVolume(nPointer)) / afMaxVolume(nPointer)
        'Add the shorts
        If anTrend(nPointer) = enuDirection.Up And anClx(nPointer) >= mafParamValue(0) And oDP.High(nRec) > oDP.High(nPointer) And CInt(mafParamValue(6)) <> 2 Then
          ' Reached when the spike bar is in an up trend with at least Climax boxes and the high
          ' at nRec exceeds the spike bar's high; a Type of 2 excludes it.
          AddPattern(atPatterns, atPattern, nPattern, oDP, nRec, enuSignalSign.Buy, fVolumeSpike, anBarsSinceRev, anClx, True)
          ' nPattern is the next free slot, and AddPattern grows the arrays to nPattern + 1
          ' entries, so the count must advance after every call.
          nPattern += 1
        ElseIf anTrend(nPointer) = enuDirection.Down And anClx(nPointer) >= mafParamValue(1) And oDP.High(nRec) > oDP.High(nPointer) And CInt(mafParamValue(6)) <> 1 Then
          ' A down trend with at least Trend boxes and a higher high gives a trend Buy; a Type of
          ' 1 excludes it.
          AddPattern(atPatterns, atPattern, nPattern, oDP, nRec, enuSignalSign.Buy, fVolumeSpike, anBarsSinceRev, anClx, False)
          nPattern += 1
        ElseIf anTrend(nPointer) = enuDirection.Down And anClx(nPointer) >= mafParamValue(0) And oDP.Low(nRec) < oDP.Low(nPointer) And CInt(mafParamValue(6)) <> 2 Then
          ' A down trend with at least Climax boxes and a lower low gives a climax Sell; a Type of
          ' 2 excludes it.
          AddPattern(atPatterns, atPattern, nPattern, oDP, nRec, enuSignalSign.Sell, fVolumeSpike, anBarsSinceRev, anClx, True)
          nPattern += 1
        ElseIf anTrend(nPointer) = enuDirection.Up And anClx(nPointer) >= mafParamValue(1) And oDP.Low(nRec) < oDP.Low(nPointer) And CInt(mafParamValue(6)) <> 1 Then
          ' An up trend with at least Trend boxes and a lower low gives a trend Sell; a Type of 1
          ' excludes it.
          AddPattern(atPatterns, atPattern, nPattern, oDP, nRec, enuSignalSign.Sell, fVolumeSpike, anBarsSinceRev, anClx, False)
          nPattern += 1
        End If
      End If
    Next
    ' Only the results array is returned, and it stays Nothing when no bar qualified.
    FindPatterns = atPattern
  End Function

  ''' <summary>
  ''' Runs the same scan as FindPatterns over every record but returns the TypePatternData array. It
  ''' passes a Nothing literal for the ByRef results argument, so the result records AddPattern
  ''' grows land in a temporary.
  ''' </summary>
  Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
    Dim atPatterns() As TypePatternData
    Dim nPattern As Integer
    Dim nRec As Integer
    Dim anTrend() As enuDirection
    Dim anClx() As Integer
    Dim anBarsSinceRev() As Integer
    Dim afParam() As Single = {1, mafParamValue(4), CInt(mafParamValue(5)), mnNumBarsToRun}
    Dim oCalc As CCalculationsBase
    Dim oOTDP As COTDPBase
    Dim atColumn() As CPNFColumn
    Dim nNumColumns As Integer
    Dim atBox() As CPNFBox
    Dim nNumBoxes As Integer
    Dim afBoxSize()() As Single
    Dim afVol() As Single
    Dim afVolMA() As Single, afMaxVolume() As Single
    Dim nPointer As Integer
    Dim fVolumeSpike As Single

    oOTDP = oDP

    'the calculation type here combines price and time, 2 different systems in one.
    oCalc = oOTDP.GetDPCalculation(enuDPCalculationType.LastPriceMoveEx, enuTerm.Short_Term, afParam)
    oCalc.PointAndFigureData(atColumn, nNumColumns, atBox, nNumBoxes, afBoxSize)
    If nNumColumns = 0 And nNumBoxes = 0 Then Return Nothing
    If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
    PnFToBar(anTrend, anClx, anBarsSinceRev, atColumn, atBox, 0, oDP.NumRec - 1)

    'Calculate the trend and clx counts

    ReDim afVol(oDP.NumRec - 1)
    afVol = oDP.ArrVolume
    ' Averages cover the whole series here, since the scan below starts at the earliest bar the
    ' look-back allows.
    MovingAverageVolume(0, oDP.NumRec - 1, afVol, afMaxVolume, afVolMA)

    For nRec = CInt(mafParamValue(3)) + CInt(mafParamValue(2)) + 3 To oDP.NumRec - 1
      nPointer = nRec - CInt(mafParamValue(2)) - 1

      If nRec + CInt(mafParamValue(2)) > oDP.NumRec - 1 Then
        Exit For
      End If

      If afVol(nPointer) > mafParamValue(7) * afMaxVolume(nPointer) And afVol(nPointer) < mafParamValue(8) * afMaxVolume(nPointer) And afVolMA(nPointer - 2) < afVolMA(nPointer - 1) And afVolMA(nPointer - 1) < afVolMA(nPointer) And afVolMA(nPointer + 1) > afVolMA(nRec) Then
        fVolumeSpike = (afVol(nPointer) - afMaxVolume(nPointer)) / afMaxVolume(nPointer)

        'Add the shorts
        If anTrend(nPointer) = enuDirection.Up And anClx(nPointer) >= mafParamValue(0) And oDP.High(nRec) > oDP.High(nPointer) And CInt(mafParamValue(6)) <> 2 Then
          AddPattern(atPatterns, Nothing, nPattern, oDP, nRec, enuSignalSign.Buy, fVolumeSpike, anBarsSinceRev, anClx, True)
          nPattern += 1
        ElseIf anTrend(nPointer) = enuDirection.Down And anClx(nPointer) >= mafParamValue(1) And oDP.High(nRec) > oDP.High(nPointer) And CInt(mafParamValue(6)) <> 1 Then
          AddPattern(atPatterns, Nothing, nPattern, oDP, nRec, enuSignalSign.Buy, fVolumeSpike, anBarsSinceRev, anClx, False)
          nPattern += 1
        ElseIf anTrend(nPointer) = enuDirection.Down And anClx(nPointer) >= mafParamValue(0) And oDP.Low(nRec) < oDP.Low(nPointer) And CInt(mafParamValue(6)) <> 2 Then
          AddPattern(atPatterns, Nothing, nPattern, oDP, nRec, enuSignalSign.Sell, fVolumeSpike, anBarsSinceRev, anClx, True)
          nPattern += 1
        ElseIf anTrend(nPointer) = enuDirection.Up And anClx(nPointer) >= mafParamValue(1) And oDP.Low(nRec) < oDP.Low(nPointer) And CInt(mafParamValue(6)) <> 1 Then
          AddPattern(atPatterns, Nothing, nPattern, oDP, nRec, enuSignalSign.Sell, fVolumeSpike, anBarsSinceRev, anClx, False)
          nPattern += 1
        End If
      End If
    Next
    ' Returns Nothing when no bar qualified.
    Return atPatterns
  End Function

  ''' <summary>
  ''' Each hit gets a rectangle around its price range and two volume lines that meet at nEndRec -
  ''' 2.
  ''' </summary>
  Public Overloads Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

    Dim atPatterns As TypePatternData()
    Dim nPattern As Integer
    Dim nDirection As Integer
    Dim fHigh As Single, fLow As Single
    Dim nHighRec As Integer, nLowRec As Integer

    If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

    atPatterns = FindAllPatterns(oDP, oIndicatorLib)
    If atPatterns Is Nothing OrElse atPatterns.Length = 0 Then Exit Sub

    'Plot the new patterns
    For nPattern = 0 To atPatterns.Length - 1
      With atPatterns(nPattern)
        ' Buy selects entry 1, the Longs signal set up in the constructor, and anything else
        ' selects entry 0, Shorts; style and width always come from entry 0.
        nDirection = IIf(.nDirection = enuSignalSign.Buy, 1, 0)
        Call GetExtremes(oDP, .nStartRec, .nEndRec, fHigh, fLow, nHighRec, nLowRec)
        oPlot.PlotPriceEngulfRect(.nStartRec, .nEndRec, fLow, fHigh, manLineColor(nDirection), manLineStyle(0), manLineWidth(0))
        ' With one confirmation bar, nStartRec is the break bar minus 4 and nEndRec - 2 is the
        ' spike bar; for other counts the spike lies at nEndRec - confirmation - 1.
        oPlot.PlotVolumeLine(.nStartRec, oDP.Volume(.nStartRec), .nEndRec - 2, oDP.Volume(.nEndRec - 2), manLineColor(nDirection), manLineStyle(0), manLineWidth(0))
        oPlot.PlotVolumeLine(.nEndRec - 2, oDP.Volume(.nEndRec - 2), .nEndRec, oDP.Volume(.nEndRec), manLineColor(nDirection), manLineStyle(0), manLineWidth(0))
      End With
    Next nPattern
  End Sub

  ''' <summary>
  ''' Draws the same shapes as PlotAllPatterns for the given record range, taking only the direction
  ''' from tResult.
  ''' </summary>
  Public Overloads Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

    Dim nDirection As Integer
    Dim fHigh As Single, fLow As Single
    Dim nHighRec As Integer, nLowRec As Integer

    If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

    nDirection = IIf(tResult.nDirection = enuSignalSign.Buy, 1, 0)
    Call GetExtremes(oDP, nStartRec, nEndRec, fHigh, fLow, nHighRec, nLowRec)
    oPlot.PlotPriceEngulfRect(nStartRec, nEndRec, fLow, fHigh, manLineColor(nDirection), manLineStyle(0), manLineWidth(0))
    oPlot.PlotVolumeLine(nStartRec, oDP.Volume(nStartRec), nEndRec - 2, oDP.Volume(nEndRec - 2), manLineColor(nDirection), manLineStyle(0), manLineWidth(0))
    oPlot.PlotVolumeLine(nEndRec - 2, oDP.Volume(nEndRec - 2), nEndRec, oDP.Volume(nEndRec), manLineColor(nDirection), manLineStyle(0), manLineWidth(0))

  End Sub

  ''' <summary>
  ''' Appends one pattern at index nNumPatterns to both arrays by ReDim Preserve, so callers must
  ''' pass the current count and then increment it. Both arrays are ByRef, so the grown arrays reach
  ''' the caller.
  ''' </summary>
  Private Sub AddPattern(ByRef atPatternData() As TypePatternData, ByRef atResults() As TypePatternResult, _
                             ByVal nNumPatterns As Integer, ByVal oDP As CNSDPBase, ByVal nBrokeRec As Integer, ByVal nDirection As enuSignalSign, _
                              ByVal fVolume As Single, ByVal anBarsSinceRev() As Integer, ByVal anNumBoxes() As Integer, ByVal bClimax As Boolean)

    Dim sKey As String
    Dim nBox As Integer, nTrend As Integer

    ReDim Preserve atPatternData(nNumPatterns)
    ReDim Preserve atResults(nNumPatterns)
    ' ReDim x(N) yields N + 1 slots, so measurements 0 through NumMeasurements fit; the code below
    ' writes the first three.
    ReDim Preserve atResults(nNumPatterns).afMeasurements(NumMeasurements)

    'Date and record settings
    With atPatternData(nNumPatterns)
      ' The start sits two bars before the spike bar, at the first volume average the spike test
      ' compared: a break at 94 with one confirmation bar gives a start of 90.
      .nStartRec = nBrokeRec - CInt(mafParamValue(2)) - 3
      .dStartDate = oDP.Date(.nStartRec)
      .nEndRec = nBrokeRec
      .dEndDate = oDP.Date(nBrokeRec)
      .nTerm = enuTerm.Not_Applicable
      .nDirection = nDirection
      .sPatternCode = "V"

      ' nBox is the spike bar, where trend, box count and bars since reversal were tested.
      nBox = nBrokeRec - CInt(mafParamValue(2)) - 1
      ' This is the box count beyond the threshold for this kind of pattern, so it is never
      ' negative.
      nTrend = anNumBoxes(nBox) - CInt(IIf(bClimax, mafParamValue(0), mafParamValue(1)))
      ' The slope code is C or T, followed by the excess boxes and the bars since reversal, each
      ' capped at 9. A climax with 7 boxes over a threshold of 5 and 12 bars since reversal gives
      ' C29.
      .sSlopeCode = CStr(IIf(bClimax, "C", "T")) & Math.Min(nTrend, 9) & Math.Min(anBarsSinceRev(nBox), 9)
      ' Measurements follow the constructor's order Type, No of bars, Size, with Type set to 1 for
      ' a climax and 2 for a trend.
      atResults(nNumPatterns).afMeasurements(0) = CInt(IIf(bClimax, 1, 2))
      atResults(nNumPatterns).afMeasurements(1) = anBarsSinceRev(nBox)
      ' The time code is the spike divided by the min factor, rounded by CInt (half to even) and
      ' capped at 9: a spike of 2.0 with a factor of 2.5 gives CInt(0.8) = 1.
      .sTimeCode = CStr(Math.Min(CInt(fVolume / mafParamValue(7)), 9))
      atResults(nNumPatterns).afMeasurements(2) = fVolume

      ' Every field is set before AddResult, which receives the data array and returns the key
      ' whose fifth character GetDescription reads.
      .nType = enuPatternType.EndType
      sKey = AddResult(atPatternData, nNumPatterns, atResults, CPRM3)
      atResults(nNumPatterns).sDescription = GetDescription(sKey)
      atResults(nNumPatterns).sPatternName = msName
    End With

  End Sub

  ''' <summary>
  ''' Fills two arrays sized nEndRec + 1. afAvgVol gets the mean of the positive volumes in the last
  ''' MA-period bars, and afVolMA gets the mean of each bar's volume and the one before it. Entries
  ''' before max(nStartRec, period) stay 0, and afAvgVol also stays 0 when a window has no positive
  ''' volume.
  ''' </summary>
  Private Sub MovingAverageVolume(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afVolume() As Single, ByRef afAvgVol() As Single, ByRef afVolMA() As Single)
    Dim nIndex As Integer
    Dim nStart As Integer
    Dim nCount As Integer
    Dim fSum As Single

    ReDim afAvgVol(nEndRec)
    ReDim afVolMA(nEndRec)
    ' Starting at the period keeps the window's lowest index, nStart - period + 1, at 1 or above,
    ' and keeps nStart - 1 valid.
    For nStart = System.Math.Max(nStartRec, CInt(mafParamValue(3))) To nEndRec
      'Moving Average calc
      nCount = 0
      fSum = 0
      For nIndex = nStart - CInt(mafParamValue(3)) + 1 To nStart
        ' Non-positive volume is left out of both the sum and the count: window volumes of 100, 0
        ' and 200 average 150, not 100.
        If afVolume(nIndex) > 0 Then
          fSum += afVolume(nIndex)
          nCount += 1
        End If
      Next nIndex
      ' afVolMA is a two-bar average: volumes of 100 and 300 give 200.
      afVolMA(nStart) = (afVolume(nStart) + afVolume(nStart - 1)) / 2
      If nCount > 0 Then afAvgVol(nStart) = fSum / nCount
    Next nStart
  End Sub

  ''' <summary>
  ''' Keys shorter than five characters give an empty Mid result and fall to the last case.
  ''' </summary>
  Private Function GetDescription(ByVal sKey As String) As String

    Select Case Mid(sKey, 5, 1)
      Case "T"
        GetDescription = "Volume Trend"
      Case "C"
        GetDescription = "Volume Climax"
      Case Else  'Something is wrong, this should not happen!
        GetDescription = "Unknown pattern!"
    End Select

  End Function

  ''' <summary>
  ''' Indices outside the flag array return False rather than raising.
  ''' </summary>
  Public Overrides ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
    Get
      If nIndex < 0 Or nIndex >= mabParmIsEditable.Length Then
        ParameterEditable = False
      Else
        ParameterEditable = mabParmIsEditable(nIndex)
      End If
    End Get
  End Property

  Public Overrides Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
      ByVal oDP As CNSDPBase, _
      ByVal oSignals As CSignalsBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal nIndex As Integer) As Single()

    Return Nothing
  End Function
End Class
