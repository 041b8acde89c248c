' Finds SideBySideWhiteLines and StickSandwich candle formations and draws a rectangle around each
' match. FindPatterns and FindAllPatterns follow the same path: cast the data provider to
' COTDPBase, request a point-and-figure calculation built from the box size and reversal
' parameters, pass its columns and boxes to PnFToBar, then walk the records. At each record they
' measure the candle and hand it to ThreeBarBearishPatterns and FiveBarBullishPatterns.
' FindPatterns covers a requested range and returns results. FindAllPatterns covers the whole
' series and returns pattern data, which PlotAllPatterns draws using the colours set in the
' constructor, index 1 for Bullish and index 0 for anything else.
Imports CallaRo

''' <summary>
''' The scan methods read mafParamValue without checking it, so the box size and reversal count
''' should already have passed ValidParameters before a scan runs.
''' </summary>
Public Class CPatternCandleSSS
    Inherits CPatternBase

    ''' <summary>
    ''' Registers two point-and-figure parameters, two plot lines, four measurement groups and the
    ''' strength settings with the base class. The parameter arrays are read together by position,
    ''' so entry 0 is box size in every one of them and entry 1 is reversal boxes.
    ''' </summary>
    Public Sub New()

        Dim ParamNames() As String = {"Box size", "Reversal boxes"}
        Dim ParamTypes() As enuParamType = {enuParamType.Boxes, enuParamType.Reversal}
        ' The defaults of 0.2 box size and 3 reversal boxes lie inside the 0.01 to 100 and 1 to
        ' 100 ranges given below, so a new instance passes ValidParameters without any change.
        Dim ParamDefaults() As Single = {0.2, 3}
        Dim ParamMinimums() As Single = {0.01, 1}
        Dim ParamMaximums() As Single = {100, 100}

        ' Line index 0 is the Shorts line drawn in red and index 1 is the Longs line drawn in
        ' green. Both plot methods choose index 1 only when the direction is Bullish.
        Dim msParams() As String = {"Shorts", "Longs"}
        Dim manLineColors() As System.Drawing.Color = {Drawing.Color.Red, Drawing.Color.LimeGreen}
        ' An upper bound of 1 gives two entries, one per line, each left at the enum's default
        ' value.
        Dim manLineStyles(1) As enuLineStyle
        Dim manLineWidths() As Short = {1, 1}
        Dim groups() As String = {"Type", "Shape", "Size", "Bar Increment"}
        ' Both this array and the deciles hold five entries and are passed together to
        ' InitializeDefaultStrengthSettings.
        Dim defaults() As Integer = {1, 3, 6, 8, 10}
        Dim deciles() As Single = {0.0, 1.0, 2.0, 4.0, 5.0}
        Dim desc As String = "Candlestick patterns were first used by the Japanese to illustrate changes in " & _
                                "supply and demand.  These patterns are made up of one to five bars of data and " & _
                                "indicate a shift in market psychology."

        ' The count 2 agrees with the two entries in the name, type and default arrays.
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
                                   "CNSSS", _
                                   desc)

        ' Four group names are registered, but CalculateSystemMeasurements returns Nothing, so no
        ' values are ever produced for them in this class.
        Call InitializeSystemMeasurements(groups.Length, groups)

        Call InitializeDefaultStrengthSettings(defaults, deciles)

    End Sub

    ''' <summary>
    ''' VB's And does not short-circuit, so both values are read every time. The method returns True
    ''' only when both are above zero: 0.2 and 3 pass, while 0.2 and 0 fail. sErrorDescription is
    ''' written only on failure; on success the caller's text is left as it was.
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
    ''' As the default indexed property, instance(key) is forwarded to
    ''' modPatternUtils.GetDescription, so the description text comes from that module rather than
    ''' from this class.
    ''' </summary>
    Default Public Overrides ReadOnly Property PatternDescription(
                                                sKey As String) As String
        Get
            Return modPatternUtils.GetDescription(sKey)
        End Get
    End Property

    ''' <summary>
    ''' Returns the same fixed text for every code; sCode is never read.
    ''' </summary>
    Public Overrides Function PatternDescriptionFromCode(
                                        sCode As String) As String
        Return "Dummy Description"
    End Function

    ''' <summary>
    ''' Reports a single code, "All", whatever data is loaded.
    ''' </summary>
    Public Overrides Function GetAllPatternCodes() As String()
        Return {"All"}
    End Function

    ''' <summary>
    ''' Keys and codes are the same strings in this class, so the key is returned unchanged.
    ''' </summary>
    Public Overrides Function GetPatternCodeFromKey(
                               sKey As String) As String
        Return sKey
    End Function

    ''' <summary>
    ''' Scans from nStartRec, raised to 5 if lower, up to nEndRec, and returns TypePatternResult
    ''' entries. The early exits return Nothing when the point-and-figure calculation has neither
    ''' columns nor boxes, or when the provider has no records.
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
        ' The calculation parameters are, in order: the constant 2, the box size, the reversal
        ' count and mnNumBarsToRun. CInt rounds the reversal count to a whole number using
        ' banker's rounding, so 2.5 becomes 2 and 3.5 becomes 4, and the result is stored back as
        ' a Single.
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

        ' The cast on the line above needs a COTDPBase; any other CNSDPBase subtype makes CType
        ' raise InvalidCastException. This line requests the intermediate-term point-and-figure
        ' calculation, and PointAndFigureData then fills the columns, the boxes and their counts
        ' through its arguments.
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
            ' This exit needs both counts to be zero. A calculation with columns but no box
            ' records, or box records but no columns, still goes on to PnFToBar.
            Return Nothing
        Else
            If oDP Is Nothing Then
                Return Nothing
            ElseIf oDP.NumRec = 0 Then
                ' With records present, PnFToBar receives the columns and boxes for the range 0 to
                ' nEndRec. The Dir array given to it is the same array passed to every pattern
                ' check in the loop.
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
                ' The record is skipped when its five-record window covers more than five ArrTBO
                ' steps. For example, ArrTBO(10)=110 and ArrTBO(5)=105 differ by 5, so the record
                ' is scanned; ArrTBO(5)=100 gives 10, so it is skipped. Because x starts at no
                ' less than 5, x - 5 is never negative.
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

            'look for three candle patterns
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
                                         enuCandleType.SideBySideWhiteLines,
                                         tPatterns,
                                         tResults,
                                         nCount,
                                         False)

            'look for five candle patterns
            Call FiveBarBullishPatterns(x,
                                        oDP,
                                        Dir,
                                        fClose,
                                        fOpen,
                                        fHigh,
                                        fLow,
                                        fBodyLength,
                                        Me.msName,
                                        Me.NumMeasurements,
                                        enuCandleType.StickSandwich,
                                        tPatterns,
                                        tResults,
                                        nCount,
                                        False)
        Next

        ' Each scanned record is measured once by CandleMeasurements, and the same figures feed
        ' both checks: ThreeBarBearishPatterns for SideBySideWhiteLines and FiveBarBullishPatterns
        ' for StickSandwich. Every call receives the same tPatterns, tResults and nCount, so
        ' matches from both checks and all records gather there. Callers must handle Nothing,
        ' which the early exits return.
        Return tResults

    End Function

    ''' <summary>
    ''' Runs the same scan as FindPatterns but over the whole series, records 5 to NumRec - 1, and
    ''' returns the TypePatternData gathered in tPatterns instead of tResults. With five or fewer
    ''' records the loop runs zero times.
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
        ' Built the same way as in FindPatterns, so both scans request the same point-and-figure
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

        ' The provider must already be a COTDPBase for the cast above to succeed. The columns and
        ' boxes from this calculation drive PnFToBar below.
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
            ' As in FindPatterns, only an empty column count together with an empty box count ends
            ' the scan here.
            Return Nothing
        Else
            If oDP Is Nothing Then
                Return Nothing
            ElseIf oDP.NumRec = 0 Then
                ' Otherwise PnFToBar covers every record, 0 to NumRec - 1, the same span the loop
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
                ' This is the same window test as in FindPatterns: the record is scanned only when
                ' ArrTBO(x) - ArrTBO(x - 5) is 5 or less. For example, values 40 and 35 pass,
                ' while 40 and 30 do not.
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
                                         enuCandleType.SideBySideWhiteLines,
                                         tPatterns,
                                         tResults,
                                         nCount,
                                         False)

            'look for five candle patterns
            Call FiveBarBullishPatterns(x,
                                        oDP,
                                        Dir,
                                        fClose,
                                        fOpen,
                                        fHigh,
                                        fLow,
                                        fBodyLength,
                                        Me.msName,
                                        Me.NumMeasurements,
                                        enuCandleType.StickSandwich,
                                        tPatterns,
                                        tResults,
                                        nCount,
                                        False)
        Next

        ' tPatterns is filled by the same calls that fill tResults. PlotAllPatterns reads
        ' nStartRec, nEndRec and nDirection from each entry.
        Return tPatterns

    End Function

    ''' <summary>
    ''' Draws one rectangle per pattern from FindAllPatterns. Each rectangle spans the pattern's
    ''' records and runs from the fLow to the fHigh that GetExtremes returns for that span.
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
        ' The checks above guarantee a provider with records. FindAllPatterns can still return
        ' Nothing, and the next test handles that case.
        atPatterns = FindAllPatterns(oDP, oIndicatorLib)
        If Not atPatterns Is Nothing Then
            If atPatterns.Length >= 0 Then
                ' An empty array gives For 0 To -1, so nothing is drawn.
                For x = 0 To atPatterns.Length - 1
                    With atPatterns(x)
                        nIndex = CInt(IIf(.nDirection = CPatternBase.enuSignalSign.Bullish, 1, 0))
                        ' The price bounds are taken over exactly the pattern's own start and end
                        ' records, so the rectangle encloses only those bars.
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
    ''' Draws one rectangle for a single result. Only tResult.nDirection is read; the record span
    ''' comes from the nStartRec and nEndRec arguments, not from tResult.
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
        ' Uses the same colour choice as PlotAllPatterns: 1 for Bullish, 0 for anything else.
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
    ''' Reports every parameter as not editable, whatever index is asked.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterEditable(
                              nIndex As Integer) As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for every input, so callers must handle a Nothing array for each measurement
    ''' index.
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
