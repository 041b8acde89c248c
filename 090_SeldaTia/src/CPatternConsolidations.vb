' Detects consolidation chart patterns in a price series, then reports, draws or rebuilds them.
' RunPatterns loads every parameter into the m-prefixed fields and prepares the pivot data. For
' each pivot term enabled in the Pivot Term mask, it first extends patterns still forming from
' earlier results and then scans new pivots. FindNewPatterns fits two trendlines back from each
' pivot. TestConstraints and GetAnchors accept or reject the shape and find its start, and
' ExtendPattern follows the lines forward to a break or bounce. Accepted patterns pass
' PerformFinalTests and DumpPattern, which packs their geometry through CBlob into bits that
' DecodeBlob later restores for RebuildPatterns and plotting.
Imports CallaRo
Public Class CPatternConsolidations
    Inherits CPatternBase
    Private Const nANCHORLINE As Integer = 2
    ''' <summary>
    ''' Bit mask read from Pivot Term. RunPatterns tests it against 1, 2, 4 and so on as it steps
    ''' through the pivot terms, so the default 7 enables the first three terms of that loop.
    ''' </summary>
    Private mnPivotTerm As CTrendline.enuPivotTerms
    Private mbDisplayTarget As Boolean
    Private mnMinPoints As Integer
    Private mfLSFitR2 As Single
    Private mfMaxBreakDistFactor As Single
    Private mfMaxCenterLineVariance As Single
    Private mfMaxCenterLineSlope As Single
    Private mfMaxUpperLineSlope As Single
    Private mfMaxLowerLineSlope As Single
    Private mfTooNarrowFactor As Single
    Private mfMinAspectRatio As Single
    Private mfMaxAspectRatio As Single
    Private mfMinLeadinHeight As Single
    Private mfMaxLeadinHeight As Single
    Private mnMinLeadinWidth As Integer
    Private mnMaxLeadinWidth As Integer
    Private mfMinLeftConsolidationHeight As Single
    Private mfMaxLeftConsolidationHeight As Single
    Private mfMinRightConsolidationHeight As Single
    Private mfMaxRightConsolidationHeight As Single
    Private mnMinConsolidationWidth As Integer
    Private mnMaxConsolidationWidth As Integer
    Private mfMinWidthRatio As Single
    Private mfMaxWidthRatio As Single
    ''' <summary>
    ''' Used in two places. GetAnchors requires nRMP to lie no more than (1 + factor) leadin test
    ''' widths past nLI. PerformFinalTests rejects a break that comes before nLI + (1 − factor)
    ''' times the anchor-to-LI distance.
    ''' </summary>
    Private mfHorzTargetFactor As Single
    Private mfMinLeadinRatio As Single
    Private mfMaxLeadinRatio As Single
    Private mfMaxLeadinRetracement As Single
    Private mfMaxOppositeExtension As Single
    Private mnMinPatternLength As Integer
    Private mnMaxPatternLength As Integer
    Private mfMaxPatternRetraceFactor As Single
    Private mfCenterlineAllowance As Single
    Private mfAnchorToEBFactor As Single
    Private nPatternsToReturn As enuPatterns
    ''' <summary>
    ''' Break Type value. When the LI and EB lines are on opposite sides, GetAnchors keeps scanning
    ''' for an anchor only while this is nonzero. When they are on the same side, it keeps scanning
    ''' only while this differs from StopAtBounce.
    ''' </summary>
    Private mnFindReversals As CTrendline.enuExtendStop
    Private mnAPSPeriod As Integer
    ''' <summary>
    ''' One flag per parameter, all set True by the constructor. NumUserParms counts them and
    ''' ParameterEditable reads them by index.
    ''' </summary>
    Public mabParmIsEditable() As Boolean
    Private mnNumUserEditable As Integer
    ''' <summary>
    ''' The parameters in enuPARMS order and the measurements in enuMEAS order (in no folder: written
    ''' for this project from their uses below). Pivot Term is a mask of the pivot terms searched (1
    ''' short, 2 medium, 4 long); the limits default wide, so that the shape tests decide.
    ''' </summary>
    Public Sub New()
        ' Names, defaults and types must line up one for one with enuPARMS, because RunPatterns
        ' reads each value through mafParamValue by its enuPARMS index. All 35 entries are typed
        ' Float, including the enum and mask values that RunPatterns converts with CInt.
        Dim asNames() As String = {"Pivot Term", "Break Type", "Display Target", "Min Points", "Min Leadin Height", "Max Leadin Height", "Min Leadin Width", "Max Leadin Width",
            "Min Left Consolidation Height", "Max Left Consolidation Height", "Min Right Consolidation Height", "Max Right Consolidation Height", "Min Consolidation Width", "Max Consolidation Width",
            "R2", "Max Break Distance Factor", "Max Centerline Variance", "Max Centerline Slope", "Max Upper Line Slope", "Max Lower Line Slope", "Min Aspect Ratio", "Max Aspect Ratio",
            "Horizontal Target Factor", "Min Leadin Ratio", "Max Leadin Ratio", "Max Leadin Retracement", "Max Pattern Retrace Factor", "Max Opposite Extension", "Min Pattern Length",
            "Max Pattern Length", "Centerline Allowance", "Anchor To EB Factor", "Patterns", "Min Width Ratio", "Max Width Ratio"}
        ' Pivot Term 7 sets bits 1, 2 and 4. Display Target 1 turns the projected target on. R2
        ' 0.9 is the fit threshold given to new trendlines. Centerline Allowance 2 sets the band
        ' that PerformFinalTests uses to one full channel height around the center.
        Dim afDefaults() As Single = {7, CTrendline.enuExtendStop.StopAtBreakOrBounce, 1, 2, 0, 100, 1, 250, 0, 100, 0, 100, 1, 250, 0.9, 1, 10, 100, 100, 100, 0, 100, 1, 0, 100, 100, 1, 10, 1, 500, 2, 1,
            enuPatterns.enuPatternsReturnAll, 0, 100}
        Dim anTypes(asNames.Length - 1) As enuParamType
        For nParm As Integer = 0 To anTypes.Length - 1
            anTypes(nParm) = enuParamType.Float
        Next
        mabParmIsEditable = Enumerable.Repeat(True, asNames.Length).ToArray()
        ' The slopes and the aspect ratio are measured in average pivot swings, over the last 10
        mnAPSPeriod = 10
        InitializeDescription(206, "Consolidations", "CON", "Consolidations are pauses of a trend between two lines, converging or parallel (triangles, flags, pennants, wedges, rectangles), that the price breaks out of.")
        InitializeParameters(asNames.Length, asNames, anTypes, afDefaults)
        InitializeDisplaySettings(3, {"Shorts", "Longs", "Lines"}, {Color.Red, Color.LimeGreen, Color.Gray}, New enuLineStyle(2) {}, New Short() {1, 1, 1})
        ' Measurement names are the enuMEAS member names up to, but not including,
        ' enuNumMeasurements. A member added before that sentinel therefore becomes a new
        ' measurement column.
        InitializeSystemMeasurements(enuMEAS.enuNumMeasurements, [Enum].GetNames(GetType(enuMEAS)).Take(enuMEAS.enuNumMeasurements).ToArray())
        InitializeDefaultStrengthSettings(New Integer() {1, 5, 10, 13, 15}, New Single() {0, 1, 3, 5, 6})
    End Sub
    Public Overrides ReadOnly Property UsesPriorResults As Boolean
        Get
            ' Declares that this pattern type works with prior results. FindPatterns passes its
            ' atResults on to RunPatterns, where RebuildPatterns decodes them so that forming
            ' patterns can be continued.
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Index layout of tPattern.afMeasurments; enuNumMeasurements is its length. Pivot_Term must
    ''' stay first, because DumpPattern writes the pivot term into element 0 directly.
    ''' </summary>
    Public Enum enuMEAS
        Pivot_Term
        Break_Type
        Num_Pivots
        Leadin_Height
        Leadin_Width
        Left_Consolidation_Height
        Right_Consolidation_Height
        Consolidation_Width
        Pattern_Length
        Centerline_Slope
        Upperline_Slope
        Lowerline_Slope
        Aspect_Ratio
        Leadin_Retracement
        Leadin_Ratio
        Centerline_Variance
        Width_Ratio
        enuNumMeasurements
    End Enum
    ''' <summary>
    ''' Positions in mafParamValue. enuNumParameters equals the 35 entries of the constructor's
    ''' arrays, and the order here must match theirs.
    ''' </summary>
    Public Enum enuPARMS
        enuParmPivotTerm
        enuParmBreakType
        enuParmDisplayTarget
        enuParmMinPoints
        enuParmMinLeadinHeight
        enuParmMaxLeadinHeight
        enuParmMinLeadinWidth
        enuParmMaxLeadinWidth
        enuParmMinLeftConsolidationHeight
        enuParmMaxLeftConsolidationHeight
        enuParmMinRightConsolidationHeight
        enuParmMaxRightConsolidationHeight
        enuParmMinConsolidationWidth
        enuParmMaxConsolidationWidth
        enuParmR2
        enuParmMaxBreakDistFactor
        enuParmMaxCenterLineVariance
        enuParmMaxCenterLineSlope
        enuParmMaxUpperLineSlope
        enuParmmaxLowerLineSlope
        enuParmMinAspectRatio
        enuParmMaxAspectRatio
        enuParmHorzTargetFactor
        enuParmMinLeadinRatio
        enuParmmaxLeadinRatio
        enuParmMaxLeadInRetracement
        enuParmMaxPatternRetraceFactor
        enuParmMaxOppositeExtension
        enuParmMinPatternLength
        enuParmMaxPatternLength
        enuParmCenterlineAllowance
        enuParmAnchorToEBFactor
        enuParmPatterns
        enuParmMinWidthRatio
        enuParmmaxWidthRatio
        enuNumParameters
    End Enum
    Public ReadOnly Property NumUserParms As Integer
        Get
            'Determines the number of user editable parameters.
            Dim nParm, nCount As Integer
            ' The result equals the full parameter count as long as the constructor's all-True
            ' flags are left unchanged.
            For nParm = 0 To UBound(mabParmIsEditable)
                If mabParmIsEditable(nParm) Then
                    nCount += 1
                End If
            Next
            Return nCount
        End Get
    End Property
    Default Public Overrides ReadOnly Property ParameterEditable(nIndex As Integer) As Boolean
        Get
            ' An index outside the flag array reports False instead of raising.
            If nIndex < 0 Or nIndex >= mabParmIsEditable.Length Then
                Return False
            Else
                Return mabParmIsEditable(nIndex)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Searches only nStartRec to nEndRec, but seeds the search with atResults. Patterns that were
    ''' still forming at the previous end can then be extended instead of found again.
    ''' </summary>
    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, atResults() As TypePatternResult, nStartRec As Integer, nEndRec As Integer) As TypePatternResult()
        Dim slResults As New SortedList, slFormingResults As New SortedList 'the pattern data and a forming pattern (unused here)
        ' With four or fewer records, Exit Function leaves the returned array as Nothing.
        If oDP.NumRec <= 4 Then Exit Function
        'User-input parameters
        mnMinPoints = CInt(mafParamValue(enuPARMS.enuParmMinPoints))
        mfLSFitR2 = mafParamValue(enuPARMS.enuParmR2)
        RunPatterns(nStartRec, nEndRec, oDP, oIndicatorLib, Nothing, atResults, slResults, slFormingResults)
        Return GetResults(slResults)
    End Function
    ''' <summary>
    ''' Runs over every record with no prior results, so every pattern is found from scratch, and
    ''' returns the full pattern data.
    ''' </summary>
    Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
        Dim slResults As New SortedList, slFormingResults As New SortedList 'the pattern data and a forming pattern (unused here)
        If oDP.NumRec <= 4 Then Exit Function
        RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, Nothing, Nothing, slResults, slFormingResults)
        Return GetData(slResults)
    End Function
    ''' <summary>
    ''' Runs the full search and collects each pattern's lines into one CMultiLines, plotted in a
    ''' single call at the end. RunPatterns also loads mbDisplayTarget, which DrawPatternLines
    ''' reads.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim slResults As New SortedList, slFormingData As New SortedList
        Dim tPattern As structPatterns
        Dim oLines As New CMultiLines, oBlob As CBlob

        RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, oPlot, Nothing, slResults, slFormingData)
        Dim afPriceBounds()() As Single = {oDP.ArrLow, oDP.ArrHigh}
        For Each de As DictionaryEntry In slResults
            tPattern = CType(de.Value, structPatterns)
            oBlob = CType(tPattern.oBlob, CBlob)
            DrawPatternLines(oBlob, tPattern.tKey.nStartRec, tPattern.tKey.nEndRec, tPattern.nDirection, tPattern.tKey.nType, oLines, oDP)
            tPattern = Nothing
        Next
        oLines.PlotPriceMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot)
    End Sub
    ''' <summary>
    ''' Redraws one stored result without searching. The form date locates the form record, and the
    ''' stored blob is decoded back into trendlines between nStartRec and nEndRec.
    ''' </summary>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase,
                                             ByVal oPlot As CSystemPlotBase, ByVal tResult As TypePatternResult,
                                             ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim oBlob As CBlob, oLines As New CMultiLines

        Dim afPriceBounds()() As Single = {oDP.ArrLow, oDP.ArrHigh}
        Dim nZigZagNdx As Integer = oDP.FindRecordByDate(tResult.dFormDate)
        If nZigZagNdx < 0 Then Exit Sub

        'User-input parameters
        mnMinPoints = CInt(mafParamValue(enuPARMS.enuParmMinPoints))
        mfLSFitR2 = mafParamValue(enuPARMS.enuParmR2)
        mbDisplayTarget = (mafParamValue(enuPARMS.enuParmDisplayTarget) <> 0)
        'Convert the data to structure
        oBlob = CBlob.DecodeBlob(tResult.anBlobData, nStartRec, nEndRec, nZigZagNdx, mfLSFitR2, mnMinPoints,
                                 tResult.nType,
                                 tResult.nDirection, oDP)
        ' Out-of-range record arguments give Nothing, and decoded records past the data set
        ' bHasError. Either way nothing is drawn.
        If oBlob Is Nothing OrElse oBlob.bHasError Then Exit Sub
        DrawPatternLines(oBlob, nStartRec, nEndRec, tResult.nDirection, tResult.nType, oLines, oDP)
        oLines.PlotPriceMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot)
    End Sub
    ''' <summary>
    ''' Geometry of one pattern. oTLs holds the lower line at index 0 and the upper line at index 1,
    ''' matching the Low and High values of enuDataSelection. oLITL, oEBTL and oBreakTL are set to
    ''' members of that same array, so a change made through one is seen through the others.
    ''' EncodeBlob and DecodeBlob move this geometry to and from the byte array kept in a result.
    ''' </summary>
    Public Class CBlob
        Public nLI As Integer
        Public nEB As Integer
        Public nLIDataSelection As CTrendline.enuDataSelection
        Public nPivotTerm As enuTerm
        Public nAnchor As Integer
        Public oTLs() As CTrendline
        Public oEBTL As CTrendline
        Public oLITL As CTrendline
        Public oBreakTL As CTrendline
        Public oMidLine As CTrendline
        Public bHasError As Boolean
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Stores each record as an offset from nStartRec, all at one bit width fitted to the
        ''' largest offset. Layout: 1 bit LI data selection, 2 bits pivot term, 4 bits width, then
        ''' six offsets: nLI, nEB, the upper line's first and last found, and the lower line's first
        ''' and last found. A flag bit follows and, when set, the break bar offset.
        ''' </summary>
        Public Function EncodeBlob(ByVal nStartRec As Integer, ByVal nEndRec As Integer) As Byte()
            Dim oBitEncoder As New CBitEncoder
            ' Example: nStartRec 1000, with the latest of nEndRec and the two last-found pivots at
            ' 1300, gives 300. The loop shifts 300 right nine times before it reaches 0, so each
            ' offset takes 9 bits.
            Dim nLastRecord As Integer = Math.Max(nEndRec, Math.Max(oTLs(1).IndexLastFound,
                                                                    oTLs(0).IndexLastFound)) - nStartRec
            Dim byBCW As Integer
            Do While nLastRecord > 0
                byBCW += 1
                nLastRecord >>= 1
            Loop
            ' A width above 15 does not fit the 4-bit field. A span of 32768 or more records
            ' therefore sets bHasError and returns Nothing.
            If byBCW > 15 Then bHasError = True : Return Nothing
            oBitEncoder.OpenBitEncoder(26)
            oBitEncoder.Encode(1, nLIDataSelection) '1 bit
            oBitEncoder.Encode(2, nPivotTerm) '2 bit
            oBitEncoder.Encode(4, byBCW) '4 bits
            oBitEncoder.Encode(byBCW, nLI - nStartRec)
            oBitEncoder.Encode(byBCW, nEB - nStartRec)
            oBitEncoder.Encode(byBCW, oTLs(1).IndexFirstFound - nStartRec)
            oBitEncoder.Encode(byBCW, oTLs(1).IndexLastFound - nStartRec)
            oBitEncoder.Encode(byBCW, oTLs(0).IndexFirstFound - nStartRec)
            oBitEncoder.Encode(byBCW, oTLs(0).IndexLastFound - nStartRec)
            ' The break bar is written only when it falls before nEndRec; otherwise DecodeBlob
            ' uses nEndRec as the break bar. This covers breakouts whose key already ends on the
            ' break bar.
            If oBreakTL IsNot Nothing AndAlso oBreakTL.IndexBreakBounce < nEndRec Then
                oBitEncoder.Encode(1, True)
                oBitEncoder.Encode(byBCW, oBreakTL.IndexBreakBounce - nStartRec)
            Else
                oBitEncoder.Encode(1, False)
            End If
            EncodeBlob = oBitEncoder.CloseBitEncoder()
            bHasError = bHasError Or oBitEncoder.HasError
        End Function
        ''' <summary>
        ''' Reverses EncodeBlob, reading the same fields in the same order and widths. Each
        ''' trendline is rebuilt from just its first and last found pivots, by a least-squares fit
        ''' on highs for the upper line and lows for the lower. The midline is left unset, and
        ''' DrawPatternLines fits it when it is needed.
        ''' </summary>
        Public Shared Function DecodeBlob(ByVal aByte() As Byte, ByVal nStartRec As Integer,
                                          ByVal nEndRec As Integer, ByVal nFormRec As Integer,
                                          ByVal fLSFitR2 As Single, ByVal nMinPoints As Integer,
                                          ByVal nPatternType As enuPatternType,
                                          ByVal nPatternDir As enuSignalSign, ByVal oDP As CNSDPBase) As CBlob
            Dim oBitEncoder As New CBitEncoder
            Dim nBCW As Integer
            Dim oData As New CBlob
            Dim oTLs() As CTrendline = {New CTrendline(fLSFitR2, nMinPoints), New CTrendline(fLSFitR2, nMinPoints)}
            oTLs(1).DataSelection = CTrendline.enuDataSelection.High
            oTLs(0).DataSelection = CTrendline.enuDataSelection.Low
            oTLs(1).StepDir = 1
            oTLs(0).StepDir = 1
            oData.oTLs = oTLs
            Dim oUpper As CTrendline = oTLs(1)
            Dim oLower As CTrendline = oTLs(0)
            ' The three record arguments are checked against the data before any bits are read.
            ' Any value out of range returns Nothing instead of a blob.
            If nStartRec < 0 Or nStartRec >= oDP.NumRec OrElse nEndRec < 0 Or nEndRec >= oDP.NumRec OrElse
                nFormRec < 0 Or nFormRec >= oDP.NumRec Then Return Nothing
            oBitEncoder.OpenBitDecoder(aByte)
            oData.nLIDataSelection = CType(CInt(oBitEncoder.Decode(1, GetType(Integer))), CTrendline.enuDataSelection)
            oData.nPivotTerm = CType(CInt(oBitEncoder.Decode(2, GetType(Integer))), enuTerm)
            nBCW = CInt(oBitEncoder.Decode(4, GetType(Integer)))
            oData.nLI = CInt(oBitEncoder.Decode(nBCW, GetType(Integer))) + nStartRec
            oData.nEB = CInt(oBitEncoder.Decode(nBCW, GetType(Integer))) + nStartRec
            oUpper.IndexFirstFound = CInt(oBitEncoder.Decode(nBCW, GetType(Integer))) + nStartRec
            oUpper.IndexLastFound = CInt(oBitEncoder.Decode(nBCW, GetType(Integer))) + nStartRec
            oLower.IndexFirstFound = CInt(oBitEncoder.Decode(nBCW, GetType(Integer))) + nStartRec
            oLower.IndexLastFound = CInt(oBitEncoder.Decode(nBCW, GetType(Integer))) + nStartRec
            Dim nBreakRec As Integer
            If CBool(oBitEncoder.Decode(1, GetType(Boolean))) Then
                nBreakRec = CInt(oBitEncoder.Decode(nBCW, GetType(Integer))) + nStartRec
            Else
                nBreakRec = nEndRec
            End If
            oBitEncoder.CloseBitDecoder()
            ' Both lines end one bar before the break bar, and both take the form record as their
            ' found-at record.
            oUpper.IndexLastData = nBreakRec - 1
            oUpper.IndexFoundAt = nFormRec
            oUpper.SetTouchingPivots({oUpper.IndexFirstFound, oUpper.IndexLastFound})
            CLeastSquares.LinearFit(oDP.ArrHigh, oUpper.TouchingPivots, 1, oUpper.CoefA, oUpper.CoefB, oUpper.CorrelationCoef)
            oUpper.IsValid = True

            oLower.IndexLastData = nBreakRec - 1
            oLower.IndexFoundAt = nFormRec
            oLower.SetTouchingPivots({oLower.IndexFirstFound, oLower.IndexLastFound})
            CLeastSquares.LinearFit(oDP.ArrLow, oLower.TouchingPivots, 1, oLower.CoefA, oLower.CoefB,
                                    oLower.CorrelationCoef)
            oLower.IsValid = True
            oData.nAnchor = nStartRec
            ' nLIDataSelection (0 or 1) indexes oTLs directly, and ReverseData picks the other
            ' line as the EB line. The two lines then start their data at nLI and nEB.
            oData.oLITL = oData.oTLs(oData.nLIDataSelection)
            oData.oLITL.IndexFirstData = oData.nLI
            oData.oEBTL = oData.oTLs(CTrendline.ReverseData(oData.nLIDataSelection))
            oData.oEBTL.IndexFirstData = oData.nEB
            ' Only a breakout gets a break line. Its side comes from the stored direction through
            ' SignToData, and it takes the decoded break bar.
            If nPatternType = enuPatternType.Breakout Then
                oData.oBreakTL = oData.oTLs(CTrendline.SignToData(nPatternDir))
                oData.oBreakTL.FoundBreak = True
                oData.oBreakTL.IndexBreakBounce = nBreakRec
            End If
            ' Records past the end of the data are flagged through bHasError rather than returning
            ' Nothing, so callers check both.
            oData.bHasError = oData.bHasError Or oBitEncoder.HasError Or nBreakRec >= oDP.NumRec _
                Or oUpper.IndexLastFound >= oDP.NumRec Or oLower.IndexLastFound >= oDP.NumRec
            Return oData
        End Function
    End Class
    ''' <summary>
    ''' Adds to oLines the two trendlines, a midline through the closes, lines marking the pattern's
    ''' height and, when Display Target is on, a projected target. A breakout passes the break
    ''' line's data selection (0 or 1) to AddNewLine as the style value for the trendlines. A
    ''' pattern without a break passes 2.
    ''' </summary>
    Private Sub DrawPatternLines(ByVal oBlob As CBlob, ByVal nStartRec As Integer, ByVal nEndRec As Integer,
                                 ByVal nDirection As enuSignalSign, ByVal nType As enuPatternType,
                                 ByRef oLines As CMultiLines, ByVal oDP As CNSDPBase)
        Dim nLineStyle As Short
        Dim nEndingRecord As Integer
        Dim fLineLowY As Single, nLowX As Integer, fLowY As Single, nTargetX As Integer, fTargetY As Single

        Dim afPriceBounds()() As Single = {oDP.ArrLow, oDP.ArrHigh}
        If (nType = enuPatternType.Breakout) Then
            nLineStyle = oBlob.oBreakTL.DataSelection
        Else
            nLineStyle = 2
        End If
        ' Each trendline is drawn from its first to its last data record, at the values the line
        ' itself gives at those records.
        Dim oUpper As CTrendline = oBlob.oTLs(CTrendline.enuDataSelection.Low)
        oLines.AddNewLine(oUpper.IndexFirstData, oUpper(oUpper.IndexFirstData), oUpper.IndexLastData,
                          oUpper(oUpper.IndexLastData), nLineStyle, enuBoxStyle.NoBox, oDP)
        oUpper = Nothing
        Dim oLower As CTrendline = oBlob.oTLs(CTrendline.enuDataSelection.High)
        oLines.AddNewLine(oLower.IndexFirstData, oLower(oLower.IndexFirstData), oLower.IndexLastData,
                          oLower(oLower.IndexLastData), nLineStyle, enuBoxStyle.NoBox, oDP)
        oLower = Nothing

        'Fit the center line
        If oBlob.oMidLine Is Nothing Then
            oBlob.oMidLine = New CTrendline(1, 2)
            oBlob.oMidLine.IndexFirstData = oBlob.nLI
            If oBlob.oBreakTL IsNot Nothing AndAlso oBlob.oBreakTL.IndexBreakBounce < nEndRec Then
                oBlob.oMidLine.IndexLastData = oBlob.oBreakTL.IndexBreakBounce - 1
            Else
                oBlob.oMidLine.IndexLastData = nEndRec - 1
            End If
            oBlob.oMidLine.StepDir = 1
            oBlob.oMidLine.SimpleFit(oDP.ArrClose)
        End If
        oUpper = oBlob.oMidLine
        oLines.AddNewLine(oUpper.IndexFirstData, oUpper(oUpper.IndexFirstData), oUpper.IndexLastData,
                          oUpper(oUpper.IndexLastData), 2, enuBoxStyle.NoBox, oDP)
        oUpper = Nothing

        'Add the target line.
        nLowX = nStartRec
        ' nTargetX is the middle of the midline and fTargetY the midline price there. Example: a
        ' midline starting at 100 with LengthFromFirstData 40 gives nTargetX 120.
        nTargetX = oBlob.oMidLine.IndexFirstData + (oBlob.oMidLine.LengthFromFirstData / 2)
        fTargetY = oBlob.oMidLine(nTargetX)
        ' fLowY is the price at nStartRec on the side opposite the LI line, and fLineLowY the
        ' LI-side price at nLI. The next three lines draw a horizontal at fTargetY from nStartRec
        ' to nTargetX, and verticals at nStartRec and at nLI reaching those two prices.
        fLowY = afPriceBounds(CTrendline.ReverseData(oBlob.nLIDataSelection))(nLowX)
        fLineLowY = afPriceBounds(oBlob.nLIDataSelection)(oBlob.nLI)
        oLines.AddNewLine(nLowX, fTargetY, nTargetX, fTargetY, 2, enuBoxStyle.NoBox, oDP)
        oLines.AddNewLine(nLowX, fLowY, nLowX, fTargetY, 2, enuBoxStyle.NoBox, oDP)
        oLines.AddNewLine(oBlob.nLI, fTargetY, oBlob.nLI, fLineLowY, 2, enuBoxStyle.NoBox, oDP)

        'Add the rectangle target line
        nEndingRecord = nTargetX + (nTargetX - nLowX)
        If mbDisplayTarget And nEndingRecord < oDP.NumRec Then
            Dim pTargetPrice As Single
            ' When the break direction maps to the LI line's side, the target lies a full height
            ' beyond fTargetY; otherwise it comes back half the height. With fTargetY 50 and fLowY
            ' 40, the target is 60 in the first case and 45 in the second.
            If CTrendline.SignToData(nDirection) = oBlob.nLIDataSelection Then
                pTargetPrice = fTargetY + (fTargetY - fLowY)
            Else
                pTargetPrice = fTargetY - ((fTargetY - fLowY) / 2.0F)
            End If
            oLines.AddNewLine(nTargetX, fTargetY, nEndingRecord, fTargetY, 2, enuBoxStyle.NoBox, oDP)
            oLines.AddNewLine(nEndingRecord, fTargetY, nEndingRecord, pTargetPrice, 2, enuBoxStyle.NoBox,
                              oDP)
            ' A short horizontal tick marks the target price, clipped on the right to the last
            ' record.
            oLines.AddNewLine(nEndingRecord - 2, pTargetPrice, Math.Min(nEndingRecord + 2, oDP.NumRec - 1),
                              pTargetPrice, 2, enuBoxStyle.NoBox, oDP)
        End If
    End Sub
    ''' <summary>
    ''' sPattern is matched against the four-letter codes that PatternCodeDescriptor builds: upper
    ''' line slope letter, lower line slope letter, shape letter (N, W, P or E) and midline slope
    ''' letter. Codes not listed fall to Case Else. This includes the X given to patterns without a
    ''' breakout, which yields Consolidation: X.
    ''' </summary>
    Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            Dim sTerm As String, sPattern As String, sAngle As String, sTime As String
            Dim sName As String
            ParseThePatternKey(sKey, sTerm, sPattern, sAngle, sTime)
            Select Case sPattern
                Case "PPNP"
                    sName = "Rising Pennant"
                Case "PPWP"
                    sName = "Rising Wedge"
                Case "PPNZ"
                    sName = "Rising Pennant"
                Case "PPWZ"
                    sName = "Rising Wedge"
                Case "PPNM"
                    sName = "Rising Pennant"
                Case "PPWM"
                    sName = "Rising Wedge"
                Case "PPPP"
                    sName = "Rising Flag"
                Case "PPPZ"
                    sName = "Rising Flag"
                Case "PPPM"
                    sName = "Rising Flag"
                Case "PPEP"
                    sName = "Rising Expanding Triangle"
                Case "PPEZ"
                    sName = "Rising Expanding Triangle"
                Case "PPEM"
                    sName = "Rising Expanding Triangle"
                Case "PZEP"
                    sName = "Expanding Triangle"
                Case "PZEZ"
                    sName = "Expanding Triangle"
                Case "PZEM"
                    sName = "Expanding Triangle"
                Case "ZPNP"
                    sName = "Ascending Triangle"
                Case "ZPWP"
                    sName = "Ascending Triangle"
                Case "ZPNZ"
                    sName = "Ascending Triangle"
                Case "ZPWZ"
                    sName = "Ascending Triangle"
                Case "ZPNM"
                    sName = "Ascending Triangle"
                Case "ZPWM"
                    sName = "Ascending Triangle"
                Case "PMEP"
                    sName = "Rising Expanding Triangle"
                Case "PMEZ"
                    sName = "Expanding Triangle"
                Case "PMEM"
                    sName = "Falling Expanding Triangle"
                Case "ZZPP"
                    sName = "Rectangle"
                Case "ZZPZ"
                    sName = "Rectangle"
                Case "ZZPM"
                    sName = "Rectangle"
                Case "MPNP"
                    sName = "Rising Pennant"
                Case "MPWP"
                    sName = "Rising Wedge"
                Case "MPNZ"
                    sName = "Triangle"
                Case "MPWZ"
                    sName = "Wedge"
                Case "MPNM"
                    sName = "Falling Pennant"
                Case "MPWM"
                    sName = "Falling Wedge"
                Case "MZNP"
                    sName = "Descending Triangle"
                Case "MZWP"
                    sName = "Descending Triangle"
                Case "MZNM"
                    sName = "Descending Triangle"
                Case "MZWM"
                    sName = "Descending Triangle"
                Case "MZNZ"
                    sName = "Descending Triangle"
                Case "MZWZ"
                    sName = "Descending Triangle"
                Case "ZMEM"
                    sName = "Expanding Triangle"
                Case "ZMEZ"
                    sName = "Expanding Triangle"
                Case "ZMEP"
                    sName = "Expanding Triangle"
                Case "MMEP"
                    sName = "Falling Expanding Triangle"
                Case "MMEZ"
                    sName = "Falling Expanding Triangle"
                Case "MMEM"
                    sName = "Falling Expanding Triangle"
                Case "MMPP"
                    sName = "Falling Flag"
                Case "MMPM"
                    sName = "Falling Flag"
                Case "MMPZ"
                    sName = "Falling Flag"
                Case "MMNP"
                    sName = "Falling Pennant"
                Case "MMWP"
                    sName = "Falling Wedge"
                Case "MMNZ"
                    sName = "Falling Pennant"
                Case "MMWZ"
                    sName = "Falling Wedge"
                Case "MMNM"
                    sName = "Falling Pennant"
                Case "MMWM"
                    sName = "Falling Wedge"
                Case Else
                    sName = "Consolidation: " & sPattern
            End Select
            Return sName
        End Get
    End Property
    Public Overrides Function PatternDescriptionFromCode(sCode As String) As String
        Return "Dummy Description"
    End Function
    Public Overrides Function GetAllPatternCodes() As String()
        Return {"All"}
    End Function
    Public Overrides Function GetPatternCodeFromKey(sKey As String) As String
        Return sKey
    End Function
    Public Overrides Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
        'This function is a stub for compliance.
        Return Nothing
    End Function
    ''' <summary>
    ''' Loads every parameter into the shared fields, prepares pivot data, restores prior results,
    ''' then runs the search once for each enabled pivot term. oTLData carries the pivots of the
    ''' term being searched and is re-initialized for each term. oSTPData keeps short-term pivots
    ''' throughout and is used only for the average pivot swing.
    ''' </summary>
    Private Sub RunPatterns(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal atResults() As TypePatternResult, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)
        Const nFIRSTPIVOTTERM As Integer = 1
        Dim nPivotIndex As Integer
        Dim oTLData, oSTPData As CTrendline.structData

        'User-input parameters
        mnMinPoints = CInt(mafParamValue(enuPARMS.enuParmMinPoints))
        mfLSFitR2 = mafParamValue(enuPARMS.enuParmR2)

        mnPivotTerm = CInt(mafParamValue(enuPARMS.enuParmPivotTerm))
        mnFindReversals = CInt(mafParamValue(enuPARMS.enuParmBreakType))
        mfMinLeadinHeight = mafParamValue(enuPARMS.enuParmMinLeadinHeight)
        mfMaxLeadinHeight = mafParamValue(enuPARMS.enuParmMaxLeadinHeight)
        mnMinLeadinWidth = CInt(mafParamValue(enuPARMS.enuParmMinLeadinWidth))
        mnMaxLeadinWidth = CInt(mafParamValue(enuPARMS.enuParmMaxLeadinWidth))
        mfMinLeftConsolidationHeight = mafParamValue(enuPARMS.enuParmMinLeftConsolidationHeight)
        mfMaxLeftConsolidationHeight = mafParamValue(enuPARMS.enuParmMaxLeftConsolidationHeight)
        mfMinRightConsolidationHeight = mafParamValue(enuPARMS.enuParmMinRightConsolidationHeight)
        mfMaxRightConsolidationHeight = mafParamValue(enuPARMS.enuParmMaxRightConsolidationHeight)
        mnMinConsolidationWidth = CInt(mafParamValue(enuPARMS.enuParmMinConsolidationWidth))
        mnMaxConsolidationWidth = CInt(mafParamValue(enuPARMS.enuParmMaxConsolidationWidth))

        mfMaxBreakDistFactor = mafParamValue(enuPARMS.enuParmMaxBreakDistFactor)
        mfMaxCenterLineVariance = mafParamValue(enuPARMS.enuParmMaxCenterLineVariance)
        mfMaxCenterLineSlope = mafParamValue(enuPARMS.enuParmMaxCenterLineSlope)
        mfMaxUpperLineSlope = mafParamValue(enuPARMS.enuParmMaxUpperLineSlope)
        mfMaxLowerLineSlope = mafParamValue(enuPARMS.enuParmmaxLowerLineSlope)
        mfMinAspectRatio = mafParamValue(enuPARMS.enuParmMinAspectRatio)
        mfMaxAspectRatio = mafParamValue(enuPARMS.enuParmMaxAspectRatio)
        mfHorzTargetFactor = mafParamValue(enuPARMS.enuParmHorzTargetFactor)
        mfMinLeadinRatio = mafParamValue(enuPARMS.enuParmMinLeadinRatio)
        mfMaxLeadinRatio = mafParamValue(enuPARMS.enuParmmaxLeadinRatio)
        mfMaxLeadinRetracement = mafParamValue(enuPARMS.enuParmMaxLeadInRetracement)
        mfMaxPatternRetraceFactor = mafParamValue(enuPARMS.enuParmMaxPatternRetraceFactor)
        mfMaxOppositeExtension = mafParamValue(enuPARMS.enuParmMaxOppositeExtension)
        mnMinPatternLength = CInt(mafParamValue(enuPARMS.enuParmMinPatternLength))
        mnMaxPatternLength = CInt(mafParamValue(enuPARMS.enuParmMaxPatternLength))
        mfCenterlineAllowance = mafParamValue(enuPARMS.enuParmCenterlineAllowance)
        mfAnchorToEBFactor = mafParamValue(enuPARMS.enuParmAnchorToEBFactor)
        mbDisplayTarget = (mafParamValue(enuPARMS.enuParmDisplayTarget) <> 0)
        nPatternsToReturn = CInt(mafParamValue(enuPARMS.enuParmPatterns))
        mfMinWidthRatio = mafParamValue(enuPARMS.enuParmMinWidthRatio)
        mfMaxWidthRatio = mafParamValue(enuPARMS.enuParmmaxWidthRatio)

        ' Both data sets get a 14-bar average true range. Only oSTPData gets its pivots here;
        ' oTLData receives them per term in the loop below.
        oTLData = New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)
        oTLData.InitAverageTrueRange(14, oIndicatorLib)
        oSTPData = New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)
        oSTPData.InitPivotPoints(enuTerm.STP, oIndicatorLib)
        oSTPData.InitAverageTrueRange(14, oIndicatorLib)

        'Attempt to resurrect previous patterns
        If RebuildPatterns(atResults, slPatternData, slFormingData, oTLData) Then
            atResults = Nothing
            slPatternData = New SortedList()
            slFormingData = New SortedList()
        End If

        'Consolidations are identified by the LI.  Then they branch into each of the relevant pivot terms.
        nPivotIndex = nFIRSTPIVOTTERM
        For nPivotTerm As enuTerm = enuTerm.STP To enuTerm.LTP
            If (mnPivotTerm And nPivotIndex) <> 0 Then
                oTLData.InitPivotPoints(nPivotTerm, oIndicatorLib)
                PatternConsolidations(nStartRec, nEndRec, oTLData, oSTPData, slPatternData, slFormingData)
            End If
            nPivotIndex <<= 1
        Next
        slPatternData.TrimToSize()
    End Sub
    ''' <summary>
    ''' Patterns still forming from prior results are continued first, but only those found on the
    ''' pivot term now loaded in oTLData. Their average pivot swing is taken at the data's last
    ''' record on the low side. ExtendPattern adds results to slPatternData only, and new patterns
    ''' are searched afterwards.
    ''' </summary>
    Private Sub PatternConsolidations(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oTLData As CTrendline.structData, ByVal oSTPData As CTrendline.structData, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)
        Dim oBlob As CBlob
        Dim fAPS As Single

        'Extend the forming patterns, then look for new ones.
        If slFormingData.Count > 0 Then
            fAPS = CTrendline.GetAvgPivotSwing(oSTPData, oTLData.NumRec, CTrendline.enuDataSelection.Low, mnAPSPeriod)
            For Each de As DictionaryEntry In slFormingData
                oBlob = CType(CType(de.Value, structPatterns).oBlob, CBlob)
                If oBlob.nPivotTerm = oTLData.nPivotTerm Then ExtendPattern(oTLData, CType(de.Value, structPatterns), slPatternData, fAPS)
            Next
        End If
        FindNewPatterns(nStartRec, nEndRec, oTLData, oSTPData, slPatternData)
    End Sub
    ''' <summary>
    ''' Each pivot from nStartRec onward becomes a candidate, with a fresh CBlob holding an upper
    ''' and a lower trendline. TestConstraints fits and checks them and records a pattern that has
    ''' already broken. It returns True only for one still forming, which ExtendPattern then follows
    ''' forward.
    ''' </summary>
    Private Sub FindNewPatterns(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oTLData As CTrendline.structData, ByVal oSTPData As CTrendline.structData, ByRef slPatternData As SortedList)
        Dim nPivotZZNdx As Integer, nPivotRec As Integer
        Dim oZZPivot As CTrendline.enuDataSelection
        Dim tPattern As structPatterns, oBlob As CBlob
        Dim fAPS As Single

        ' GetNextPivot advances both variables from these starting values. The test below discards
        ' any pivot whose index falls before nStartRec.
        nPivotZZNdx = -1 : nPivotRec = nStartRec
        Do While CTrendline.GetNextPivot(oTLData, oZZPivot, nPivotZZNdx, nPivotRec)
            If nPivotZZNdx >= nStartRec Then
                oBlob = New CBlob()
                tPattern.oBlob = oBlob
                oBlob.oTLs = {New CTrendline(mfLSFitR2, mnMinPoints), New CTrendline(mfLSFitR2, mnMinPoints)}
                'Initialize the two lines based on the pivot
                oBlob.oTLs(CTrendline.enuDataSelection.High).DataSelection = CTrendline.enuDataSelection.High
                oBlob.oTLs(CTrendline.enuDataSelection.Low).DataSelection = CTrendline.enuDataSelection.Low
                oBlob.oTLs(CTrendline.enuDataSelection.High).StepDir = 1
                oBlob.oTLs(CTrendline.enuDataSelection.Low).StepDir = 1
                ' The average pivot swing is measured at this pivot, on its own side, over
                ' mnAPSPeriod swings.
                fAPS = CTrendline.GetAvgPivotSwing(oSTPData, nPivotZZNdx, oZZPivot, mnAPSPeriod)
                ' A new zeroed array for each candidate keeps values from a rejected candidate out
                ' of the next one.
                tPattern.afMeasurments = New Single(CInt(enuMEAS.enuNumMeasurements) - 1) {}
                If TestConstraints(oTLData, nPivotZZNdx, nPivotRec, tPattern, slPatternData, fAPS) Then ExtendPattern(oTLData, tPattern, slPatternData, fAPS)
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Fits both lines backward from the pivot, decides which is the LI line and which the EB line,
    ''' finds the anchor, and checks slopes and aspect ratio. Returns True only when the shape
    ''' passes and neither line has broken by the form record. A shape that already broke is
    ''' recorded here and the function returns False, so no ExtendPattern follows.
    ''' </summary>
    Private Function TestConstraints(ByVal oTLData As CTrendline.structData, ByVal nPivotRec As Integer,
                                     ByVal nPivotZZNdx As Integer, ByRef tPattern As structPatterns,
                                     ByRef slPatternData As SortedList, ByVal fAPS As Single) As Boolean

        Dim oBlob As CBlob = CType(tPattern.oBlob, CBlob)
        Dim oUpper As CTrendline = oBlob.oTLs(CTrendline.enuDataSelection.High)
        Dim oLower As CTrendline = oBlob.oTLs(CTrendline.enuDataSelection.Low)
        oUpper.IndexFoundAt = nPivotZZNdx
        ' Each line is fitted backward over pivots until the R2 test fails. A line that cannot be
        ' fitted ends the candidate.
        oUpper.ReverseFitPivots(CTrendline.enuStopCondition.StopAtR2Failure, nPivotRec, oTLData, True)
        If Not oUpper.IsValid Then Return False
        oLower.IndexFoundAt = nPivotZZNdx
        oLower.ReverseFitPivots(CTrendline.enuStopCondition.StopAtR2Failure, nPivotRec, oTLData, True)
        If Not oLower.IsValid Then Return False
        tPattern.nFormRec = nPivotZZNdx
        ' The form record and, for now, the key's end are both the index passed as nPivotZZNdx.
        tPattern.tKey.nEndRec = nPivotZZNdx
        ' First found pivots of the lower (index 0) and upper (index 1) lines. They are saved
        ' before the lines are altered, so nLI can later be picked by data selection.
        Dim nPivotRecs() As Integer = {oLower.IndexFirstFound, oUpper.IndexFirstFound}
        ' Each line's data is set to end at its last found pivot and passed through
        ' ReduceDataNBars. It is then searched backward for a break, up to MaxLengthTillBreak bars
        ' before its first data.
        oUpper.IndexLastData = oUpper.IndexLastFound
        oUpper.ReduceDataNBars(oTLData)
        oUpper.IndexFoundAt = oUpper.IndexLastFound
        oLower.IndexLastData = oLower.IndexLastFound
        oLower.ReduceDataNBars(oTLData)
        oLower.IndexFoundAt = oLower.IndexLastFound
        oUpper.IndexLastSearchBar = oUpper.IndexFirstData - MaxLengthTillBreak(oUpper, oLower, mfMaxBreakDistFactor)
        oUpper.ExtendToBreak(CTrendline.enuExtendConstraint.SimpleReverseExtension, CTrendline.enuExtendStop.StopAtBreak, oTLData)
        oLower.IndexLastSearchBar = oLower.IndexFirstData - MaxLengthTillBreak(oLower, oUpper, mfMaxBreakDistFactor)
        oLower.ExtendToBreak(CTrendline.enuExtendConstraint.SimpleReverseExtension, CTrendline.enuExtendStop.StopAtBreak, oTLData)
        'Eliminate, if both lines have broken or if neither one has broken.
        If oUpper.FoundReverseBreak = oLower.FoundReverseBreak Then Return False
        ' The line that broke going backward becomes the EB line, and the other becomes the LI
        ' line.
        If oLower.FoundReverseBreak Then
            oBlob.oEBTL = oLower
            oBlob.oLITL = oUpper
        Else
            oBlob.oEBTL = oUpper
            oBlob.oLITL = oLower
        End If
        ' nEB is where the EB line's data begins, and nLI is the LI line's first found pivot. The
        ' check below keeps only cases where EB first data ≤ nLI ≤ EB first found.
        oBlob.nEB = oBlob.oEBTL.IndexFirstData
        oBlob.nLIDataSelection = oBlob.oLITL.DataSelection
        oBlob.nLI = nPivotRecs(oBlob.nLIDataSelection)
        oBlob.nPivotTerm = oTLData.nPivotTerm
        'Eliminate if there is no equal base point
        If oBlob.oEBTL.IndexFirstData > oBlob.nLI OrElse oBlob.nLI > oBlob.oEBTL.IndexFirstFound Then Return False

        ' The line whose last found pivot comes later sets the right end of the midline and is
        ' passed to GetAnchors. On a tie the lower line is chosen.
        Dim oLastFoundTL As CTrendline = CType(IIf(oUpper.IndexLastFound > oLower.IndexLastFound, oUpper, oLower), CTrendline)
        Dim nLastSearchRec As Integer = oLastFoundTL.IndexLastFound
        oBlob.nAnchor = GetAnchors(oBlob.nLI, oBlob.nEB, tPattern.nFormRec, oBlob.oEBTL, oBlob.oLITL, oLastFoundTL,
                                   oBlob.oTLs, oTLData, tPattern)
        ' -1 means no acceptable anchor was found. Otherwise the anchor becomes the key's start
        ' record, and its distance to nLI the leadin width.
        If oBlob.nAnchor = -1 Then Return False
        tPattern.tKey.nStartRec = oBlob.nAnchor
        tPattern.afMeasurments(CInt(enuMEAS.Leadin_Width)) = oBlob.nLI - oBlob.nAnchor

        ' Both lines are then extended forward to the form record, fitting through any break they
        ' meet.
        oUpper.IndexLastSearchBar = tPattern.nFormRec
        oUpper.ExtendToBreak(CTrendline.enuExtendConstraint.FitTheBreak, CTrendline.enuExtendStop.StopAtBreak,
                             oTLData)
        oLower.IndexLastSearchBar = tPattern.nFormRec
        oLower.ExtendToBreak(CTrendline.enuExtendConstraint.FitTheBreak, CTrendline.enuExtendStop.StopAtBreak,
                             oTLData)
        'This is the center line of the consolidation.
        Dim fSlope As Single
        ' The center line joins the averages of the two lines at nLI and at the later last found
        ' pivot. NormalizedSlope scales its slope before it is compared with Max Centerline Slope.
        Dim nMidLineLowX As Integer = oBlob.nLI
        Dim nMidLineLowY As Single = AvgValue(oUpper, oLower, oBlob.nLI)
        Dim nMidLineHiX As Integer = nLastSearchRec
        Dim nMidLineHiY As Single = AvgValue(oUpper, oLower, nLastSearchRec)
        Dim fCoefA, fCoefB As Double

        CLeastSquares.PointSlope(nMidLineLowX, nMidLineLowY, nMidLineHiX, nMidLineHiY, fCoefA, fCoefB)

        tPattern.afMeasurments(CInt(enuMEAS.Upperline_Slope)) = LineSlopeInDegrees(APSSlope(nMidLineLowX, oUpper(nMidLineLowX), nMidLineHiX, oUpper(nMidLineHiX), fAPS))
        tPattern.afMeasurments(CInt(enuMEAS.Lowerline_Slope)) = LineSlopeInDegrees(APSSlope(nMidLineLowX, oLower(nMidLineLowX), nMidLineHiX, oLower(nMidLineHiX), fAPS))

        fSlope = NormalizedSlope(oTLData, CType(fCoefB, Single))
        tPattern.afMeasurments(CInt(enuMEAS.Centerline_Slope)) = fSlope

        'Eliminate if the center line is too steep
        If Math.Abs(fSlope) > mfMaxCenterLineSlope Then Return False

        'Upper Line slope
        fSlope = NormalizedSlope(oTLData, CSng((oUpper(nMidLineHiX) - oUpper(nMidLineLowX)) / (nMidLineHiX - nMidLineLowX)))
        tPattern.afMeasurments(CInt(enuMEAS.Upperline_Slope)) = fSlope
        If Math.Abs(fSlope) > mfMaxUpperLineSlope Then Return False

        'Lower Line slope
        fSlope = NormalizedSlope(oTLData, CSng((oLower(nMidLineHiX) - oLower(nMidLineLowX)) / (nMidLineHiX - nMidLineLowX)))
        tPattern.afMeasurments(CInt(enuMEAS.Lowerline_Slope)) = fSlope
        If Math.Abs(fSlope) > mfMaxLowerLineSlope Then Return False

        ' Aspect ratio measured from nEB; PerpendicularRatio explains the geometry.
        Dim fRatio As Single = PerpendicularRatio(oUpper, oLower, oBlob.nEB, fAPS)
        ReDim Preserve tPattern.afMeasurments(CInt(enuMEAS.enuNumMeasurements) - 1)

        tPattern.afMeasurments(CInt(enuMEAS.Aspect_Ratio)) = fRatio
        If fRatio < mfMinAspectRatio Or fRatio > mfMaxAspectRatio Then Return False

        ' A break during the forward extension makes this a breakout at once, and breaks on both
        ' lines reject it. The unbroken line is cut to end where the break line ends before the
        ' final tests.
        If oUpper.FoundBreak OrElse oLower.FoundBreak Then
            If oUpper.FoundBreak And oLower.FoundBreak Then Return False
            oBlob.oBreakTL = CType(IIf(oUpper.FoundBreak, oUpper, oLower), CTrendline)
            oBlob.oTLs(CTrendline.ReverseData(oBlob.oBreakTL.DataSelection)).IndexLastData = oBlob.oBreakTL.IndexLastData
            tPattern.tKey.nType = enuPatternType.Breakout
            tPattern.tKey.nEndRec = tPattern.nFormRec
            If PerformFinalTests(False, oTLData, tPattern, slPatternData) Then _
            DumpPattern(tPattern, oTLData, slPatternData)
        Else
            ' No break yet. Both lines are marked as found at the form record, and the candidate
            ' goes back to FindNewPatterns for ExtendPattern.
            oUpper.IndexFoundAt = tPattern.nFormRec
            oLower.IndexFoundAt = tPattern.nFormRec
            Return True
        End If
    End Function
    ''' <summary>
    ''' Searches back from nLI through earlier pivots on the EB line's side for the anchor, where
    ''' the leadin begins, and returns its record or -1. Every call rewrites the consolidation,
    ''' leadin and length measurements in tPattern, so they reflect the latest call. nRMP is the
    ''' right end: the form record, the break line's last data or the last record, depending on the
    ''' caller.
    ''' </summary>
    Private Function GetAnchors(ByVal nLI As Integer, ByVal nEB As Integer, ByVal nRMP As Integer, ByRef oEBTL As CTrendline,
                                ByRef oLITL As CTrendline, ByRef oRMPTL As CTrendline, ByRef oTLs() As CTrendline,
                                ByVal oTLData As CTrendline.structData, ByRef tPattern As structPatterns) As Integer
        Dim nPriorPivot As Integer, enuPriorDS As CTrendline.enuDataSelection
        Dim fLeadinHeight As Single, nLeadinWidth As Integer
        Dim nRMPLineDistFromEB, nRMPLineDistFromLI, fWidthRatio As Single
        Dim nEBPivots() As Integer = oTLData.Pivots.PivotFoundAt(oEBTL.DataSelection)
        Dim afEBPrices() As Single = oTLData.ArrData(oEBTL.DataSelection)
        Dim afLITLPrices() As Single = oTLData.ArrData(oLITL.DataSelection)
        Dim afRMPTLPrices() As Single = oTLData.ArrData(oRMPTL.DataSelection)
        Dim nDirection As Integer = oLITL.DataSign
        Dim oUpper As CTrendline = oTLs(CTrendline.enuDataSelection.High)
        Dim oLower As CTrendline = oTLs(CTrendline.enuDataSelection.Low)
        Dim nAnchor As Integer = -1
        Dim nPriorPriceRec As Integer
        Dim nRecord As Integer = nLI
        Dim fPriorPrice As Single
        Dim nClosestOppositePivot As Integer = -1
        ' Starting from the largest Single times nDirection makes the first pivot tested count as
        ' the most extreme.
        Dim fMostExtremePrice As Single = Single.MaxValue * nDirection
        Dim fHiY, fLowY As Single
        Dim nLowX, nHiX As Integer
        Dim fPriceAtLI As Single = afLITLPrices(nLI)
        Dim nTestWidth As Integer
        Dim nTestHeight, nConsolidationWidth As Single
        Dim fRatio, fLowRatio As Single
        ' nLeadinLineDist is the wider of the gaps between the LI and EB lines at nLI and at nRMP.
        ' The leadin and retracement ratios below divide by it.
        Dim nLeadinLineDist As Single = Math.Max(YDist(CSng(oLITL(nLI)), CSng(oEBTL(nLI))), YDist(CSng(oLITL(nRMP)), CSng(oEBTL(nRMP))))
        If CSng(oLITL(nLI)) <> 0.0F Then
            nRMPLineDistFromEB = YDist(CSng(oLITL(nLI)), CSng(oEBTL(nLI))) / CSng(oLITL(nLI)) * 100.0F
            tPattern.afMeasurments(CInt(enuMEAS.Left_Consolidation_Height)) = nRMPLineDistFromEB
        End If
        If CSng(oLITL(nRMP)) <> 0.0F Then
            nRMPLineDistFromLI = YDist(CSng(oLITL(nRMP)), CSng(oEBTL(nRMP))) / CSng(oLITL(nRMP)) * 100.0F
            tPattern.afMeasurments(CInt(enuMEAS.Right_Consolidation_Height)) = nRMPLineDistFromLI
        End If
        nConsolidationWidth = Math.Abs(nRMP - nLI)
        tPattern.afMeasurments(CInt(enuMEAS.Consolidation_Width)) = nConsolidationWidth

        nPriorPriceRec = nLI
        ' Each pass takes the previous EB-side pivot as a candidate anchor at nRecord. It then
        ' walks forward to the first pivot on the other side, nLowX, which ends that candidate's
        ' leadin swing.
        While CTrendline.GetPrevSameSidePivot(nLI, nPriorPriceRec, nPriorPivot, oTLData, oEBTL.DataSelection)
            nRecord = nPriorPriceRec
            fPriorPrice = afEBPrices(nRecord)
            nTestWidth = XDist(nRecord, nLI)
            nTestHeight = YDist(fPriorPrice, afLITLPrices(nLI))
            nLowX = nRecord : nHiX = nRecord
            Do
                'Find the leadin swing
                If Not CTrendline.GetNextPivot(oTLData, enuPriorDS, nLowX, nHiX) Then Exit While
            Loop While enuPriorDS = oEBTL.DataSelection
            ' fPriceAtLI tracks the most extreme LI-side price seen at these swing ends, measured
            ' against nDirection and starting from the price at nLI.
            If (fPriceAtLI - afLITLPrices(nLowX)) * nDirection > 0 Then fPriceAtLI = afLITLPrices(nLowX)
            ' From the second candidate on, the swing end can fall before the previous candidate.
            ' Its retracement is the distance back to the most extreme EB price as a percent of
            ' nLeadinLineDist. It is kept as a running maximum, and the scan stops once it exceeds
            ' Max Leadin Retracement.
            If nLowX < nClosestOppositePivot Then
                fRatio = YDist(afLITLPrices(nLowX), fMostExtremePrice) / nLeadinLineDist * 100.0F
                tPattern.afMeasurments(CInt(enuMEAS.Leadin_Retracement)) = Math.Max(fRatio, tPattern.afMeasurments(CInt(enuMEAS.Leadin_Retracement)))
                If fRatio > mfMaxLeadinRetracement Then Exit While
            End If
            'Stop if the consolidation heights or width are out of bounds
            If nRMPLineDistFromEB > mfMaxLeftConsolidationHeight Or nRMPLineDistFromEB < mfMinLeftConsolidationHeight Or
               nRMPLineDistFromLI > mfMaxRightConsolidationHeight Or nRMPLineDistFromLI < mfMinRightConsolidationHeight Or
               nConsolidationWidth > mnMaxConsolidationWidth Or nConsolidationWidth < mnMinConsolidationWidth _
               Then Exit While
            ' LI and EB lines on opposite sides have data selections that Xor to 1 (High), and the
            ' scan continues only while Break Type is nonzero. Lines on the same side Xor to 0,
            ' and the scan continues unless Break Type is StopAtBounce.
            If Not ((oLITL.DataSelection Xor oEBTL.DataSelection) = CTrendline.enuDataSelection.High And mnFindReversals <> 0) AndAlso
                Not ((oLITL.DataSelection Xor oEBTL.DataSelection) = 0 And Not (mnFindReversals = CTrendline.enuExtendStop.StopAtBounce)) Then Exit While
            'Do not allow move farther back
            If nClosestOppositePivot <> -1 AndAlso (fPriorPrice - fPriceAtLI) * nDirection > 0 Then Exit While
            'Do not allow a leadin that ends higher\lower than the launchpoint
            If (afLITLPrices(nLowX) - afLITLPrices(nLI)) * nDirection > 0 Then Exit While
            ' Only a candidate at least as extreme as every earlier one, against nDirection, is
            ' tried as the anchor. Others are passed over and the scan moves on.
            If (fPriorPrice - fMostExtremePrice) * nDirection <= 0 Then
                'We have a new more extreme EB pivot (valid launch point) Does it meet the constraints
                fMostExtremePrice = fPriorPrice
                fRatio = YDist(fPriorPrice, CSng(oEBTL(nEB))) / nTestHeight
                ' The anchor must precede nEB, and nRMP must lie within (1 + Horizontal Target
                ' Factor) test widths past nLI. For example, nLI 100, test width 20 and factor 1
                ' allow nRMP up to 140.
                If nEB > nRecord Then
                    If Not (nRMP > nLI + (1.0F + mfHorzTargetFactor) * nTestWidth) Then
                        'Check Leadin constraints
                        fRatio = nTestHeight / nLeadinLineDist
                        tPattern.afMeasurments(CInt(enuMEAS.Leadin_Ratio)) = fRatio
                        If Not (fRatio > mfMaxLeadinRatio Or fRatio < mfMinLeadinRatio) Then
                            fRatio = nTestWidth + oLITL.LengthFromFirstData
                            tPattern.afMeasurments(CInt(enuMEAS.Pattern_Length)) = fRatio
                            If fRatio > mnMaxPatternLength Or fRatio < mnMinPatternLength Then Exit While
                            fHiY = CSng(Math.Max(oUpper(nLI), oUpper(nRMP)))
                            fLowY = CSng(Math.Min(oLower(nLI), oLower(nRMP)))
                            fRatio = YDist(fHiY, afLITLPrices(nLI)) / nTestHeight
                            fLowRatio = YDist(fLowY, afLITLPrices(nLI)) / nTestHeight
                            nAnchor = nRecord
                            If nAnchor >= 0 Then
                                If afLITLPrices(nLI) <> 0.0F Then
                                    ' Leadin height is the percent move from the close at the
                                    ' anchor to the LI-side price at nLI: 40 to 50 gives 20. The
                                    ' width ratio divides consolidation width by leadin width, so
                                    ' 30 bars over a 15-bar leadin gives 2.
                                    fLeadinHeight = Math.Abs((afLITLPrices(nLI) - oTLData.oDP.Close(nAnchor)) / afLITLPrices(nLI)) * 100.0F
                                    If fLeadinHeight > mfMaxLeadinHeight Or fLeadinHeight < mfMinLeadinHeight Then nAnchor = -1 : Exit While
                                End If
                                nLeadinWidth = Math.Abs(nLI - nAnchor)
                                If nLeadinWidth <> 0 Then fWidthRatio = nConsolidationWidth / nLeadinWidth
                                If nLeadinWidth > mnMaxLeadinWidth Or nLeadinWidth < mnMinLeadinWidth Or
                                   fWidthRatio > mfMaxWidthRatio Or fWidthRatio < mfMinWidthRatio Then nAnchor = -1 : Exit While
                            End If
                            ' The first candidate to reach this point ends the scan. It is either
                            ' accepted, or -1 if a height or width limit above failed.
                            Exit While
                        End If
                    End If
                End If
            End If
            ' Remembering this candidate lets the next pass apply the retracement test and the
            ' farther-back rule.
            nClosestOppositePivot = nRecord
        End While
        'Do a final check on the leadin height and width.
        If nAnchor >= 0 Then
            tPattern.afMeasurments(CInt(enuMEAS.Leadin_Width)) = nLeadinWidth
            tPattern.afMeasurments(CInt(enuMEAS.Width_Ratio)) = fWidthRatio
            tPattern.afMeasurments(CInt(enuMEAS.Leadin_Height)) = fLeadinHeight
        End If
        Return nAnchor
    End Function
    ''' <summary>
    ''' Follows the two lines forward from the key's end, each by up to MaxLengthTillBreak bars per
    ''' round. It stops when one breaks, both bounce, or neither needs more. The line whose event
    ''' comes first goes to DoTrendlineEvent, whose result says whether that line needs another
    ''' extension. The other line's event is handled in the same round only if the first line
    ''' neither broke nor needs re-extending.
    ''' </summary>
    Private Sub ExtendPattern(ByVal oTLData As CTrendline.structData, ByRef tPattern As structPatterns, ByRef slPatternData As SortedList, ByVal fAPS As Single)
        Dim oBlob As CBlob = CType(tPattern.oBlob, CBlob)
        Dim oUpper As CTrendline = oBlob.oTLs(CTrendline.enuDataSelection.High)
        Dim oLower As CTrendline = oBlob.oTLs(CTrendline.enuDataSelection.Low)
        Dim bExtendUpper As Boolean = True, bExtendLower As Boolean = True

        Do While bExtendUpper Or bExtendLower
            If bExtendUpper Then
                oUpper.IndexLastSearchBar = tPattern.tKey.nEndRec + MaxLengthTillBreak(oUpper, oLower,
                                                                                       mfMaxBreakDistFactor)
                oUpper.ExtendToBreak(CTrendline.enuExtendConstraint.FitTheBreak,
                                     CTrendline.enuExtendStop.StopAtBreakOrBounce, oTLData)
                bExtendUpper = False
            End If
            If bExtendLower Then
                oLower.IndexLastSearchBar = tPattern.tKey.nEndRec + MaxLengthTillBreak(oLower, oUpper,
                                                                                       mfMaxBreakDistFactor)
                oLower.ExtendToBreak(CTrendline.enuExtendConstraint.FitTheBreak,
                                     CTrendline.enuExtendStop.StopAtBreakOrBounce, oTLData)
                bExtendLower = False
            End If
            'Check if both lines have bounced.  If so, we'll exit the pattern with no break.
            If oLower.Type = enuPatternType.Bounce AndAlso oUpper.Type = enuPatternType.Bounce Then
                ExpirePattern(oLower.IndexLastSearchBar, tPattern, oTLData, slPatternData)
                Exit Sub
            End If
            'Do stepwise extension of the trendlines
            If oUpper.IndexBreakBounce < oLower.IndexBreakBounce OrElse _
                (oUpper.IndexBreakBounce = oLower.IndexBreakBounce AndAlso oUpper.Type = enuPatternType.Breakout) Then
                bExtendUpper = DoTrendlineEvent(oUpper, oLower, tPattern, oTLData, slPatternData)
                ' A line that did not break and whose search limit is behind the other's is
                ' extended again, so both lines cover the same span.
                If oUpper.IndexLastSearchBar < oLower.IndexLastSearchBar AndAlso oUpper.Type <> enuPatternType.Breakout Then
                    bExtendUpper = True
                ElseIf Not oUpper.FoundBreak And Not bExtendUpper Then
                    bExtendLower = DoTrendlineEvent(oLower, oUpper, tPattern, oTLData, slPatternData)
                End If
            ElseIf oLower.Type <> enuPatternType.Constructed Then
                bExtendLower = DoTrendlineEvent(oLower, oUpper, tPattern, oTLData, slPatternData)
                If oLower.IndexLastSearchBar < oUpper.IndexLastSearchBar AndAlso oLower.Type <> enuPatternType.Breakout Then
                    bExtendLower = True
                ElseIf Not oLower.FoundBreak And Not bExtendLower Then
                    bExtendUpper = DoTrendlineEvent(oUpper, oLower, tPattern, oTLData, slPatternData)
                End If
            End If
        Loop
        ' The aspect ratio is checked again on the extended lines before the pattern is keyed.
        Dim fRatio As Single = PerpendicularRatio(oUpper, oLower, oBlob.nEB, fAPS)
        ReDim Preserve tPattern.afMeasurments(CInt(enuMEAS.enuNumMeasurements) - 1)
        tPattern.afMeasurments(CInt(enuMEAS.Aspect_Ratio)) = fRatio
        If fRatio < mfMinAspectRatio Or fRatio > mfMaxAspectRatio Then Exit Sub
        ' A broken pattern is re-anchored with the break line's last data as the right end.
        ' Otherwise it is keyed to the last record as Constructed and re-anchored up to that
        ' record, with the LI line as the right-end line.
        If oBlob.oBreakTL IsNot Nothing And (oLower.Type = enuPatternType.Breakout OrElse oUpper.Type = enuPatternType.Breakout) Then
            oBlob.nAnchor = GetAnchors(oBlob.nLI, oBlob.nEB, oBlob.oBreakTL.IndexLastData, oBlob.oEBTL, oBlob.oLITL,
                                       oBlob.oBreakTL, oBlob.oTLs, oTLData, tPattern)
            ' If the anchor moved, FindExpiredAnchors walks the right end forward from the form
            ' record through each bar where the anchor changed. The newest anchor then becomes the
            ' start, and an anchor of -1 drops the pattern.
            If tPattern.tKey.nStartRec <> oBlob.nAnchor Then
                FindExpiredAnchors(tPattern, oBlob.nLI, oBlob.nEB, oBlob.oBreakTL.IndexLastData, oBlob.oEBTL, oBlob.oLITL, oBlob.oBreakTL, oBlob.oTLs, oTLData, slPatternData)
                If oBlob.nAnchor = -1 Then Exit Sub
                tPattern.tKey.nStartRec = oBlob.nAnchor
            End If
            tPattern.tKey.nType = enuPatternType.Breakout
        Else
            tPattern.tKey.nEndRec = oTLData.NumRec - 1
            tPattern.tKey.nType = enuPatternType.Constructed
            oBlob.nAnchor = GetAnchors(oBlob.nLI, oBlob.nEB, oTLData.NumRec - 1, oBlob.oEBTL, oBlob.oLITL, oBlob.oLITL,
                                       oBlob.oTLs, oTLData, tPattern)
            If tPattern.tKey.nStartRec <> oBlob.nAnchor Then
                FindExpiredAnchors(tPattern, oBlob.nLI, oBlob.nEB, oTLData.NumRec - 1, oBlob.oEBTL, oBlob.oLITL, oBlob.oLITL, oBlob.oTLs, oTLData, slPatternData)
                If oBlob.nAnchor = -1 Then Exit Sub
                tPattern.tKey.nStartRec = oBlob.nAnchor
            End If
        End If
        ' A pattern already stored under this key is not added a second time.
        If slPatternData.Contains(tPattern.tKey) Then Exit Sub
        If PerformFinalTests(True, oTLData, tPattern, slPatternData) Then DumpPattern(tPattern, oTLData, slPatternData)
    End Sub
    ''' <summary>
    ''' Applies checks to breakouts only: when the break happens, how far the LI line extends past
    ''' the LI price, where the close-based midline lies in the channel, and whether the key-end
    ''' close is beyond the break line. Non-breakouts pass at once. Passing breakouts leave
    ''' oBlob.oMidLine fitted, and PatternCodeDescriptor reads it afterwards.
    ''' </summary>
    Private Function PerformFinalTests(ByVal bDrawExpiredPatterns As Boolean, ByVal oTLData As CTrendline.structData,
                                       ByRef tPattern As structPatterns, ByRef slPatternData As SortedList) As Boolean
        Dim fLITLDistFromBB As Single
        Dim oBlob As CBlob = CType(tPattern.oBlob, CBlob)
        Dim oUpper As CTrendline = oBlob.oTLs(CTrendline.enuDataSelection.High)
        Dim oLower As CTrendline = oBlob.oTLs(CTrendline.enuDataSelection.Low)
        If tPattern.tKey.nType <> enuPatternType.Breakout Then Return True
        Dim nLIXDist As Integer = XDist(oBlob.nAnchor, oBlob.nLI)
        Dim fProjectedConsolRight As Single = oBlob.nLI + nLIXDist
        'Reject the pattern if the BB rec is before the target rec.
        If oBlob.nLI + ((1 - mfHorzTargetFactor) * nLIXDist) > oBlob.oBreakTL.IndexBreakBounce Then
            If bDrawExpiredPatterns Then
                ExpirePattern(oBlob.oBreakTL.IndexBreakBounce, tPattern, oTLData, slPatternData)
            End If
            Exit Function
        End If
        If slPatternData.Contains(tPattern.tKey) Then Exit Function
        ' afBreakLineCVY is the price series opposite the LI line, and afLICVY is the LI line's
        ' own series.
        Dim afBreakLineCVY() As Single = oTLData.ArrData(CTrendline.ReverseData(oBlob.nLIDataSelection)),
            afLICVY() As Single = oTLData.ArrData(oBlob.nLIDataSelection)
        Dim fLIPrice As Single = afLICVY(oBlob.nLI)
        Dim nLIBreakPrice As Single = oBlob.oLITL(oBlob.oBreakTL.IndexLastData)
        Dim nLeadinHeight As Single = YDist(afBreakLineCVY(tPattern.tKey.nStartRec), fLIPrice)
        ' Only extension of the LI line beyond the LI price, in the direction of its DataSign, is
        ' counted. The limit is leadin height times Max Opposite Extension, so a height of 5 with
        ' the default 10 allows 50.
        If (nLIBreakPrice - fLIPrice) * oBlob.oLITL.DataSign > 0 Then
            fLITLDistFromBB = YDist(fLIPrice, nLIBreakPrice)
        End If
        If fLITLDistFromBB > nLeadinHeight * mfMaxOppositeExtension Then Exit Function
        ' The midline is fitted on closes from nLI to the break line's last data.
        oBlob.oMidLine = New CTrendline(1, 2)
        oBlob.oMidLine.IndexFirstData = oBlob.nLI
        oBlob.oMidLine.IndexLastData = oBlob.oBreakTL.IndexLastData
        oBlob.oMidLine.StepDir = 1
        oBlob.oMidLine.SimpleFit(oTLData.ArrClose)
        ' At the break line's first and last data, the midline is compared with the channel
        ' center, using a band of half the channel height times Centerline Allowance. Upper 110,
        ' lower 100 and allowance 2 give center 105 and band 10, so a midline at 107 scores 0.2.
        ' With 0.4 at the other end, the variance is 0.3.
        Dim x1 As Integer = oBlob.oBreakTL.IndexFirstData, x2 As Integer = oBlob.oBreakTL.IndexLastData,
            y1 As Single = CSng(oBlob.oMidLine(x1)), y2 As Single = CSng(oBlob.oMidLine(x2)),
            y1Trend As Single = CSng((oUpper(x1) - oLower(x1)) * mfCenterlineAllowance * 0.5),
            y1Center As Single = CSng((oUpper(x1) + oLower(x1)) / 2.0), y2Trend As Single = CSng((oUpper(x2) - oLower(x2)) * mfCenterlineAllowance * 0.5),
            y2Center As Single = CSng((oUpper(x2) + oLower(x2)) / 2.0),
            fVariancePct As Single = ((YDist(y1, y1Center) / y1Trend) + (YDist(y2, y2Center) / y2Trend)) / 2.0F
        tPattern.afMeasurments(CInt(enuMEAS.Centerline_Variance)) = fVariancePct
        If fVariancePct > mfMaxCenterLineVariance Then
            ExpirePattern(oBlob.oBreakTL.IndexBreakBounce, tPattern, oTLData, slPatternData)
            Exit Function
        End If

        ' Apart from the variance limit, each of the two midline points must also lie within
        ' center ± band.
        If Not (y1Center - y1Trend <= y1 And y1 <= y1Center + y1Trend) OrElse
           Not (y2Center - y2Trend <= y2 And y2 <= y2Center + y2Trend) Then
            If bDrawExpiredPatterns Then
                ExpirePattern(oBlob.oBreakTL.IndexBreakBounce, tPattern, oTLData, slPatternData)
            End If
            Exit Function
        End If

        'Check if the last close is a breakout close...
        If (oTLData.ArrClose(tPattern.tKey.nEndRec) - oBlob.oBreakTL(tPattern.tKey.nEndRec)) * oBlob.oBreakTL.DataSign < 0 Then
            If bDrawExpiredPatterns Then
                ExpirePattern(oBlob.oBreakTL.IndexBreakBounce, tPattern, oTLData, slPatternData)
            End If
            Exit Function
        End If

        Return True
    End Function
    ''' <summary>
    ''' Handles the event found on oTL. A break makes oTL the break line, ends the key at the break
    ''' bar, cuts the opposite line to stop where oTL stops, and returns False. A bounce returns
    ''' True so oTL is extended again. Any other case returns False.
    ''' </summary>
    Private Function DoTrendlineEvent(ByVal oTL As CTrendline, ByRef oTLOpp As CTrendline,
                                      ByRef tPattern As structPatterns, ByVal oTLData As CTrendline.structData,
                                      ByRef slPatternData As SortedList) As Boolean
        Dim oBlob As CBlob = CType(tPattern.oBlob, CBlob)
        If oTL.FoundBreak Then
            oBlob.oBreakTL = oTL
            tPattern.tKey.nEndRec = oTL.IndexBreakBounce
            ' If the opposite line found pivots past the break bar, it is cut back to the pivot
            ' that PivotFoundAt lists for that bar on its side. It is then reduced and re-extended
            ' up to the break bar.
            If oTLOpp.IndexLastFound > oTL.IndexBreakBounce Then
                oTLOpp.IndexFoundAt = tPattern.nFormRec
                oTLOpp.IndexLastSearchBar = oTL.IndexBreakBounce
                Dim nPivot As Integer = oTLData.Pivots.PivotFoundAt(oTLOpp.DataSelection)(oTL.IndexBreakBounce)
                'Reset the indexlastfound
                oTLOpp.IndexLastFound = nPivot
                oTLOpp.IndexLastData = nPivot
                oTLOpp.ReduceDataNBars(oTLData)
                oTLOpp.ExtendToBreak(CTrendline.enuExtendConstraint.FitTheBreak,
                                     CTrendline.enuExtendStop.StopAtBreak, oTLData)
            End If
            oTLOpp.IndexLastData = oTL.IndexLastData
        ElseIf oTL.FoundBounce Then
            DoTrendlineEvent = True
            ' When the bounce left an earlier version of the line in ExpiredLine, that version is
            ' swapped into the blob while ExpirePattern runs for the bars before the bounce. The
            ' current line is then put back, and the form record moves to the bounce bar.
            If oTL.ExpiredLine IsNot Nothing Then
                Dim tExpiredPattern As structPatterns = tPattern
                oBlob.oTLs(oTL.DataSelection) = oTL.ExpiredLine
                ExpirePattern(oTL.IndexBreakBounce - 1, tExpiredPattern, oTLData, slPatternData)
                oBlob.oTLs(oTL.DataSelection) = oTL
                tPattern.nFormRec = oTL.IndexBreakBounce
            Else
                ' Otherwise only the line's found-at record moves to the bounce bar.
                oTL.IndexFoundAt = oTL.IndexBreakBounce
            End If
        End If
    End Function
    ''' <summary>
    ''' Recomputes the anchor for each right end from the form record to nRMP. Wherever it differs
    ''' from the key's start, the pattern so far goes to ExpirePattern ending on the bar before, and
    ''' the new anchor and form record are adopted. An anchor of -1 stops the walk. GetAnchors
    ''' rewrites tPattern's measurements on every pass.
    ''' </summary>
    Private Function FindExpiredAnchors(ByRef tPattern As structPatterns, ByVal nLI As Integer, ByVal nEB As Integer,
                          ByVal nRMP As Integer, ByRef oEBTL As CTrendline, ByRef oLITL As CTrendline,
                          ByRef oRMPTL As CTrendline, ByRef oTLs() As CTrendline,
                                        ByVal oTLData As CTrendline.structData, ByRef slPatternData As SortedList) As Integer
        Dim nAnchor, nExpRMP As Integer
        For nExpRMP = tPattern.nFormRec To nRMP
            nAnchor = GetAnchors(nLI, nEB, nExpRMP, oEBTL, oLITL, oRMPTL, oTLs, oTLData, tPattern)
            If nAnchor <> tPattern.tKey.nStartRec Then
                ExpirePattern(nExpRMP - 1, tPattern, oTLData, slPatternData)
                If nAnchor = -1 Then Exit For
                tPattern.tKey.nStartRec = nAnchor
                tPattern.nFormRec = nExpRMP
            End If
        Next
    End Function
    Private Sub ExpirePattern(ByVal nEndRec As Integer, ByRef tPattern As structPatterns,
                              ByVal oTLData As CTrendline.structData, ByRef slPatternData As SortedList)
    End Sub
    ''' <summary>
    ''' Completes a pattern's codes, key and blob, then stores it. AngleDescriptor sets Break_Type,
    ''' and for breakouts PatternCodeDescriptor reads the midline fitted by PerformFinalTests.
    ''' Direction is the break line's DataSign, or None without a break. The blob is encoded
    ''' relative to the key's start record, so DecodeBlob must later be given that same start.
    ''' </summary>
    Private Sub DumpPattern(ByRef tPattern As structPatterns, ByVal oTLData As CTrendline.structData, ByRef slPatternData As SortedList)
        Dim oBlob As CBlob = CType(tPattern.oBlob, CBlob)

        If oBlob.oBreakTL IsNot Nothing Then
            tPattern.nDirection = CType(oBlob.oBreakTL.DataSign, enuSignalSign)
        Else
            tPattern.nDirection = enuSignalSign.None
        End If
        tPattern.sSlopeCode = AngleDescriptor(tPattern)
        tPattern.sTimeCode = LeadInDescriptor(tPattern, oTLData)
        tPattern.sPatternCode = PatternCodeDescriptor(tPattern)
        ' Element 0 is Pivot_Term in enuMEAS.
        tPattern.afMeasurments(0) = CInt(oTLData.nPivotTerm)
        tPattern.afMeasurments(CInt(enuMEAS.Num_Pivots)) = mnMinPoints
        tPattern.nTerm = oTLData.nPivotTerm
        tPattern.sPatternKey = MakePatternKey(tPattern.nTerm, tPattern.sPatternCode, tPattern.sSlopeCode, tPattern.sTimeCode)
        tPattern.sDescription = Me.PatternDescription(tPattern.sPatternKey)
        tPattern.sPatternName = msName
        tPattern.anBlobData = oBlob.EncodeBlob(tPattern.tKey.nStartRec, tPattern.tKey.nEndRec)
        AddNewPattern(tPattern, slPatternData, oTLData.oDP, Me.nPatternsToReturn)
    End Sub
    ''' <summary>
    ''' The LI and break data selections Xor to 0 when the break is on the LI line's side, giving C,
    ''' and to 1 when it is on the EB side, giving R. That 0 or 1 is also stored as Break_Type.
    ''' Patterns without a breakout get X and -1.
    ''' </summary>
    Private Function AngleDescriptor(ByRef tPattern As structPatterns) As String
        Dim oBlob As CBlob = CType(tPattern.oBlob, CBlob)
        Dim sSideChar() As String = {"C", "R"}
        If tPattern.tKey.nType = enuPatternType.Breakout Then
            AngleDescriptor = sSideChar(oBlob.nLIDataSelection Xor oBlob.oBreakTL.DataSelection)
            tPattern.afMeasurments(CInt(enuMEAS.Break_Type)) = (oBlob.nLIDataSelection Xor oBlob.oBreakTL.DataSelection)
        Else
            AngleDescriptor = "X"
            tPattern.afMeasurments(CInt(enuMEAS.Break_Type)) = -1
        End If
    End Function
    ''' <summary>
    ''' The code is the leadin height, from the EB-side price at the start record to the LI-side
    ''' price at nLI, divided by the wider gap between series 1 and 0 at nLI or at the key end, then
    ''' doubled and rounded. Height 6 over gap 2 gives ratio 3 and code 6. A zero gap or a ratio
    ''' above 16384 is capped, giving 32768.
    ''' </summary>
    Private Function LeadInDescriptor(ByRef tPattern As structPatterns, ByVal oTLData As CTrendline.structData) As String
        Dim oBlob As CBlob = CType(tPattern.oBlob, CBlob)
        Dim afEBPrices() As Single = oTLData.ArrData(oBlob.oEBTL.DataSelection)
        Dim afLIPrices() As Single = oTLData.ArrData(oBlob.oLITL.DataSelection)
        Dim fVectorRatio As Single
        Dim fLineDist As Single = Math.Max(YDist(oTLData.ArrData(1)(oBlob.nLI), oTLData.ArrData(0)(oBlob.nLI)),
                                           YDist(oTLData.ArrData(1)(tPattern.tKey.nEndRec),
                                                 oTLData.ArrData(0)(tPattern.tKey.nEndRec)))
        Dim fLeadinHeight As Single = YDist(afEBPrices(tPattern.tKey.nStartRec), afLIPrices(oBlob.nLI))
        If fLineDist <> 0.0F Then fVectorRatio = fLeadinHeight / fLineDist
        If fVectorRatio > 16384.0F Or fLineDist = 0.0F Then fVectorRatio = 16384.0F
        Return CStr(CInt(Math.Round(fVectorRatio * 2)))
    End Function
    ''' <summary>
    ''' Builds the four-letter code from the upper and lower lines' slope letters (from
    ''' LineSlopeAsIntegerDescriptor), a shape letter and the midline's slope letter. Non-breakouts
    ''' get X.
    ''' </summary>
    Private Function PatternCodeDescriptor(ByRef tPattern As structPatterns) As String
        Dim oBlob As CBlob = CType(tPattern.oBlob, CBlob)
        Dim sPrimaryCode As String = Nothing, sTopCode As String, sBottomCode As String, sCenterCode As String
        If tPattern.tKey.nType <> enuPatternType.Breakout Then Return "X"
        Dim nTopSlope As Integer = LineSlopeAsIntegerDescriptor(oBlob.oTLs(CTrendline.enuDataSelection.High).CoefB, sTopCode),
            nBottomSlope As Integer = LineSlopeAsIntegerDescriptor(oBlob.oTLs(CTrendline.enuDataSelection.Low).CoefB, sBottomCode)
        Dim nIntersection As Integer
        LineSlopeAsIntegerDescriptor(oBlob.oMidLine.CoefB, sCenterCode)
        ' A lower slope value on top than on bottom means the lines converge, so their crossing
        ' point is computed. Equal values give P, and a higher top value gives E.
        If nTopSlope < nBottomSlope Then
            Dim fTopCoefA As Double = oBlob.oTLs(CTrendline.enuDataSelection.Low).CoefA,
                fTopCoefB As Double = oBlob.oTLs(CTrendline.enuDataSelection.Low).CoefB,
                fBottomCoefA As Double = oBlob.oTLs(CTrendline.enuDataSelection.High).CoefA,
                fBottomCoefB As Double = oBlob.oTLs(CTrendline.enuDataSelection.High).CoefB
            ' The crossing record is (A1 − A2)/(B2 − B1) from the two lines' CoefA and CoefB. It
            ' is 0 when the slopes are equal and capped at 32768 before conversion.
            Dim fIntercept As Single = CSng(IIf(fTopCoefB - fBottomCoefB = 0.0R, 0,
                                                 Math.Round((fBottomCoefA - fTopCoefA) / (fTopCoefB - fBottomCoefB))))
            If fIntercept > 32768.0F Then fIntercept = 32768.0F
            Dim nLeadinIntercept As Integer = CInt(fIntercept)
            ' The shape letter compares how far past the break bar the lines meet with the break
            ' line's length. Length 40 and a crossing 15 bars after the break give 0.375, so N; 30
            ' bars give 0.75, so W. A crossing before the break is negative and also gives N.
            nIntersection = nLeadinIntercept - oBlob.oBreakTL.IndexBreakBounce
            If oBlob.oBreakTL.LengthFromFirstData <> 0 AndAlso nIntersection / oBlob.oBreakTL.LengthFromFirstData <= 0.5 Then
                sPrimaryCode &= "N"
            Else
                sPrimaryCode &= "W"
            End If
        ElseIf nTopSlope = nBottomSlope Then
            sPrimaryCode &= "P"
        Else
            sPrimaryCode &= "E"
        End If
        Return sTopCode & sBottomCode & sPrimaryCode & sCenterCode
    End Function
    Private Shared Function AvgValue(ByVal oUpperTL As CTrendline, ByVal oLowerTL As CTrendline, ByVal nNdx As Integer) As Single
        Return CSng((oUpperTL(nNdx) + oLowerTL(nNdx)) / 2.0)
    End Function
    ''' <summary>
    ''' Averages both lines' first-to-last found lengths and multiplies by the factor, rounding with
    ''' Math.Round's round-half-to-even rule. Lengths 20 and 30 with factor 1 give 25; with factor
    ''' 0.5 they give 12.5, which rounds to 12.
    ''' </summary>
    Private Shared Function MaxLengthTillBreak(ByVal oTestTL As CTrendline, ByVal oOppTL As CTrendline, ByVal fMaxDist As Single) As Integer
        Dim nAvgLength As Single = (oTestTL.LengthFirstFoundLastFound + oOppTL.LengthFirstFoundLastFound) / 2.0F
        MaxLengthTillBreak = CInt(Math.Round(nAvgLength * fMaxDist))
    End Function
    ''' <summary>
    ''' Draws a midline from the two lines' average at nEB to their average at the later last data,
    ''' and takes its midpoint. It crosses that point with a line of slope tan(atan(b) + π/2), which
    ''' is −1/b for midline slope b (0.5 gives −2). APSY combines the prices where this line meets
    ''' the two trendlines with the average pivot swing. The result, divided by the width from nEB,
    ''' is the ratio.
    ''' </summary>
    Private Function PerpendicularRatio(ByVal oUpperTL As CTrendline, ByVal oLowerTL As CTrendline, ByVal nEB As Integer, ByVal fAPS As Single) As Single
        Dim nLine1Point1, nLine1Point2 As Integer
        Dim nWidth As Single
        Dim fCoefA, fCoefB As Double
        Dim nLine1Point2X, nLine1Point2Y, fSlope As Single
        Dim fTarget, nNewLi As Double
        Dim nNewEB, nNewRmp, nNewRmpY, nNewEBY As Single
        nLine1Point1 = nEB
        nLine1Point2 = Math.Max(oUpperTL.IndexLastData, oLowerTL.IndexLastData)
        nWidth = nLine1Point2 - nLine1Point1

        'Get the mid line.
        CLeastSquares.PointSlope(nLine1Point1, AvgValue(oUpperTL, oLowerTL, nEB), nLine1Point2, AvgValue(oUpperTL, oLowerTL, nLine1Point2), fCoefA, fCoefB)
        nLine1Point2X = CSng((nLine1Point1 + nLine1Point2) / 2)
        nLine1Point2Y = CSng(fCoefA + fCoefB * nLine1Point2X)
        'Get the perp slope.
        fSlope = CSng(Math.Tan(Math.Atan(fCoefB) + Math.PI / 2.0))

        'Extend the lines..
        fTarget = CLeastSquares.PointSlope(nLine1Point2X, nLine1Point2Y, fSlope)
        nNewLi = (fTarget - oUpperTL.CoefA) / (oUpperTL.CoefB - fSlope)
        nNewEB = CSng(fTarget + fSlope * nNewLi)
        nNewRmp = CSng((fTarget - oLowerTL.CoefA) / (oLowerTL.CoefB - fSlope))
        nNewRmpY = CSng(fTarget + fSlope * nNewRmp)
        'Use the APS
        nNewEBY = CSng(APSY(nNewRmpY, nNewEB, fAPS))
        PerpendicularRatio = nNewEBY / nWidth
    End Function
    ''' <summary>
    ''' Restores prior results. Each is rebuilt into tPattern, and its blob is decoded with the
    ''' current R2 and Min Points. Constructed patterns go to slFormingData to be extended; the rest
    ''' go to slPatternData. Duplicate keys are skipped and a blob that decodes to Nothing is left
    ''' out. Returns True if any rebuild or decode reported an error, and False when atResults is
    ''' Nothing.
    ''' </summary>
    Private Function RebuildPatterns(ByVal atResults() As TypePatternResult, ByRef slPatternData As SortedList,
                                     ByRef slFormingData As SortedList, ByVal oData As CTrendline.structData) As Boolean
        If atResults Is Nothing Then Exit Function
        Dim nResult As Integer
        Dim tPattern As structPatterns
        Dim bErrorsFound As Boolean

        For nResult = 0 To atResults.Length - 1
            ' Or does not short-circuit, so every result is still rebuilt after an error has been
            ' seen.
            bErrorsFound = bErrorsFound Or tPattern.RebuildPattern(atResults(nResult), oData.oDP)
            tPattern.oBlob = CBlob.DecodeBlob(atResults(nResult).anBlobData, tPattern.tKey.nStartRec,
                                              tPattern.tKey.nEndRec,
                                              tPattern.nFormRec, mfLSFitR2, mnMinPoints,
                                              atResults(nResult).nType,
                                              atResults(nResult).nDirection, oData.oDP)
            If tPattern.oBlob IsNot Nothing Then
                bErrorsFound = bErrorsFound Or CType(tPattern.oBlob, CBlob).bHasError
                If tPattern.tKey.nType = enuPatternType.Constructed Then
                    If Not slFormingData.Contains(tPattern.tKey) Then
                        slFormingData.Add(tPattern.tKey, tPattern)
                    End If
                Else
                    If Not slPatternData.Contains(tPattern.tKey) Then
                        slPatternData.Add(tPattern.tKey, tPattern)
                    End If
                End If
            End If
        Next
        RebuildPatterns = bErrorsFound
    End Function
End Class
