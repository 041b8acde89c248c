' Finds the Three Inside Up and Three Inside Down candle formations and draws a rectangle around
' each match. Both scan methods cast the data provider to COTDPBase, request a point-and-figure
' calculation from the box size and reversal parameters, and pass its columns and boxes to
' PnFToBar to fill the Dir array. They then walk the records, measuring each candle once. Each set
' of measurements goes first to ThreeBarBullishPatterns and then to ThreeBarBearishPatterns.
' FindPatterns returns results for a range, while FindAllPatterns returns pattern data for the
' whole series, which PlotAllPatterns draws with colour index 1 for Bullish and 0 otherwise.
Imports CallaRo

''' <summary>
''' The scans use mafParamValue without checking it, so ValidParameters should have accepted the box
''' size and reversal count before either scan is called.
''' </summary>
Public Class CPatternCandleTI
    Inherits CPatternBase

    ''' <summary>
    ''' Registers two point-and-figure parameters, two plot lines, four measurement groups and the
    ''' strength settings with the base class. Position 0 is box size and position 1 is reversal
    ''' boxes in every parameter array.
    ''' </summary>
    Public Sub New()

        Dim ParamNames() As String = {"Box size", "Reversal boxes"}
        Dim ParamTypes() As enuParamType = {enuParamType.Boxes, enuParamType.Reversal}
        ' Both defaults, 0.2 and 3, sit inside the 0.01 to 100 and 1 to 100 ranges below and are
        ' above zero, so ValidParameters accepts them.
        Dim ParamDefaults() As Single = {0.2, 3}
        Dim ParamMinimums() As Single = {0.01, 1}
        Dim ParamMaximums() As Single = {100, 100}

        ' Index 0 is the red Shorts line and index 1 the green Longs line. Plotting uses index 1
        ' only for a Bullish direction.
        Dim msParams() As String = {"Shorts", "Longs"}
        Dim manLineColors() As System.Drawing.Color = {Drawing.Color.Red, Drawing.Color.LimeGreen}
        ' An upper bound of 1 makes two entries, one for each line, left at the enum's default.
        Dim manLineStyles(1) As enuLineStyle
        Dim manLineWidths() As Short = {1, 1}
        Dim groups() As String = {"Type", "Shape", "Size", "Bar Increment"}
        ' These five defaults go to InitializeDefaultStrengthSettings together with the five
        ' deciles.
        Dim defaults() As Integer = {1, 3, 6, 8, 10}
        Dim deciles() As Single = {0.0, 1.0, 2.0, 4.0, 5.0}
        Dim desc As String = "Candlestick patterns were first used by the Japanese to illustrate changes in " & _
                                "supply and demand.  These patterns are made up of one to five bars of data and " & _
                                "indicate a shift in market psychology."

        ' The count 2 agrees with the two entries in each parameter array.
        Call InitializeParameters(2, _
                                  ParamNames, _
                                  ParamTypes, _
                                  ParamDefaults)

        Call InitializeParameterDisplaySettings(ParamMinimums, _
                                                ParamMaximums)

        Call InitializeDisplaySettings(2, _
                                       msParams, _
                                       manLineColors, _
                                       manLineStyles, _
                                       manLineWidths)

        Call InitializeDescription(CType(0, enuDataType), _
                                   "Candles", _
                                   "CNTI", _
                                   desc)

        ' Four group names are registered, while CalculateSystemMeasurements returns Nothing, so
        ' no measurement values come from this class.
        Call InitializeSystemMeasurements(groups.Length, groups)

        Call InitializeDefaultStrengthSettings(defaults, deciles)

    End Sub

    ''' <summary>
    ''' VB's And evaluates both sides. The method returns True only when both values exceed zero: 1
    ''' and 1 pass, while 0 and 3 fail. sErrorDescription is set only when the check fails.
    ''' </summary>
    Public Overrides Function ValidParameters(
                                ByRef sErrorDescription As String) As Boolean

        If mafParamValue(0) > 0.0 And mafParamValue(1) > 0.0 Then
            Return True
        Else
            sErrorDescription = "Not all parameters are set!"
            Return False
        End If

    End Function

    ''' <summary>
    ''' As the default property, instance(key) delegates to modPatternUtils.GetDescription.
    ''' </summary>
    Default Public Overrides ReadOnly Property PatternDescription(
                                                sKey As String) As String
        Get
            Return modPatternUtils.GetDescription(sKey)
        End Get
    End Property

    ''' <summary>
    ''' Returns the same fixed text for every code; sCode is ignored.
    ''' </summary>
    Public Overrides Function PatternDescriptionFromCode(
                                        sCode As String) As String
        Return "Dummy Description"
    End Function

    ''' <summary>
    ''' Reports exactly one code, "All".
    ''' </summary>
    Public Overrides Function GetAllPatternCodes() As String()
        Return {"All"}
    End Function

    ''' <summary>
    ''' Keys double as codes here, so the key comes back unchanged.
    ''' </summary>
    Public Overrides Function GetPatternCodeFromKey(
                               sKey As String) As String
        Return sKey
    End Function

    ''' <summary>
    ''' Scans from the larger of nStartRec and 5 up to nEndRec and returns TypePatternResult
    ''' entries. Nothing is returned for a missing provider, an empty provider, or a calculation
    ''' with no columns and no boxes.
    ''' </summary>
    Public Overrides Function FindPatterns(
                               oDP As CNSDPBase,
                               oIndicatorLib As CIndicatorLibBase,
                               atPrevResults() As TypePatternResult,
                               nStartRec As Integer,
                               nEndRec As Integer) As TypePatternResult()

        Dim tPatterns() As TypePatternData
        Dim tResults() As TypePatternResult
        Dim nCount As Integer
        Dim x As Integer
        Dim Dir() As enuDirection
        Dim atBoxStarts() As Integer
        Dim atBoxEnds() As Integer
        Dim oCalcs As CCalculationsBase
        ' The calculation parameters are the constant 2, the box size, the reversal count rounded
        ' by CInt, and mnNumBarsToRun. Banker's rounding turns 3.5 into 4 and 2.5 into 2.
        Dim Params() As Single = {2, _
                                  mafParamValue(0), _
                                  CInt(mafParamValue(1)), _
                                  mnNumBarsToRun}
        Dim atColumns() As CPNFColumn
        Dim atBoxes() As CPNFBox
        Dim nNumColumns As Integer
        Dim nNumBoxRecs As Integer
        Dim afArray()() As Single
        Dim fOpen As Single
        Dim fClose As Single
        Dim fHigh As Single
        Dim fLow As Single
        Dim fBodyTop As Single
        Dim fBodyBottom As Single
        Dim fHL As Single
        Dim fOC As Single
        Dim fCL As Single
        Dim fOH As Single
        Dim fBodyLength As Single

        '***********************
        '** Replace OTD with PNF data
        '***************************************************
        Dim oOTD As COTDPBase = CType(oDP, COTDPBase)
        ' CType of Nothing gives Nothing without raising, so this test stops a missing provider
        ' before oOTD is used for the calculation. A provider of another CNSDPBase type has
        ' already raised InvalidCastException in the cast above.
        If oDP Is Nothing Then
            Return Nothing
        End If

        ' Asks for the intermediate-term point-and-figure calculation, and PointAndFigureData then
        ' returns its columns, boxes and counts through the arguments.
        oCalcs = oOTD.GetDPCalculation(enuDPCalculationType.PointAndFigure,
                                       enuTerm.Intermediate,
                                       Params)
        oCalcs.PointAndFigureData(atColumns,
                                  nNumColumns,
                                  atBoxes,
                                  nNumBoxRecs,
                                  afArray)
        '***************************************************

        If nNumColumns = 0 And nNumBoxRecs = 0 Then
            ' Both counts must be zero for this exit; if either is nonzero, the scan goes on.
            Return Nothing
        Else
            If oDP Is Nothing Then
                Return Nothing
            ElseIf oDP.NumRec = 0 Then
                ' With records present, PnFToBar gets the columns and boxes for the range 0 to
                ' nEndRec. The Dir array it receives is then shared by both checks in the loop.
                Return Nothing
            Else

                '********************************
                '** create box structers
                Call PnFToBar(Dir,
                              atBoxStarts,
                              atBoxEnds,
                              atColumns,
                              atBoxes,
                              0,
                              nEndRec)

            End If

        End If

        ' for each candle pattern
        For x = Math.Max(nStartRec, 5) To nEndRec

            '**********************************************************************
            '** BugFix 12/2018.  Candle Patterns should only be found for OTD
            '** or higher recors.  If we are graphing a PNF, then the OTD records
            '** associated with the PNF will not be consecutive, but have gaps
            '** in them (because the PNF records are straight up, not time based)
            '** so, if the current OTD record is not consecutive with the previous one
            '** then reject the candle record.  We only keep candle patterns that fully
            '** contain data based on actual OTD values
            If oOTD.ArrTBO(x) - oOTD.ArrTBO(x - 5) > 5 Then
                ' The record is skipped if ArrTBO rose by more than 5 across the five-record
                ' window. For example, ArrTBO(8)=58 with ArrTBO(3)=53 is kept, while ArrTBO(3)=50
                ' gives 8 and is dropped. Starting at max(nStartRec, 5) keeps x - 5 at zero or
                ' above.
                Continue For
            End If
            '***********************************************************************

            'get the OHLC for the current record & measure the candle
            Call CandleMeasurements(oDP.ArrOpen,
                                    oDP.ArrClose,
                                    oDP.ArrHigh,
                                    oDP.ArrLow,
                                    fClose,
                                    fOpen,
                                    fHigh,
                                    fLow,
                                    fBodyLength,
                                    fBodyTop,
                                    fBodyBottom,
                                    fHL,
                                    fOH,
                                    fOC,
                                    fCL,
                                    x)

            ' look for three candle patterns
            Call ThreeBarBullishPatterns(x,
                                         oDP,
                                         Dir,
                                         fClose,
                                         fOH,
                                         fBodyTop,
                                         fOpen,
                                         fBodyBottom,
                                         fHigh,
                                         fHL,
                                         Me.msName,
                                         Me.NumMeasurements,
                                         enuCandleType.ThreeInsideUp,
                                         tPatterns,
                                         tResults,
                                         nCount,
                                         False)

            ' Runs after the bullish check on the same measurements, with ThreeInsideDown chosen.
            ' It shares tPatterns, tResults and nCount, so matches from both checks collect in one
            ' set.
            Call ThreeBarBearishPatterns(x,
                                         oDP,
                                         Dir,
                                         fClose,
                                         fOH,
                                         fBodyTop,
                                         fOpen,
                                         fBodyBottom,
                                         fHigh,
                                         fHL,
                                         Me.msName,
                                         Me.NumMeasurements,
                                         enuCandleType.ThreeInsideDown,
                                         tPatterns,
                                         tResults,
                                         nCount,
                                         False)

        Next

        ' Callers must handle Nothing, which the early exits return.
        Return tResults

    End Function

    ''' <summary>
    ''' Runs the same scan as FindPatterns across records 5 to NumRec - 1 and returns the
    ''' TypePatternData gathered in tPatterns. With five or fewer records the loop does not run.
    ''' </summary>
    Public Overrides Function FindAllPatterns(
                              oDP As CNSDPBase,
                              oIndicatorLib As CIndicatorLibBase
                              ) As TypePatternData()

        Dim tPatterns() As TypePatternData
        Dim tResults() As TypePatternResult
        Dim nCount As Integer
        Dim x As Integer
        Dim Dir() As enuDirection
        Dim atBoxStarts() As Integer
        Dim atBoxEnds() As Integer
        Dim oCalcs As CCalculationsBase
        ' Matches the Params in FindPatterns, so both scans request the same point-and-figure
        ' calculation.
        Dim Params() As Single = {2, _
                                  mafParamValue(0), _
                                  CInt(mafParamValue(1)), _
                                  mnNumBarsToRun}
        Dim atColumns() As CPNFColumn
        Dim atBoxes() As CPNFBox
        Dim nNumColumns As Integer
        Dim nNumBoxRecs As Integer
        Dim afArray()() As Single
        Dim fOpen As Single
        Dim fClose As Single
        Dim fHigh As Single
        Dim fLow As Single
        Dim fBodyTop As Single
        Dim fBodyBottom As Single
        Dim fHL As Single
        Dim fOC As Single
        Dim fCL As Single
        Dim fOH As Single
        Dim fBodyLength As Single

        '***********************
        '** Replace OTD with PNF data
        '***************************************************
        Dim oOTD As COTDPBase = CType(oDP, COTDPBase)

        ' The provider has already been cast to COTDPBase above; the calculation's columns and
        ' boxes feed PnFToBar below.
        oCalcs = oOTD.GetDPCalculation(enuDPCalculationType.PointAndFigure,
                                       enuTerm.Intermediate,
                                       Params)

        oCalcs.PointAndFigureData(atColumns,
                                  nNumColumns,
                                  atBoxes,
                                  nNumBoxRecs,
                                  afArray)
        '***************************************************

        If nNumColumns = 0 And nNumBoxRecs = 0 Then
            ' This exit needs both the column count and the box count to be zero.
            Return Nothing
        Else
            If oDP Is Nothing Then
                Return Nothing
            ElseIf oDP.NumRec = 0 Then
                ' When records exist, PnFToBar covers 0 to NumRec - 1, the same range the loop
                ' walks.
                Return Nothing
            Else

                '********************************
                '** create box structers
                Call PnFToBar(Dir,
                              atBoxStarts,
                              atBoxEnds,
                              atColumns,
                              atBoxes,
                              0,
                              oDP.NumRec - 1)

            End If

        End If

        ' for each candle pattern
        For x = 5 To oDP.NumRec - 1

            '******************************************************************
            '** BugFix 12/2018.  Candle Patterns should only be found for structured
            '** data or higher records.  If PNF, then we need consecutive records.  Otherwise
            '** the insert silly data.
            '*****************************************************************************
            If oOTD.ArrTBO(x) - oOTD.ArrTBO(x - 5) > 5 Then
                ' Uses the same test as FindPatterns: the record is scanned only if ArrTBO(x) -
                ' ArrTBO(x - 5) is at most 5. For example, 25 against 20 passes, while 25 against
                ' 19 does not.
                Continue For
            End If

            'get the OHLC for the current record & measure the candle
            Call CandleMeasurements(oDP.ArrOpen,
                                    oDP.ArrClose,
                                    oDP.ArrHigh,
                                    oDP.ArrLow,
                                    fClose,
                                    fOpen,
                                    fHigh,
                                    fLow,
                                    fBodyLength,
                                    fBodyTop,
                                    fBodyBottom,
                                    fHL,
                                    fOH,
                                    fOC,
                                    fCL,
                                    x)

            'look for three candle patterns
            Call ThreeBarBullishPatterns(x,
                                         oDP,
                                         Dir,
                                         fClose,
                                         fOH,
                                         fBodyTop,
                                         fOpen,
                                         fBodyBottom,
                                         fHigh,
                                         fHL,
                                         Me.msName,
                                         Me.NumMeasurements,
                                         enuCandleType.ThreeInsideUp,
                                         tPatterns,
                                         tResults,
                                         nCount,
                                         False)

            ' Runs second at each record, adding its ThreeInsideDown matches to the same
            ' accumulators as the bullish check.
            Call ThreeBarBearishPatterns(x,
                                         oDP,
                                         Dir,
                                         fClose,
                                         fOH,
                                         fBodyTop,
                                         fOpen,
                                         fBodyBottom,
                                         fHigh,
                                         fHL,
                                         Me.msName,
                                         Me.NumMeasurements,
                                         enuCandleType.ThreeInsideDown,
                                         tPatterns,
                                         tResults,
                                         nCount,
                                         False)

        Next

        ' tPatterns supplies the nStartRec, nEndRec and nDirection that PlotAllPatterns reads for
        ' each entry.
        Return tPatterns

    End Function

    ''' <summary>
    ''' Draws one rectangle per pattern from FindAllPatterns. Each rectangle spans the pattern's
    ''' records, between the fLow and fHigh that GetExtremes returns for those records.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(
                              oDP As CNSDPBase,
                              oIndicatorLib As CIndicatorLibBase,
                              oPlot As CSystemPlotBase)

        Dim atPatterns() As TypePatternData
        Dim x As Integer
        Dim nIndex As Integer
        Dim fHigh As Single
        Dim fLow As Single
        Dim nLowRec As Integer
        Dim nHighRec As Integer

        If oDP Is Nothing Then
            Exit Sub
        ElseIf oDP.NumRec = 0 Then
            Exit Sub
        End If
        ' The checks above guarantee a provider with records. This call can still return Nothing,
        ' which the next test checks.
        atPatterns = FindAllPatterns(oDP, oIndicatorLib)
        If Not atPatterns Is Nothing Then
            If atPatterns.Length >= 0 Then
                ' An empty array makes the loop 0 To -1, so nothing is drawn.
                For x = 0 To atPatterns.Length - 1
                    With atPatterns(x)
                        nIndex = CInt(IIf(.nDirection = CPatternBase.enuSignalSign.Bullish, 1, 0))
                        ' The price bounds come from the pattern's own start and end records only,
                        ' so the rectangle fits just those bars.
                        Call GetExtremes(oDP,
                                         .nStartRec,
                                         .nEndRec,
                                         fHigh,
                                         fLow,
                                         nLowRec,
                                         nHighRec)
                        Call oPlot.PlotPriceEngulfRect(.nStartRec,
                                                      .nEndRec,
                                                      fLow,
                                                      fHigh,
                                                      manLineColor(nIndex),
                                                      manLineStyle(nIndex),
                                                      manLineWidth(nIndex))
                    End With
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws a single rectangle for one result. Its direction comes from tResult, while the record
    ''' span comes from the nStartRec and nEndRec arguments.
    ''' </summary>
    Public Overrides Sub PlotSpecificPattern(
                              oDP As CNSDPBase,
                              oIndicatorLib As CIndicatorLibBase,
                              oPlot As CSystemPlotBase,
                              tResult As TypePatternResult,
                              nStartRec As Integer,
                              nEndRec As Integer)

        Dim nIndex As Integer
        Dim fHigh As Single
        Dim fLow As Single
        Dim nLowRec As Integer
        Dim nHighRec As Integer

        If oDP Is Nothing Then
            Exit Sub
        ElseIf oDP.NumRec = 0 Then
            Exit Sub
        End If
        ' Follows the same colour rule as PlotAllPatterns: 1 for Bullish, 0 for anything else.
        nIndex = CInt(IIf(tResult.nDirection = CPatternBase.enuSignalSign.Bullish, 1, 0))
        Call GetExtremes(oDP,
                         nStartRec,
                         nEndRec,
                         fHigh,
                         fLow,
                         nLowRec,
                         nHighRec)
        Call oPlot.PlotPriceEngulfRect(nStartRec,
                                      nEndRec,
                                      fLow,
                                      fHigh,
                                      manLineColor(nIndex),
                                      manLineStyle(nIndex),
                                      manLineWidth(nIndex))

    End Sub


    ''' <summary>
    ''' Every parameter is reported as not editable, whatever index is asked.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterEditable(
                              nIndex As Integer) As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing whatever the inputs, so callers must handle a Nothing array for each
    ''' measurement index.
    ''' </summary>
    Public Overrides Function CalculateSystemMeasurements(
                                nStartRec As Integer,
                                nEndRec As Integer,
                                oDP As CNSDPBase,
                                oSignals As CSignalsBase,
                                oIndicators As CIndicatorLibBase,
                                nIndex As Integer) As Single()

        Return Nothing

    End Function

End Class		'End Candle Pattern Class
