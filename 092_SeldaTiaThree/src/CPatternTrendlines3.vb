' Finds trendline patterns in price bars or in a single indicator series. It reports breaks,
' reversals, expired lines and still-forming lines, and redraws them on a plot. Every search entry
' point goes through RunPatterns. RunPatterns copies parameters into fields and builds the pivot
' data. It then re-adds prior results, and for each chosen pivot term it first re-extends lines
' that were still forming (ProcessFormingPatterns), then fits new ones (FindNewPatterns). Each
' finished line passes through DumpPattern, which filters it by spacing, angle and confirmation
' bars and packs its geometry into a CBlob byte array. The plot methods decode that array and use
' the ATR settings left by the most recent RunPatterns call.
Option Strict On
Option Explicit On
Option Infer On


Imports CallaRo


Public Class CPatternTrendlines3
    Inherits CPatternBase

    ''' <summary>
    ''' Display slot 4 ("Forming"). It is also the record threshold: every search entry point
    ''' returns Nothing when there are 4 or fewer bars.
    ''' </summary>
    Private Const nFORMINGLINE As Integer = 4
    ''' <summary>
    ''' Display slot 5, used for both ATR band lines.
    ''' </summary>
    Private Const nATRBAND As Integer = 5
    Private Const dLSFITR As Double = 0.98
    ''' <summary>
    ''' Added to the direction slot (0 or 1) to reach the extension slots 2 or 3.
    ''' </summary>
    Private Const nEXTENSION As Integer = 2
    ''' <summary>
    ''' In FindNewPatterns, a break found while fitting is kept only if it lies at most this many
    ''' bars before the pivot where the line ended.
    ''' </summary>
    Private Const nMAX_ALLOWABLE_BREAK_BEFORE_FOUND As Integer = 3

    ''' <summary>
    ''' Bit mask of pivot terms: bit value 1 &lt;&lt; n selects term n in the RunPatterns loop.
    ''' </summary>
    Private mnPivotTerm As CTrendline.enuPivotTerms
    Private mnPivotPeriod As Integer
    ''' <summary>
    ''' Stop condition passed to ExtendToBreak. DumpPattern also checks it to drop breaks when only
    ''' bounces are wanted.
    ''' </summary>
    Private mnFindReversals As CTrendline.enuExtendStop
    Private mnMinPoints As Integer
    Private mbDrawATRBand As Boolean

    ''' <summary>
    ''' Fields from here down are filled from mafParamValue at the start of every RunPatterns call,
    ''' so they hold the last run's values.
    ''' </summary>
    Private mnMethod As enuMethod
    'Fraction of length from intial touch to trigger to indicate trendline has expired
    Private mfDistanceLimit As Single
    'R2 value which will trigger trendline early(before expiration date)
    Private mfLSFitR2 As Single
    'Multiplier times ATR to give range data must be trending toward to get reversal or breakout
    Private mfATRMultiplier As Single

    ''' <summary>
    ''' Passed unchanged to every AddNewPattern call.
    ''' </summary>
    Private mnPatternsToReturn As modCommonPattern.enuPatterns

    ''' <summary>
    ''' One flag per parameter. The Pivot Term flag decides whether RunPatterns treats that value as
    ''' a term mask or uses Pivot Period instead.
    ''' </summary>
    Public mabParmIsEditable() As Boolean
    Private mnNumUserEditable As Integer

    ''' <summary>
    ''' The parameters in enuPARMS order (in no folder: written for this project from their uses
    ''' and the defaults of 050's CPatternTrendlines, with the pivot period and confirmation bars
    ''' that the "3" patterns add; breaks and reversals both found). A CPRM3 pattern.
    ''' </summary>
    Public Sub New()
        ' Names must stay in enuPARMS order, because RunPatterns reads values by raw index.
        Dim asNames() As String = {"Pivot Term", "Pivot Period", "Find Reversals", "Min Points", "Min Length", "Max Length", "Min Distance Between Points",
            "Max Distance Between Points", "Min Angle", "Max Angle", "Method", "Draw ATR Band", "ATR Multiplier", "Distance Limit", "R2", "Confirmation Bars", "Patterns"}
        ' Defaults follow the same order. Pivot Term 7 sets the low three mask bits. Confirmation
        ' Bars 1 turns off the close check in DumpPattern, and Draw ATR Band 0 turns off the band.
        Dim afDefaults() As Single = {7, 3, CTrendline.enuExtendStop.StopAtBreakOrBounce, 3, 70, 300, 1, 85, 0, 89, enuMethod.enuMethodSearchForLines, 0, 3, 4, 0.95F, 1,
            modCommonPattern.enuPatterns.enuPatternsReturnAll}
        ' All flags start true, so RunPatterns takes the term-mask branch unless a caller clears
        ' the Pivot Term flag.
        mabParmIsEditable = Enumerable.Repeat(True, asNames.Length).ToArray()
        CPRM3 = True
        InitializeDescription(206, "Trendlines", "TLN", "Trendlines join three or more pivots; a close across the line is a break, a turn back from it a reversal.")
        ' Every parameter is stored as a float, and enum-valued ones are cast back in RunPatterns.
        InitializeParameters(asNames.Length, asNames, Enumerable.Repeat(enuParamType.Float, asNames.Length).ToArray(), afDefaults)
        ' Six slots indexed by DrawPatternLines: 0/1 direction, 2/3 extensions, 4 forming, 5 ATR
        ' band. New enuLineStyle(5) {} gives six default styles.
        InitializeDisplaySettings(6, {"Shorts", "Longs", "Short Extensions", "Long Extensions", "Forming", "ATR Band"},
                                  {Color.Red, Color.LimeGreen, Color.DarkRed, Color.DarkGreen, Color.Gray, Color.Silver}, New enuLineStyle(5) {}, New Short() {1, 1, 1, 1, 1, 1})
        ' Measurement names come from enuMEAS, leaving out the count sentinel.
        InitializeSystemMeasurements(enuMEAS.enuNumMeasurements, [Enum].GetNames(GetType(enuMEAS)).Take(enuMEAS.enuNumMeasurements).ToArray())
        InitializeDefaultStrengthSettings(New Integer() {1, 5, 10, 13, 15}, New Single() {0, 1, 3, 5, 6})
    End Sub

    ''' <summary>
    ''' Positions must match asNames, afDefaults and the raw mafParamValue indexes 0-3, 10-14 and 16
    ''' in RunPatterns. Min/Max Distance, Min/Max Angle and Confirmation Bars are read through
    ''' ParameterValue instead.
    ''' </summary>
    Public Enum enuPARMS
        enuParmPivotTerm
        enuParmPivotPeriod
        enuParmFindReversals
        enuParmMinPoints
        enuParmMinLength
        enuParmMaxLength
        enuParmMinDistPnts
        enuParmMaxDistPnts
        enuParmMinAngle
        enuParmMaxAngle
        enuParmMethod
        enuParmDrawATRBand
        enuParmATRMultiplier
        enuParmDistanceLimit
        enuParmR2
        enuConfirmBars
        enuParmPatterns
        enuNumParameters
    End Enum

    ''' <summary>
    ''' Values 2 and 3 are passed as integers to InitMinMaxData and MMPivot. Value 1 selects the
    ''' pivot-fitting search.
    ''' </summary>
    Public Enum enuMethod
        enuMethodSearchForLines = 1
        enuMethodUseMediumMinMax = 2
        enuMethodUseLongMinMax = 3
    End Enum

    ''' <summary>
    ''' Order matches the afRes slots filled in DumpPattern. Break_Type holds -1 for a reversal, 1
    ''' for a break and 0 otherwise.
    ''' </summary>
    Public Enum enuMEAS
        Pivot_Term
        Break_Type
        Slope
        Length
        Correlation_Coef
        Num_Pivots
        enuNumMeasurements
    End Enum

    Public Overrides ReadOnly Property UsesPriorResults As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Counts the true entries in mabParmIsEditable. With the constructor's flags this equals all
    ''' 17 parameters.
    ''' </summary>
    Public ReadOnly Property NumUserParms() As Integer
        Get
            Dim i As Integer
            Dim nNumParms As Integer
            For i = 0 To UBound(mabParmIsEditable)
                If mabParmIsEditable(i) Then
                    nNumParms = nNumParms + 1
                End If
            Next i
            Return nNumParms
        End Get
    End Property

    Default Public Overrides ReadOnly Property SubPatternVisible(ByVal sCode As String) As Boolean
        Get
            ' Codes starting with EXP or TLF, in any case, are hidden. Or evaluates both tests.
            Return Not (sCode.ToUpper.StartsWith("EXP") Or sCode.ToUpper.StartsWith("TLF"))

        End Get
    End Property

    Public Overrides ReadOnly Property ParameterEditable(nIndex As Integer) As Boolean
        Get
            ' Any index outside the flag array reports not editable instead of throwing.
            If nIndex < 0 Or nIndex >= mabParmIsEditable.Length Then
                Return False
            End If
            Return mabParmIsEditable(nIndex)

        End Get
    End Property

    Public Overrides ReadOnly Property UsesTerm As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Passes the caller's prior results to RunPatterns so they can be rebuilt, then marks every
    ''' returned result as a CPRM3 pattern.
    ''' </summary>
    Public Overrides Function FindPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, atResults() As TypePatternResult,
                                           nStartRec As Integer, nEndRec As Integer) As TypePatternResult()

        Dim i As Integer
        Dim atRet() As TypePatternResult
        Dim slPatternData As New SortedList
        Dim slFormingData As New SortedList

        ' Too few bars to form a line, so no result list is produced.
        If oDP.NumRec <= nFORMINGLINE Then
            Return Nothing
        End If

        RunPatterns(nStartRec, nEndRec, oDP, oIndicatorLib, Nothing, atResults, slPatternData, slFormingData, Nothing)
        atRet = GetResults(slPatternData)
        If Not atRet Is Nothing Then
            For i = 0 To atRet.Length - 1
                atRet(i).bCPRM3 = True
            Next i
        End If
        Return atRet

    End Function

    ''' <summary>
    ''' Searches every bar with no prior results and returns pattern data rather than results.
    ''' </summary>
    Public Overrides Function FindAllPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase) As TypePatternData()
        Dim slPatternData As New SortedList
        Dim slFormingData As New SortedList
        If oDP.NumRec <= nFORMINGLINE Then
            Return Nothing
        End If

        RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, Nothing, Nothing, slPatternData, slFormingData, Nothing)
        Return GetData(slPatternData)

    End Function

    ''' <summary>
    ''' Same flow as FindPatterns, but fits lines to afInd instead of prices, and the results are
    ''' not stamped with bCPRM3.
    ''' </summary>
    Public Function FindIndicatorPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, atResults() As TypePatternResult,
                                          nStartRec As Integer, nEndRec As Integer, afInd() As Single) As TypePatternResult()

        Dim slPatternData As New SortedList
        Dim slFormingData As New SortedList

        If oDP.NumRec <= nFORMINGLINE Then
            Return Nothing
        End If

        RunPatterns(nStartRec, nEndRec, oDP, oIndicatorLib, Nothing, atResults, slPatternData, slFormingData, afInd)
        Return GetResults(slPatternData)

    End Function

    ''' <summary>
    ''' Runs a full search with the plot attached, then draws each stored pattern from the blob
    ''' object kept in its entry.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, oPlot As CSystemPlotBase)
        Dim slPatternData As New SortedList
        Dim slFormingData As New SortedList
        Dim oBlob As CBlob
        Dim oML As New CMultiLines
        ' Drawing always reads low/high price arrays, independent of the data used by the search.
        Dim oData As New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)
        Dim oEntry As DictionaryEntry
        Dim oRes As structPatterns
        RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, oPlot, Nothing, slPatternData, slFormingData, Nothing)
        Dim aafData As Single()() = {oDP.ArrLow, oDP.ArrHigh}

        For Each oEntry In slPatternData
            oRes = CType(oEntry.Value, structPatterns)
            oBlob = CType(oRes.oBlob, CBlob)
            ' The stored start and end records come from the pattern key, so DrawPatternLines
            ' trims the confirmation bars that DumpPattern added to the end.
            DrawPatternLines(oBlob, oRes.tKey.nStartRec, oRes.tKey.nEndRec, oRes.nDirection, oRes.tKey.nType, oPlot,
                             oData, oIndicatorLib)
        Next oEntry

    End Sub

    ''' <summary>
    ''' Redraws one result. The given start record is the first touching pivot that the blob offsets
    ''' are relative to.
    ''' </summary>
    Public Overrides Sub PlotSpecificPattern(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, oPlot As CSystemPlotBase,
                                              tResult As TypePatternResult, nStartRec As Integer, nEndRec As Integer)

        Dim oML As New CMultiLines
        Dim oBlob As CBlob
        Dim oData As New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)

        oBlob = CBlob.DecodeBlob(tResult.anBlobData, nStartRec, nEndRec, oDP.NumRec)
        ' An out-of-range record or an encoder error leaves nothing to draw.
        If oBlob Is Nothing OrElse oBlob.bHasError Then
            Exit Sub
        End If
        DrawPatternLines(oBlob, nStartRec, nEndRec, tResult.nDirection, tResult.nType, oPlot, oData, oIndicatorLib)

    End Sub

    ''' <summary>
    ''' Locates each result's start and end bars by date, so results from another run can be drawn
    ''' over this series.
    ''' </summary>
    Public Sub PlotIndicatorPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, oPlot As CSystemPlotBase,
                                     atResults() As TypePatternResult, afInd() As Single, afMin() As Single, afMax() As Single)

        'atResults contains patterns that overlap the visible bars
        Dim oML As New CMultiLines
        Dim oBlob As CBlob
        Dim oRes As TypePatternResult
        ' The indicator fills both the low and high slots, so either data selection stored in a
        ' blob reads the indicator.
        Dim oData As New CTrendline.structData(afInd, afInd, Nothing, oDP, True)
        Dim nFirstRec As Integer
        Dim nLastRec As Integer
        For Each oRes In atResults
            nFirstRec = oDP.FindRecordByDate(oRes.dStartDate)
            nLastRec = oDP.FindRecordByDate(oRes.dEndDate)
            ' A date not found in this series skips that result.
            If nFirstRec >= 0 AndAlso nLastRec >= 0 Then
                oBlob = CBlob.DecodeBlob(oRes.anBlobData, nFirstRec, nLastRec, oDP.NumRec)
                If Not oBlob.bHasError Then
                    DrawPatternLines(oBlob, nFirstRec, nLastRec, oRes.nDirection, oRes.nType, oPlot, oData, oIndicatorLib)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws the line through the value at the start record and the value at the last touch,
    ''' carried on to the break record, and optionally the ATR band around it.
    ''' </summary>
    Private Sub DrawPatternLines(oBlob As CBlob, nStartRec As Integer, nEndRec As Integer,
                                 nDirection As enuSignalSign, nType As enuPatternType,
                                 oPlot As CSystemPlotBase, oData As CTrendline.structData,
                                 oIndicatorLib As CIndicatorLibBase)

        Dim nStartDate As Integer
        Dim fStartValue As Single
        Dim nBreakDate As Integer
        Dim fBreakValue As Single
        Dim dSlope As Double
        Dim dOffset As Double
        Dim fCorr As Single
        Dim nColorIndex As Short
        Dim anDates(1) As Integer
        Dim afValues(1) As Single
        Dim nConfirmBars As Integer = CInt(ParameterValue(enuPARMS.enuConfirmBars))

        ' Removes the nConfirmBars-1 bars that DumpPattern added to the key end. With 3
        ' confirmation bars an end of 120 becomes 118, and nothing is drawn if the result is at or
        ' before the start.
        nEndRec = nEndRec - (nConfirmBars - 1)
        If nEndRec <= nStartRec Then
            Return
        End If

        nStartDate = nStartRec
        anDates(0) = nStartDate
        ' Values come from the data array the line was fitted to, low or high, as recorded in the
        ' blob.
        fStartValue = oData.ArrData(oBlob.nDataSelection)(nStartDate)
        afValues(0) = fStartValue
        nBreakDate = oBlob.nLastTouch
        fBreakValue = oData.ArrData(oBlob.nDataSelection)(nBreakDate)
        ' A two-point fit: slope and offset come only from the start and last-touch values.
        CLeastSquares.PointSlope(nStartDate, fStartValue, nBreakDate, fBreakValue, dSlope, dOffset, fCorr)
        'value at Break Date based on Least Squares Fit
        nBreakDate = oBlob.nIndexBreakRec
        anDates(1) = nBreakDate
        ' Example: start 100 at 10.0 and last touch 110 at 11.0 give slope 0.1, so a break at
        ' record 115 plots at 11.5.
        fBreakValue = CSng(CLeastSquares.Value(dSlope, dOffset, CSng(nBreakDate)))
        afValues(1) = fBreakValue
        ' Extension blobs take slots 2/3. Among other lines, only Reversal type takes a direction
        ' color, and every other type, breaks and expired lines included, takes slot 4.
        If oBlob.bIsExtension Then
            nColorIndex = CShort(CTrendline.SignToData(CInt(nDirection)) + nEXTENSION)
        Else
            If nType = enuPatternType.Reversal Then
                'Reversal, plot solid line from first pnt to last touch
                nColorIndex = CShort(CTrendline.SignToData(CInt(nDirection)))
            Else
                'Forming line- draw in grey
                nColorIndex = nFORMINGLINE
            End If
        End If
        oPlot.PlotPricePolyLine(anDates, afValues, 2, manLineColor(nColorIndex), manLineStyle(nColorIndex), manLineWidth(nColorIndex))

        ' ATRBands fills two date/value arrays from the same slope and offset over the trimmed
        ' range. Both are drawn with the band slot.
        If mbDrawATRBand Then
            Dim anDatesArray(1)() As Integer
            Dim afValuesArray(1)() As Single
            ATRBands(mfATRMultiplier, nStartRec, nEndRec, dSlope, dOffset, anDatesArray(1), afValuesArray(1), anDatesArray(0), afValuesArray(0), oData, oIndicatorLib)
            oPlot.PlotPricePolyLine(anDatesArray(1), afValuesArray(1), anDatesArray(1).Length, manLineColor(nATRBAND), manLineStyle(nATRBAND), manLineWidth(nATRBAND))
            oPlot.PlotPricePolyLine(anDatesArray(0), afValuesArray(0), anDatesArray(0).Length, manLineColor(nATRBAND), manLineStyle(nATRBAND), manLineWidth(nATRBAND))
        End If

    End Sub

    ''' <summary>
    ''' Compact per-pattern record that is packed into the result byte array. Last touch and break
    ''' record are stored as offsets from the first touching pivot.
    ''' </summary>
    Public Class CBlob

        Public nDataSelection As CTrendline.enuDataSelection
        Public nPivotTerm As enuTerm
        Public bIsExtension As Boolean
        Public nLastTouch As Integer
        Public nIndexBreakRec As Integer
        Public bHasError As Boolean

        ''' <summary>
        ''' Bit layout in write order: 1 bit data selection, 2 bits pivot term, 1 bit extension
        ''' flag, 11 bits last-touch offset, 1 flag bit, then 11 bits break offset only when the
        ''' flag is set. nLastTouch must be set before calling.
        ''' </summary>
        Public Function EncodeBlob(oTLData As CTrendline.structData, nFirstPivot As Integer, nIndexBreakRec As Integer, nEndRec As Integer) As Byte()
            'nFirstPivot is first touching pivot, nIndexBreakRec is index of the bar which triggered break(either close across or high/low across
            Dim nLength As Integer = nLastTouch - nFirstPivot
            Dim oBE As New CBitEncoder
            Dim anData As Byte()
            ' 2047 is the largest offset an 11-bit field holds.
            Dim nMaxNumBits As Integer = CInt(2 ^ 11 - 1)

            ' Example: first pivot 500 and last touch 2600 give 2100, which exceeds 2047, so the
            ' blob is flagged and Nothing is returned.
            If nLength > nMaxNumBits OrElse nIndexBreakRec - nFirstPivot > nMaxNumBits Then
                'Length exceeds bit fields
                bHasError = True
                Return Nothing
            End If
            oBE.OpenBitEncoder(4)
            'Data
            oBE.Encode(1, CInt(nDataSelection))
            oBE.Encode(2, CInt(nPivotTerm))
            oBE.Encode(1, bIsExtension)
            oBE.Encode(11, nLength)
            ' The break offset is stored only when the break falls before nEndRec. Otherwise the
            ' decoder substitutes the end record it is given.
            If nIndexBreakRec < nEndRec Then
                oBE.Encode(1, True)
                oBE.Encode(11, nIndexBreakRec - nFirstPivot)
            Else
                oBE.Encode(1, False)
            End If

            anData = oBE.CloseBitEncoder
            ' Keeps any earlier error and adds any error reported by the encoder.
            bHasError = bHasError Or oBE.HasError
            Return anData
        End Function

        ''' <summary>
        ''' Reads fields in exactly the order EncodeBlob writes them. nStartRec must be the same
        ''' first-pivot record used when encoding, because both offsets are added back to it.
        ''' </summary>
        Public Shared Function DecodeBlob(aByte() As Byte, nStartRec As Integer, nEndRec As Integer, nNumRec As Integer) As CBlob
            'nStartRec is index of first touching pivot
            'nEndRec is High/low record which is at the end of the pivot we used to fit the line(just before trigger date)
            Dim oBE As New CBitEncoder
            Dim oRet As New CBlob

            ' Either record outside 0..nNumRec-1 returns Nothing rather than a flagged blob, so
            ' callers must test for Nothing.
            If nStartRec < 0 Or nStartRec >= nNumRec Or nEndRec < 0 Or nEndRec >= nNumRec Then
                'Invalid date to decode blob
                Return Nothing
            End If
            oBE.OpenBitDecoder(aByte)
            oRet.nDataSelection = CType(oBE.Decode(1, GetType(Integer)), CTrendline.enuDataSelection)
            oRet.nPivotTerm = CType(oBE.Decode(2, GetType(Integer)), enuTerm)
            oRet.bIsExtension = CBool(oBE.Decode(1, GetType(Boolean)))
            oRet.nLastTouch = CInt(oBE.Decode(11, GetType(Integer))) + nStartRec
            If CBool(oBE.Decode(1, GetType(Boolean))) Then
                oRet.nIndexBreakRec = CInt(oBE.Decode(11, GetType(Integer))) + nStartRec
            Else
                oRet.nIndexBreakRec = nEndRec
            End If
            oBE.CloseBitDecoder()

            ' A last touch beyond the data is treated as a decode error.
            oRet.bHasError = oRet.bHasError Or (oBE.HasError Or oRet.nLastTouch >= nNumRec)

            Return oRet
        End Function

    End Class

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        ' Unknown codes fall through and return Nothing.
        Select Case sCode
            Case "TLB2"
                Return "Trend Line Break(2)"
            Case "TLB3"
                Return "Trend Line Break(3)"
            Case "TLB4"
                Return "Trend Line Break(4)"
            Case "TLB5+"
                Return "Trend Line Break(5+)"
            Case "TLR2"
                Return "Trend Line Reversal(2)"
            Case "TLR3"
                Return "Trend Line Reversal(3)"
            Case "TLR4"
                Return "Trend Line Reversal(4)"
            Case "TLR5+"
                Return "Trend Line Reversal(5+)"
            Case Else
                If sCode.StartsWith("TLF") Then
                    Return "Trend Line, Forming"
                ElseIf sCode.StartsWith("EXP") Then
                    Return "Trend Line, Expired"
                End If
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Breaks and reversals exist for 2 to 5+ pivots. Expired and forming codes also exist for 0
    ''' and 1.
    ''' </summary>
    Public Overrides Function GetAllPatternCodes() As String()
        Return New String() _
        {"TLB2", "TLB3", "TLB4", "TLB5+", "TLR2", "TLR3", "TLR4", "TLR5+",
         "EXP0", "EXP1", "EXP2", "EXP3", "EXP4", "EXP5+", "TLF0", "TLF1", "TLF2", "TLF3", "TLF4", "TLF5+"}
    End Function

    ''' <summary>
    ''' Joins the code and pivot-count parts parsed from the key. A key built in DumpPattern with
    ''' "TLB" and "3" yields "TLB3".
    ''' </summary>
    Public Overrides Function GetPatternCodeFromKey(sKey As String) As String
        Dim sName As String = Nothing
        Dim sCode As String = Nothing
        Dim sTerm As String = Nothing
        Dim sPivots As String = Nothing
        ParseThePatternKey(sKey, sName, sCode, sTerm, sPivots)
        Return sCode & sPivots
    End Function

    ''' <summary>
    ''' No measurements are computed here. DumpPattern passes its own afRes values to AddNewPattern.
    ''' </summary>
    Public Overrides Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer,
                                                 ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase,
                                                 ByVal nIndex As Integer) As Single()

        Return Nothing

    End Function

    Private Sub RunPatterns(nStartRec As Integer, nEndRec As Integer, oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase,
                            oPlot As IOTSystemPlot, atResults() As TypePatternResult, ByRef slPatternData As SortedList,
                            ByRef slFormingData As SortedList, afInd() As Single)
        'Only return patterns which overlap in range

        Dim nTermIndex As Integer
        Dim nTerm As enuTerm
        Dim oTLData As CTrendline.structData

        ' Raw indexes follow enuPARMS: 0 term, 1 period, 2 find reversals, 3 min points, 10
        ' method, 11 band, 12 ATR multiplier, 13 distance limit, 14 R2, 16 patterns.
        mnPivotTerm = CType(mafParamValue(0), CTrendline.enuPivotTerms)
        mnPivotPeriod = CInt(mafParamValue(1))
        mnFindReversals = CType(mafParamValue(2), CTrendline.enuExtendStop)
        mnMinPoints = CInt(mafParamValue(3))

        mnMethod = CType(mafParamValue(10), CPatternTrendlines3.enuMethod)
        mbDrawATRBand = mafParamValue(11) <> 0
        mfATRMultiplier = mafParamValue(12)
        mfDistanceLimit = mafParamValue(13)
        mfLSFitR2 = mafParamValue(14)
        mnPatternsToReturn = CType(mafParamValue(16), enuPatterns)

        ' Fewer than two points cannot define a line, so the lists are left as passed in.
        If mnMinPoints < 2 Then Exit Sub

        ' An indicator series fills both low and high slots and has no close array.
        If afInd Is Nothing Then
            oTLData = New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)
        Else
            oTLData = New CTrendline.structData(afInd, afInd, Nothing, oDP, True)
        End If
        ' The 14-bar ATR feeds both the closeness test in FindNewPatterns and the drawn band.
        oTLData.InitAverageTrueRange(14, oIndicatorLib)
        ' Min/max data is built only for methods 2 and 3, the ones that call MMPivot.
        If mnMethod <> enuMethod.enuMethodSearchForLines Then
            oTLData.InitMinMaxData(CInt(mnMethod))
        End If
        'Add any patterns which are finalized and valid to slPatternData list
        'Keep only thoes which are still forming to slFormingData
        If RebuildPatterns(atResults, slPatternData, slFormingData, oTLData) Then
            atResults = Nothing
            slPatternData = New SortedList
            slFormingData = New SortedList
        End If

        ' Each set mask bit reloads the pivots for that term into oTLData and runs a search.
        ' Results from all terms collect in the same lists. Example: mask 5 searches terms 0 and
        ' 2.
        If mabParmIsEditable(enuPARMS.enuParmPivotTerm) Then
            nTermIndex = 1
            For nTerm = CType(0, enuTerm) To enuTerm.Long
                If (mnPivotTerm And nTermIndex) <> 0 Then
                    If oTLData.InitPivotPoints(nTerm, oIndicatorLib) Then
                        PatternTrendlineBreaks(nStartRec, nEndRec, oTLData, slPatternData, slFormingData)
                    End If
                End If
                nTermIndex = nTermIndex << 1
            Next
        Else
            ' With the term flag cleared, one search runs on pivots built from Pivot Period.
            If oTLData.InitPivotPoints(mnPivotPeriod, oIndicatorLib) Then
                PatternTrendlineBreaks(nStartRec, nEndRec, oTLData, slPatternData, slFormingData)
            End If
        End If

        slPatternData.TrimToSize()

    End Sub

    ''' <summary>
    ''' Forming lines must be processed first, because FindNewPatterns adds to slPatternData only
    ''' and does not refill slFormingData.
    ''' </summary>
    Private Sub PatternTrendlineBreaks(ByVal nStartRec As Integer, ByVal nEndRec As Integer, oTLData As CTrendline.structData,
                                                 ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)
        Call ProcessFormingPatterns(oTLData, slPatternData, slFormingData)
        Call FindNewPatterns(oTLData, slPatternData, nStartRec, nEndRec)

    End Sub

    ''' <summary>
    ''' Walks backwards because entries are removed during the walk. Every forming entry of the
    ''' current term is removed, whether or not it is re-extended.
    ''' </summary>
    Private Sub ProcessFormingPatterns(ByVal oTLData As CTrendline.structData, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)
        'See if pattern has broken
        Dim nIndex As Integer
        Dim oTL As CTrendline
        Dim oRes As structPatterns
        Dim oBlob As CBlob
        ' One line object is reused, so every property the extension reads is reset for each
        ' entry.
        oTL = New CTrendline(mfLSFitR2, mnMinPoints)

        For nIndex = slFormingData.Count - 1 To 0 Step -1
            oRes = CType(slFormingData.GetByIndex(nIndex), structPatterns)
            oBlob = CType(oRes.oBlob, CBlob)
            If oBlob.nPivotTerm = oTLData.nPivotTerm Then
                'This term only
                slFormingData.RemoveAt(nIndex)
                If oRes.tKey.nStartRec >= 0 AndAlso oRes.tKey.nEndRec >= 0 Then
                    'In our range

                    oTL.Type = enuPatternType.Forming
                    oTL.DataSelection = oBlob.nDataSelection
                    oTL.StepDir = 1
                    oTL.IndexFoundAt = oRes.nFormRec
                    oTL.IndexFirstData = oRes.tKey.nStartRec
                    oTL.IndexFirstFound = oRes.tKey.nStartRec
                    oTL.IndexLastData = oRes.tKey.nEndRec - 1
                    oTL.IndexLastFound = oBlob.nLastTouch
                    oTL.SetTouchingPivots(New Integer() {oTL.IndexFirstFound, oTL.IndexLastFound})

                    'Add new look for breaks and reversals
                    CLeastSquares.PointSlope(oTL.IndexFirstFound, oTLData.ArrData(oTL.DataSelection)(oTL.IndexFirstFound),
                                             oTL.IndexLastFound, oTLData.ArrData(oTL.DataSelection)(oTL.IndexLastFound),
                                             oTL.CoefA, oTL.CoefB, oTL.CorrelationCoef)
                    ExtendLine(oTL, slPatternData, oTLData)

                End If
            End If
        Next nIndex

    End Sub

    ''' <summary>
    ''' Steps through pivots starting at nStartRec. GetNextPivot advances nStartPivot and nEndPivot
    ''' by reference and picks the data side. Each pass fits a line ending at nEndPivot.
    ''' </summary>
    Private Sub FindNewPatterns(oTLData As CTrendline.structData, ByRef slPatternData As SortedList, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim nStartPivot As Integer = -1
        Dim nEndPivot As Integer
        Dim oTL As CTrendline
        Dim eDataSel As CTrendline.enuDataSelection

        oTL = New CTrendline(mfLSFitR2, mnMinPoints)
        oTL.StepDir = 1
        nEndPivot = nStartRec
        Do While CTrendline.GetNextPivot(oTLData, eDataSel, nStartPivot, nEndPivot)

            oTL.DataSelection = eDataSel
            oTL.IndexFoundAt = nEndPivot
            Select Case mnMethod
                Case enuMethod.enuMethodSearchForLines
                    oTL.ReverseFitPivots(CTrendline.enuStopCondition.AllowOneSkippedPivot, nEndPivot, oTLData, False)

                Case enuMethod.enuMethodUseMediumMinMax, enuMethod.enuMethodUseLongMinMax
                    oTL.MMPivot(CInt(mnMethod), nStartPivot, nEndPivot, oTLData)

                ' An unknown method value ends the whole search.
                Case Else
                    Exit Sub

            End Select

            If oTL.IsRightSlope Then
                'Slope in direction we are looking for
                'Do not check for breaks or reversals during search
                'Copied from ExtendStop to prevent bad entries
                oTL.IndexLastData = oTL.IndexLastFound 'Search data until the last Touching pivot
                ' After narrowing the data, the slope is tested again, since the refit can change
                ' its direction.
                oTL.ReduceDataNBars(oTLData)
                If oTL.IsRightSlope Then

                    ' Found-at is moved to the last touch so the break search runs from there to
                    ' nEndPivot, stopping at a break only. It is restored afterwards.
                    oTL.IndexFoundAt = oTL.IndexLastFound
                    oTL.IndexLastSearchBar = nEndPivot
                    oTL.ExtendToBreak(CTrendline.enuExtendConstraint.FitTheBreak, CTrendline.enuExtendStop.StopAtBreak, oTLData)
                    oTL.IndexFoundAt = nEndPivot

                    Dim fAvgATR As Single
                    Dim fCrossedATR As Single
                    Dim fClose As Single
                    ' fClose holds the line's value at nStartPivot and fAvgATR holds the data
                    ' value there. fCrossedATR is the allowed half-width.
                    fClose = CType(oTL(nStartPivot), Single)
                    fCrossedATR = oTLData.afATR(nStartPivot) * mfATRMultiplier
                    fAvgATR = oTLData.ArrData(oTL.DataSelection)(nStartPivot)
                    If oTL.PassedR2 Then
                        ' Example: ATR 2 and multiplier 3 give ±6. A line value of 104 passes
                        ' against data 100, and 107 fails.
                        If fAvgATR - fCrossedATR <= fClose AndAlso fClose <= fAvgATR + fCrossedATR Then
                            'Last touching pivot within ATR * multiplier of trendline
                            If oTL.FoundBreak Then
                                ' Example: nEndPivot 200 with a break at 196 gives 4, which
                                ' exceeds 3, so the line is dropped.
                                If nEndPivot - oTL.IndexBreakBounce <= nMAX_ALLOWABLE_BREAK_BEFORE_FOUND Then
                                    DumpPattern(oTL, oTLData, slPatternData)
                                End If
                            Else
                                ' No break yet, so the line is extended forward from nEndPivot.
                                ExtendLine(oTL, slPatternData, oTLData)
                            End If
                        End If
                    End If
                End If
            End If

        Loop

    End Sub

    ''' <summary>
    ''' Extends the line up to its expiration bar and records the result. After a bounce the search
    ''' restarts from the bounce bar, so repeated reversals off one line each become a pattern. A
    ''' break or no event ends the loop.
    ''' </summary>
    Private Sub ExtendLine(ByRef oTL As CTrendline, ByRef slPatternData As SortedList, oTLData As CTrendline.structData)

        Do
            ' Recomputed every pass, because found-at moves after a bounce.
            oTL.IndexLastSearchBar = MaxLengthTillExpiration(oTL, oTLData)
            oTL.ExtendToBreak(CTrendline.enuExtendConstraint.FitTheBreak, mnFindReversals, oTLData)

            If oTL.ExpiredLine IsNot Nothing Then
                DumpPattern(oTL.ExpiredLine, oTLData, slPatternData)
            End If
            DumpPattern(oTL, oTLData, slPatternData)
            If oTL.FoundBounce Then
                oTL.IndexFoundAt = oTL.IndexBreakBounce
                'Found a reversal, check for another one immedietly afterwards
            Else
                'Found break, look for new line after removing
            End If
        Loop While oTL.FoundBounce

    End Sub

    ''' <summary>
    ''' Turns one line into a stored pattern and, when it lasted past its found bar, an extra
    ''' expired pattern. Entries are keyed by start record, end record and type, so a repeated line
    ''' is ignored.
    ''' </summary>
    Private Sub DumpPattern(ByVal oTL As CTrendline, oTLData As CTrendline.structData, ByRef slPatternData As SortedList)

        Dim sPattern As String
        Dim sSlope As String
        Dim sPivots As String
        Dim sCode As String
        Dim nTerm As enuTerm
        Dim nSignSign As enuSignalSign
        Dim oBlob As New CBlob
        Dim anData As Byte()
        Dim bExpiredLineFound As Boolean
        Dim nIndexBreakRec As Integer
        Dim sKey As String
        Dim nMinSpacing As Integer = 2000
        Dim nMaxSpacing As Integer = 0
        Dim nConfirmBars As Integer = CInt(ParameterValue(enuPARMS.enuConfirmBars))
        Dim bProceed As Boolean
        Dim nIndex As Integer
        Dim bResult2 As Boolean
        Dim afRes(5) As Single
        Dim tKey As structPatternKey
        tKey.nStartRec = oTL.IndexFirstFound
        ' Example: first touch 100, found-at 150, break 160 and 3 confirmation bars give key
        ' 100..162. An end past the data drops the line.
        tKey.nEndRec = Math.Max(oTL.IndexFoundAt, oTL.IndexBreakBounce) + (nConfirmBars - 1)
        If tKey.nEndRec >= oTLData.ArrClose.Length Then
            Exit Sub
        End If

        'Found reversal or break, getting rid of forming line
        tKey.nType = oTL.Type
        If slPatternData.Contains(tKey) Then
            Exit Sub
        End If

        sPattern = Nothing
        ' A Reversal-type line may end in a bounce or a break. If neither is found, sPattern stays
        ' Nothing.
        If oTL.Type = enuPatternType.Reversal Then
            If oTL.FoundBounce Then
                'Found Reversal
                sPattern = "TLR"
                ' A bounce signals against the line's data sign, while a break (below) signals
                ' with it.
                nSignSign = CType(-oTL.DataSign, enuSignalSign)
                ' An expired pattern is also dumped when the break or bounce came more than one
                ' bar after found-at.
                If oTL.IndexFoundAt < oTL.IndexBreakBounce - 1 Then
                    bExpiredLineFound = True
                End If
                afRes(1) = -1
            ElseIf oTL.FoundBreak Then
                'Found Break
                If mnFindReversals = CTrendline.enuExtendStop.StopAtBounce Then
                    'Only want reversals, exit
                    Exit Sub
                End If
                sPattern = "TLB"
                nSignSign = CType(oTL.DataSign, enuSignalSign)
                If oTL.IndexFoundAt < oTL.IndexBreakBounce - 1 Then
                    bExpiredLineFound = True
                End If
                afRes(1) = 1
            Else
                'No adequate break
            End If
        ElseIf oTL.Type = enuPatternType.Expired Then
            sPattern = "EXP"
            nSignSign = enuSignalSign.UndefinedDirection
        Else
            sPattern = "TLF"
            nSignSign = enuSignalSign.UndefinedDirection
            ' A forming line runs to the last bar, so the spacing checks measure up to the data
            ' end.
            oTL.IndexBreakBounce = oTLData.NumRec - 1
        End If
        sSlope = LineSlopeWithSign(oTL.CoefB)
        ' Example: 1 or 2 pivots give "2", 4 gives "4", and 7 gives "5+".
        sPivots = CStr(IIf(oTL.NumPivots >= 5, "5+", Math.Max(oTL.NumPivots, 2)))
        nTerm = TermDesc(oTL.LengthFromFirstFound)

        ' Slots follow enuMEAS order.
        afRes(4) = oTL.CorrelationCoef
        afRes(0) = CSng(oTLData.nPivotTerm)
        afRes(5) = Math.Max(oTL.NumPivots, 2)
        afRes(2) = CSng(LineSlopeInDegrees(oTL.CoefB))
        afRes(3) = oTL.LengthFromFirstFound

        oBlob.nDataSelection = oTL.DataSelection
        oBlob.nPivotTerm = oTLData.nPivotTerm
        oBlob.nLastTouch = oTL.IndexLastFound
        oBlob.bIsExtension = False

        ' Only the first MinPoints touches are checked. After the loop nIndex equals MinPoints, so
        ' the lines after it use the last checked touch. The 2000 start value stands in until a
        ' real gap is seen.
        For nIndex = 1 To oTL.MinPoints - 1
            nMaxSpacing = Math.Max(nMaxSpacing, oTL.TouchingPivots(nIndex) - oTL.TouchingPivots(nIndex - 1))
            nMinSpacing = Math.Min(nMinSpacing, oTL.TouchingPivots(nIndex) - oTL.TouchingPivots(nIndex - 1))

        Next

        ' The gap from the last checked touch to the break counts too. Example: touches 100, 120,
        ' 150 and break 170 give gaps 20, 30, 20, so min 20 and max 30.
        nMaxSpacing = Math.Max(nMaxSpacing, oTL.IndexBreakBounce - oTL.TouchingPivots(nIndex - 1))
        nMinSpacing = Math.Min(nMinSpacing, oTL.IndexBreakBounce - oTL.TouchingPivots(nIndex - 1))

        If bExpiredLineFound Then
            'Dump expired line
            nIndexBreakRec = oTL.IndexBreakBounce
            ' The expired pattern ends one bar earlier, so its key differs from the main
            ' pattern's. It is restored at the end of the branch.
            tKey.nEndRec -= 1

            If Not slPatternData.Contains(tKey) Then
                sCode = "EXP"
                sKey = MakePatternKey(nTerm, sCode, sSlope, sPivots)
                ' The expired blob's break is clamped to its own end, and the real break is put
                ' back afterwards.
                oBlob.nIndexBreakRec = Math.Min(oTL.IndexBreakBounce, tKey.nEndRec)
                anData = oBlob.EncodeBlob(oTLData, oTL.IndexFirstFound, oBlob.nIndexBreakRec, tKey.nEndRec)
                bResult2 = SlopeTest(tKey, oBlob, oTLData)
                If (Not oBlob.bHasError) And (nMinSpacing >= ParameterValue(enuPARMS.enuParmMinDistPnts)) And
                    (nMaxSpacing <= ParameterValue(enuPARMS.enuParmMaxDistPnts)) And bResult2 Then

                    AddNewPattern(nTerm, sCode, sSlope, sPivots, sKey, PatternDescription(sKey), msName,
                                  tKey.nStartRec, oTL.IndexFoundAt, tKey.nEndRec, enuPatternType.Expired,
                                  enuSignalSign.UndefinedDirection, oBlob, anData, slPatternData, oTLData.oDP, afRes,
                                  mnPatternsToReturn, nMinSpacing, nMaxSpacing)
                End If

                oBlob.nIndexBreakRec = nIndexBreakRec
                ' The main pattern then reports a found bar just past the expired one.
                oTL.IndexFoundAt = tKey.nEndRec + 1

            End If
            tKey.nEndRec += 1

        Else
            oBlob.nIndexBreakRec = oTL.IndexBreakBounce
        End If
        sKey = MakePatternKey(nTerm, sPattern, sSlope, sPivots)

        ' With more than one confirmation bar, the close at the key end must beat the close
        ' nConfirmBars-1 bars earlier in the signal direction. Example: 3 bars and end 162 with a
        ' positive signal needs close(162) > close(160). Undefined-direction patterns pass when
        ' the end is far enough in.
        If nConfirmBars > 1 Then
            bProceed = (tKey.nEndRec > nConfirmBars - 1)
            If bProceed Then
                Select Case nSignSign
                    Case enuSignalSign.Positive
                        bProceed = (oTLData.ArrClose(tKey.nEndRec) > oTLData.ArrClose(tKey.nEndRec - (nConfirmBars - 1)))
                    Case enuSignalSign.Negative
                        bProceed = (oTLData.ArrClose(tKey.nEndRec) < oTLData.ArrClose(tKey.nEndRec - (nConfirmBars - 1)))
                End Select
            End If
        Else
            bProceed = True
        End If
        ' The break offset is stored only when the break lies before the key end, as it does when
        ' confirmation bars or a later found-at push the end out.
        anData = oBlob.EncodeBlob(oTLData, oTL.IndexFirstFound, oTL.IndexBreakBounce, tKey.nEndRec)

        bResult2 = SlopeTest(tKey, oBlob, oTLData)
        ' And evaluates every test. A blob error, a spacing outside the min/max distance, a failed
        ' angle test or a failed confirmation each drop the pattern.
        If (Not oBlob.bHasError) And (nMinSpacing >= ParameterValue(enuPARMS.enuParmMinDistPnts)) And (nMaxSpacing <= ParameterValue(enuPARMS.enuParmMaxDistPnts)) And bResult2 And bProceed Then
            AddNewPattern(nTerm, sPattern, sSlope, sPivots, sKey, PatternDescription(sKey), msName,
                          tKey.nStartRec, oTL.IndexFoundAt, tKey.nEndRec, oTL.Type,
                          nSignSign, oBlob, anData, slPatternData, oTLData.oDP, afRes, mnPatternsToReturn,
                          nMinSpacing, nMaxSpacing)
        End If

    End Sub

    ''' <summary>
    ''' Measures the slope from the start record's value to the last touch's value, normalizes it,
    ''' and accepts its absolute value within Min Angle..Max Angle (0..89 by default).
    ''' </summary>
    Private Function SlopeTest(tKey As structPatternKey, oBlob As CBlob, oTLData As CTrendline.structData) As Boolean
        Dim nStartDate As Integer
        Dim fStartValue As Single
        Dim nBreakDate As Integer
        Dim fBreakValue As Single
        Dim fSlope As Single
        Dim fSlopeN As Single

        nStartDate = tKey.nStartRec
        fStartValue = oTLData.ArrData(oBlob.nDataSelection)(nStartDate)
        nBreakDate = oBlob.nLastTouch
        fBreakValue = oTLData.ArrData(oBlob.nDataSelection)(nBreakDate)
        fSlope = (fBreakValue - fStartValue) / (nBreakDate - nStartDate)
        fSlopeN = NormalizedSlope(oTLData, fSlope)

        Return Math.Abs(fSlopeN) >= ParameterValue(enuPARMS.enuParmMinAngle) And Math.Abs(fSlopeN) <= ParameterValue(enuPARMS.enuParmMaxAngle)

    End Function

    Private Function MaxLengthTillExpiration(oTL As CTrendline, oTLData As CTrendline.structData) As Integer
        ' Example: first touch 100, found-at 50 bars later and limit 4 allow the search to run to
        ' record 300. With 250 bars the cap is 249.
        Return Math.Min(oTL.IndexFirstFound + CInt(oTL.LengthFirstFoundFoundAt * mfDistanceLimit), oTLData.NumRec - 1)
    End Function

    ''' <summary>
    ''' Splits prior results by type: forming ones go to slFormingData, all others to slPatternData,
    ''' and keys already present are skipped. Returns True if any rebuild or blob decode reported an
    ''' error.
    ''' </summary>
    Private Function RebuildPatterns(atResults() As TypePatternResult, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList, oData As CTrendline.structData) As Boolean
        Dim nIndex As Integer
        Dim tP As New structPatterns
        Dim bError As Boolean

        If atResults Is Nothing Then
            'Nothing to rebuild
            Return False
        End If

        For nIndex = 0 To atResults.Length - 1
            bError = bError Or tP.RebuildPattern(atResults(nIndex), oData.oDP)

            ' The key's start and end records become the decode base, matching how DumpPattern
            ' encoded them. A Nothing blob means records out of range, and that result is skipped
            ' without setting the error.
            tP.oBlob = CBlob.DecodeBlob(atResults(nIndex).anBlobData, tP.tKey.nStartRec, tP.tKey.nEndRec, oData.NumRec)
            If tP.oBlob IsNot Nothing Then
                bError = bError Or CType(tP.oBlob, CBlob).bHasError
                If tP.tKey.nType = enuPatternType.Forming Then
                    If Not slFormingData.Contains(tP.tKey) Then
                        slFormingData.Add(tP.tKey, tP)
                    End If
                Else
                    If Not slPatternData.Contains(tP.tKey) Then
                        slPatternData.Add(tP.tKey, tP)
                    End If
                End If

            End If
        Next

        Return bError

    End Function
End Class
