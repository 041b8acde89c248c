' Finds horizontal support and resistance levels on price bars, tracks each level bar by bar, and
' reports breaks, reversals and still-forming levels as pattern results. RunPatterns reads the
' parameters, computes a 14-bar ATR and restores earlier results through RebuildPatterns. It then
' runs PatternSupportResistance once for each pivot term selected in the Pivot Term bit mask. On
' every bar, FindNewLines opens forming lines at unbroken pivots and merges older pivots at the
' same level, and ProcessLine decides whether each open line reversed, broke or went stale.
' DumpPattern turns each outcome into a keyed SortedList entry, with the line's state bit-packed
' from a CBlob so that plotting and later runs can decode it.
Option Explicit On
Imports System.Collections.Generic
Imports CallaRo

Public Class CPatternSupportResistance
    Inherits CPatternBase

    ''' <summary>
    ''' Line indexes into the display settings set in New: 2 is the "Forming" entry and 3 is the
    ''' "ATR Band" entry.
    ''' </summary>
    Private Const nFORMINGLINE As Integer = 2
    Private Const nATRBAND As Integer = 3

    ''' <summary>
    ''' Slots of the measurement array that DumpPattern fills for each result. New takes the display
    ''' names from these member names, so renaming a member renames its measurement.
    ''' </summary>
    Public Enum enuMEAS
        Pivot_Term = 0
        Break_Type = 1
        Num_Pivots = 2
        Length = 3
        enuNumMeasurements
    End Enum

    ''' <summary>
    ''' Every parameter is stored as a Single. The enum-valued ones (term mask, reversal mode,
    ''' pattern filter) are cast back in RunPatterns, and the flags count as set when they are
    ''' nonzero.
    ''' </summary>
    Public Enum enuPARMS
        enuParmPivotTerm = 0
        enuParmFindReversals = 1
        enuParmCorrelationCoeff = 2
        enuParmMinLength = 3
        enuParmMaxLength = 4
        enuParmHLOverNPeriods = 5
        enuParmAllowOnePivotBreak = 6
        enuParmDrawATRBand = 7
        enuParmATRMultiplier = 8
        enuParmPatterns = 9
        enuNumParameters
    End Enum
    ''' <summary>
    ''' Working copies of the parameters, refreshed from mafParamValue at the start of each
    ''' RunPatterns. PlotSpecificPattern refreshes the ATR pair itself because DrawPatternLines
    ''' reads mbDrawATRBand.
    ''' </summary>
    Private mnPivotTerm As CTrendline.enuPivotTerms
    Private mfATRMultiplier As Single
    Private mfVisibilityMultiplier As Single
    Private mfCorrelationCoeff As Single
    Private mnMaxLength As Integer
    Private mnMinLength As Integer
    Private mbAllowOnePivotBreak As Boolean
    Private mbDrawATRBand As Boolean

    Private mnFindReversals As CTrendline.enuExtendStop
    Private nPatternsToReturn As modCommonPattern.enuPatterns
    ''' <summary>
    ''' One flag per parameter. New sets all of them to True, and both ParameterEditable and
    ''' NumUserParms read them.
    ''' </summary>
    Public mabParmIsEditable() As Boolean
    Private mnNumUserEditable As Integer

    ''' <summary>
    ''' The parameters in enuPARMS order (in no folder: written for this project from their uses
    ''' and the values that RT Breakaway gives them).
    ''' </summary>
    Public Sub New()
        Dim asNames() As String = {"Pivot Term", "Find Reversals", "Correlation Coefficient", "Min Length", "Max Length", "HL Over N Periods",
            "Allow One Pivot Break", "Draw ATR Band", "ATR Multiplier", "Patterns"}
        ' Defaults line up with asNames: all pivot terms, StopAtBreakOrBounce, coefficient 0.9,
        ' lengths 10 and 250, 10 bars for the high/low check, one-pivot breaks and the band off,
        ' ATR multiplier 0.5, and return all patterns.
        Dim afDefaults() As Single = {CTrendline.enuPivotTerms.nAll, CTrendline.enuExtendStop.StopAtBreakOrBounce, 0.9, 10, 250, 10, 0, 0, 0.5, modCommonPattern.enuPatterns.enuPatternsReturnAll}
        mabParmIsEditable = Enumerable.Repeat(True, asNames.Length).ToArray()
        InitializeDescription(206, "Support and Resistance", "SR", "Support and resistance lines are levels where pivots turned; a close through the level is a break, a turn back from it a reversal.")
        InitializeParameters(asNames.Length, asNames, Enumerable.Repeat(enuParamType.Float, asNames.Length).ToArray(), afDefaults)
        InitializeDisplaySettings(4, {"Shorts", "Longs", "Forming", "ATR Band"}, {Color.Red, Color.LimeGreen, Color.Gray, Color.Silver}, New enuLineStyle(3) {}, New Short() {1, 1, 1, 1})
        ' Names are taken from the enuMEAS members before enuNumMeasurements, so the count member
        ' itself is excluded.
        InitializeSystemMeasurements(enuMEAS.enuNumMeasurements, [Enum].GetNames(GetType(enuMEAS)).Take(enuMEAS.enuNumMeasurements).ToArray())
        InitializeDefaultStrengthSettings(New Integer() {1, 5, 10, 13, 15}, New Single() {0, 1, 3, 5, 6})
    End Sub

    ''' <summary>
    ''' Per-line state shared by detection, storage and drawing. FindNewLines fills it, ProcessLine
    ''' updates bInBand, and DumpPattern packs it into the result bytes. DecodeBlob restores it for
    ''' plotting and for RebuildPatterns.
    ''' </summary>
    Public Class CBlob
        Public nDataSelection As CTrendline.enuDataSelection
        Public nDataSign As Integer
        Public bInBand As Boolean
        Public nNumPivots As Integer
        Public fLinePrice As Single
        Public fATR As Single
        Public nPivotTerm As enuTerm
        Public bHasError As Boolean
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Packs the fields in the fixed order and widths that DecodeBlob reads back: 1 bit for the
        ''' side, 1 bit for the band flag, 6 bits for the pivot count (room for 0 to 63), 2 bits for
        ''' the term, then the line price and the ATR as Singles. Any encoder error is OR'ed into
        ''' bHasError.
        ''' </summary>
        Public Function EncodeBlob(ByVal nStartRec As Integer, ByVal nEndRec As Integer) As Byte()
            Dim encoder As New CBitEncoder
            encoder.OpenBitEncoder(8)

            encoder.Encode(1, CInt(nDataSelection))
            encoder.Encode(1, bInBand)
            encoder.Encode(6, nNumPivots)
            encoder.Encode(2, CInt(nPivotTerm))
            encoder.Encode(fLinePrice)
            encoder.Encode(fATR)

            EncodeBlob = encoder.CloseBitEncoder()
            bHasError = bHasError Or encoder.HasError
        End Function
        ''' <summary>
        ''' Returns Nothing when nFormRec lies outside the data. Otherwise it returns a blob whose
        ''' bHasError reports decoder trouble, so callers must check both cases.
        ''' </summary>
        Public Shared Function DecodeBlob(aByte() As Byte, nFormRec As Integer, fATRMultiplier As Single, oDP As CNSDPBase) As CBlob
            Dim decoder As New CBitEncoder
            Dim oBlob As New CBlob

            If nFormRec < 0 Or nFormRec >= oDP.NumRec Then
                Return Nothing
            End If
            decoder.OpenBitDecoder(aByte)

            oBlob.nDataSelection = decoder.Decode(1, GetType(Integer))
            oBlob.bInBand = decoder.Decode(1, GetType(Boolean))
            oBlob.nNumPivots = decoder.Decode(6, GetType(Integer))
            oBlob.nPivotTerm = CType(decoder.Decode(2, GetType(Integer)), enuTerm)
            oBlob.fLinePrice = decoder.Decode(GetType(Single))
            oBlob.fATR = decoder.Decode(GetType(Single))
            decoder.CloseBitDecoder()

            oBlob.bHasError = oBlob.bHasError Or decoder.HasError
            ' The sign is rebuilt here from the side because EncodeBlob does not store it.
            oBlob.nDataSign = CTrendline.MakeSign(oBlob.nDataSelection)

            Return oBlob
        End Function
    End Class

    ''' <summary>
    ''' Marks this pattern as continuing from earlier results: FindPatterns hands atResults to
    ''' RebuildPatterns, which restores lines that were still forming.
    ''' </summary>
    Public Overrides ReadOnly Property UsesPriorResults() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Per-side cache for CutoffLevel. It holds the pivot last measured from, the last bar already
    ''' scanned and the most extreme value seen, so that later bars only scan new bars.
    ''' </summary>
    Private Structure structCutoff
        Dim nPivot As Integer
        Dim nLastBar As Integer
        Dim fCutoff As Single
    End Structure

    Public ReadOnly Property NumUserParms As Integer
        Get
            Dim i As Integer
            Dim nAns As Integer

            nAns = 0
            For i = 0 To UBound(mabParmIsEditable)
                If mabParmIsEditable(i) Then
                    nAns += 1
                End If
            Next i
            Return nAns
        End Get
    End Property
    Default Public Overrides ReadOnly Property ParameterEditable(nIndex As Integer) As Boolean
        Get
            Dim bAns As Boolean

            ' An index outside the flag array returns False instead of raising an error.
            If nIndex < 0 Or nIndex >= mabParmIsEditable.Length Then
                bAns = False
            Else
                bAns = mabParmIsEditable(nIndex)
            End If
            ParameterEditable = bAns
        End Get
    End Property
    ''' <summary>
    ''' Continues from atResults: RunPatterns rebuilds those results into the lists and then scans
    ''' nStartRec to nEndRec. Data with four or fewer records yields Nothing.
    ''' </summary>
    Public Overrides Function FindPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, atResults() As CPatternBase.TypePatternResult, nStartRec As Integer, nEndRec As Integer) As CPatternBase.TypePatternResult()
        Dim slPattern As New SortedList
        Dim slFormingPatterns As New SortedList

        If oDP.NumRec <= 4 Then
            Return Nothing
        End If

        RunPatterns(nStartRec, nEndRec, oDP, oIndicatorLib, Nothing, atResults, slPattern, slFormingPatterns)
        FindPatterns = GetResults(slPattern)
    End Function
    ''' <summary>
    ''' A full scan over every record, starting from scratch with no earlier results.
    ''' </summary>
    Public Overrides Function FindAllPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase) As CPatternBase.TypePatternData()
        Dim slPattern As New SortedList
        Dim slFormingPatterns As New SortedList

        If oDP.NumRec <= 4 Then
            Return Nothing
        End If

        RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, Nothing, Nothing, slPattern, slFormingPatterns)
        FindAllPatterns = GetData(slPattern)
    End Function

    ''' <summary>
    ''' Runs the full scan, then draws each found pattern from its blob into one CMultiLines, which
    ''' is plotted in a single call.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, oPlot As CSystemPlotBase)
        Dim slPatterns As New SortedList
        Dim slFormingPatterns As New SortedList
        Dim oPattern As modCommonPattern.structPatterns
        Dim oBlob As CBlob
        Dim oLines As New CMultiLines

        RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, oPlot, Nothing, slPatterns, slFormingPatterns)
        Dim arrData As Single()() = {oDP.ArrLow, oDP.ArrHigh}

        For Each DE As DictionaryEntry In slPatterns
            oPattern = DirectCast(DE.Value, modCommonPattern.structPatterns)
            oBlob = DirectCast(oPattern.oBlob, CBlob)
            ' Each entry's blob supplies the level and the ATR, while the start and end bars come
            ' from its key.
            DrawPatternLines(oBlob, oPattern.tKey.nStartRec, oPattern.tKey.nEndRec, oPattern.nDirection, oPattern.tKey.nType, oLines, oDP)
        Next

        oLines.PlotPriceMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot)
    End Sub

    Public Overrides Sub PlotSpecificPattern(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, oPlot As CSystemPlotBase, tResult As CPatternBase.TypePatternResult, nStartRec As Integer, nEndRec As Integer)
        Dim oLines As New CMultiLines
        Dim oBlob As CBlob
        Dim arrData As Single()() = {oDP.ArrLow, oDP.ArrHigh}
        Dim nRecord As Integer

        ' The form date gives the bar whose position DecodeBlob checks against the data. When no
        ' bar matches, nothing is drawn.
        nRecord = oDP.FindRecordByDate(tResult.dFormDate)
        If nRecord < 0 Then Exit Sub

        ' These fields are normally set by RunPatterns. They are read again here because
        ' DrawPatternLines uses mbDrawATRBand, and no run may have happened before this call.
        mfATRMultiplier = mafParamValue(CInt(enuPARMS.enuParmATRMultiplier))
        mbDrawATRBand = (mafParamValue(CInt(enuPARMS.enuParmDrawATRBand)) <> 0)
        oBlob = DirectCast(CBlob.DecodeBlob(tResult.anBlobData, nRecord, mfATRMultiplier, oDP), CBlob)
        If oBlob.bHasError Then Exit Sub
        DrawPatternLines(oBlob, nStartRec, nEndRec, tResult.nDirection, tResult.nType, oLines, oDP)
        oLines.PlotPriceMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot)
    End Sub

    ''' <summary>
    ''' Draws the level as a flat line at fLinePrice from nStartRec to nEndRec, plus lines fATR
    ''' above and below it when the band is on. Breaks get a line index from their direction through
    ''' SignToData (reversals are stored with type BREAK too); every other type uses nFORMINGLINE.
    ''' </summary>
    Private Sub DrawPatternLines(oBlob As CBlob, nStartRec As Integer, nEndRec As Integer, nDirection As CPatternBase.enuSignalSign, nType As CPatternBase.enuPatternType, ByRef oLines As CMultiLines, oDP As CNSDPBase)
        Dim arrData As Single()() = {oDP.ArrLow, oDP.ArrHigh}
        Dim fLevel As Single
        Dim nBandWidth As Integer
        Dim nLineSign As Short

        If nType = CPatternBase.enuPatternType.BREAK Then
            nLineSign = CShort(CTrendline.SignToData(CInt(nDirection)))
        Else
            nLineSign = CShort(nFORMINGLINE)
        End If

        oLines.AddNewLine(nStartRec, oBlob.fLinePrice, nEndRec, oBlob.fLinePrice, nLineSign, enuBoxStyle.Highlighted, oDP)

        If mbDrawATRBand Then
            oLines.AddNewLine(nStartRec, oBlob.fLinePrice + oBlob.fATR, nEndRec, oBlob.fLinePrice + oBlob.fATR, nATRBAND, enuBoxStyle.Highlighted, oDP)
            oLines.AddNewLine(nStartRec, oBlob.fLinePrice - oBlob.fATR, nEndRec, oBlob.fLinePrice - oBlob.fATR, nATRBAND, enuBoxStyle.Highlighted, oDP)
        End If
    End Sub

    Public Overrides ReadOnly Property PatternDescription(sKey As String) As String
        Get
            Dim sLibrary As String
            Dim sPattern As String
            Dim sSlope As String
            Dim sTime As String
            Dim sDescription As String

            ' Splits the key into library, pattern code, slope code and time code. The time code
            ' DumpPattern writes is the pivot count, so "SB" with time code 3 reads "Support Break
            ' (3)". Unknown codes such as "FORMING" are returned unchanged.
            modPatternUtils.ParseThePatternKey(sKey, sLibrary, sPattern, sSlope, sTime)

            Select Case sPattern
                Case "SB"
                    sDescription = "Support Break (" & sTime & ")"
                Case "SR"
                    sDescription = "Support Reversal (" & sTime & ")"
                Case "RB"
                    sDescription = "Resistance Break (" & sTime & ")"
                Case "RR"
                    sDescription = "Resistance Reversal (" & sTime & ")"
                Case Else
                    sDescription = sPattern
            End Select

            Return sDescription
        End Get
    End Property

    Public Overrides Function PatternDescriptionFromCode(sCode As String) As String
        Return "Dummy Description"
    End Function

    Public Overrides Function GetAllPatternCodes() As String()
        Return New String() {"All"}
    End Function

    Public Overrides Function GetPatternCodeFromKey(sKey As String) As String
        Return sKey
    End Function

    Public Overrides Function CalculateSystemMeasurements(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, nIndex As Integer) As Single()
        Return Nothing
    End Function

    Private Sub RunPatterns(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, atResults() As CPatternBase.TypePatternResult, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)
        Dim oTLData As CTrendline.structData
        Dim slNewFormingData As New SortedList
        Dim anMask As Integer
        Dim nIndex As Integer

        ' Parameters are re-read on every run, so edits made between calls take effect at the next
        ' run.
        mnPivotTerm = CType(mafParamValue(CInt(enuPARMS.enuParmPivotTerm)), CTrendline.enuPivotTerms)
        mnFindReversals = CType(mafParamValue(CInt(enuPARMS.enuParmFindReversals)), CTrendline.enuExtendStop)
        mfATRMultiplier = mafParamValue(CInt(enuPARMS.enuParmATRMultiplier))
        mfCorrelationCoeff = mafParamValue(CInt(enuPARMS.enuParmCorrelationCoeff))
        mnMinLength = CInt(mafParamValue(CInt(enuPARMS.enuParmMinLength)))
        mnMaxLength = CInt(mafParamValue(CInt(enuPARMS.enuParmMaxLength)))
        mbAllowOnePivotBreak = (mafParamValue(CInt(enuPARMS.enuParmAllowOnePivotBreak)) <> 0)
        mbDrawATRBand = (mafParamValue(CInt(enuPARMS.enuParmDrawATRBand)) <> 0)
        nPatternsToReturn = CType(mafParamValue(CInt(enuPARMS.enuParmPatterns)), modCommonPattern.enuPatterns)

        oTLData = New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)

        ' The 14-bar ATR scales every band: FindNewLines multiplies the per-bar value by the ATR
        ' multiplier to get fATR.
        oTLData.InitAverageTrueRange(14, oIndicatorLib)
        ' Any rebuild or blob error discards everything restored, and the run starts with empty
        ' lists. Because the lists are passed ByRef, the caller sees the new ones.
        If RebuildPatterns(atResults, slPatternData, slFormingData, oTLData) Then
            atResults = Nothing
            slPatternData = New SortedList
            slFormingData = New SortedList
        End If

        ' Walks the Pivot Term bit mask from the high bit to the low bit: mask 4 selects term 2,
        ' mask 2 term 1 and mask 1 term 0. For example, a mask value of 5 runs terms 2 and 0 only.
        anMask = 4
        nIndex = 2
        Do While nIndex >= 0
            If mnPivotTerm And anMask Then
                ' Pivots are rebuilt for this term, and only restored forming lines of the same
                ' term are passed on, so each term's lines are tracked independently.
                oTLData.InitPivotPoints(CType(nIndex, enuTerm), oIndicatorLib)
                ' These are all the pivots of a given length
                For Each DE As DictionaryEntry In slFormingData
                    Dim oBlob As CBlob = DirectCast((DirectCast(DE.Value, modCommonPattern.structPatterns).oBlob), CBlob)
                    If oBlob.nPivotTerm = oTLData.nPivotTerm Then
                        slNewFormingData.Add(DE.Key, DE.Value)
                    End If
                Next
                PatternSupportResistance(nStartRec, nEndRec, oTLData, slPatternData, slNewFormingData)
                ' The subset list is emptied so the next term starts with only its own lines. New
                ' forming lines have already been written to slPatternData as FORMING entries.
                slNewFormingData.Clear()
            End If

            anMask >>= 1
            nIndex -= 1
        Loop
        slPatternData.TrimToSize()
    End Sub

    ''' <summary>
    ''' Scans the bars in order: on each bar it first opens new lines, then tests every open line.
    ''' anFirstPivot holds, per side, the earliest start bar among open lines. Lines still open
    ''' after the last bar are written out as FORMING so a later run can resume them.
    ''' </summary>
    Private Sub PatternSupportResistance(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oTLData As CTrendline.structData, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)
        Dim anFirstPivot(1) As Integer
        Dim i As Integer
        Dim j As Integer
        Dim tPattern As modCommonPattern.structPatterns
        Dim oBlob As CBlob
        Dim bContinuing As Boolean
        Dim atCutoff(1) As structCutoff

        anFirstPivot = FindFirstPivot(oTLData, slFormingData)
        For i = nStartRec To nEndRec
            FindNewLines(i, oTLData, anFirstPivot, slFormingData, atCutoff)
            ' Walks backward so that RemoveAt(j) never shifts an entry that has not been visited
            ' yet.
            For j = slFormingData.Count - 1 To 0 Step -1
                bContinuing = True
                tPattern = DirectCast(slFormingData.GetByIndex(j), modCommonPattern.structPatterns)
                oBlob = DirectCast(tPattern.oBlob, CBlob)

                ' next 10 lines check for new min or new max in prior bars to upper edge of current bar
                Dim nExtreme As Integer
                ' A line survives only while its start pivot stays the extreme of the N bars
                ' before it, where N is HL Over N Periods. For example, start 50 with N = 10
                ' checks bars 40 to 49, and start 3 clamps to bars 0 to 2.
                Dim nLastExtremeBar As Integer = Math.Max(0, tPattern.tKey.nStartRec - CInt(ParameterValue((enuPARMS.enuParmHLOverNPeriods))))
                Dim nLastBarToCheck As Integer = tPattern.tKey.nStartRec - 1

                For nExtreme = nLastExtremeBar To nLastBarToCheck
                    If (oBlob.nDataSelection = CTrendline.enuDataSelection.High) Then
                        If (oTLData.oDP.High(nExtreme) > oTLData.oDP.High(tPattern.tKey.nStartRec)) Then
                            bContinuing = False
                            Exit For
                        End If
                    ElseIf (oBlob.nDataSelection = CTrendline.enuDataSelection.Low) Then
                        If (oTLData.oDP.Low(nExtreme) < oTLData.oDP.Low(tPattern.tKey.nStartRec)) Then
                            bContinuing = False
                            Exit For
                        End If
                    End If
                Next

                ' A line leaves the open list when the check above fails or when ProcessLine
                ' reports a break or staleness. If it was its side's earliest line, anFirstPivot
                ' is recomputed from the remaining lines so older pivots can open lines again.
                If bContinuing = False OrElse ProcessLine(i, oTLData, tPattern, slPatternData, slFormingData) Then
                    slFormingData.RemoveAt(j)
                    oBlob = DirectCast(tPattern.oBlob, CBlob)
                    If anFirstPivot(CInt(oBlob.nDataSelection)) = tPattern.tKey.nStartRec Then
                        anFirstPivot(CInt(oBlob.nDataSelection)) = FindFirstPivot(oTLData, slFormingData)(CInt(oBlob.nDataSelection))
                    End If
                End If
            Next
        Next

        For j = slFormingData.Count - 1 To 0 Step -1
            tPattern = DirectCast(slFormingData.GetByIndex(j), modCommonPattern.structPatterns)
            ' Open lines are stretched to the last record and tagged FORMING with no signal.
            ' Because their code is neither a break nor a reversal, DumpPattern gives them no
            ' Break_Type and applies no reversal filter.
            tPattern.tKey.nEndRec = oTLData.NumRec - 1
            tPattern.tKey.nType = CPatternBase.enuPatternType.FORMING
            tPattern.nDirection = CPatternBase.enuSignalSign.NOSIGNAL
            DumpPattern("FORMING", tPattern, oTLData, slPatternData)
        Next
    End Sub

    ''' <summary>
    ''' For each side, starts at the older of two bars: the newest pivot confirmed by nBar and the
    ''' earliest open line's start. From there it walks back through the pivot table while each
    ''' pivot lies no more than the visibility distance beyond the bar's own price. A pivot that is
    ''' older than every open line and at least as extreme as the cutoff opens a new forming line.
    ''' </summary>
    Private Sub FindNewLines(nBar As Integer, oTLData As CTrendline.structData, ByRef anFirstPivot() As Integer, ByRef slFormingData As SortedList, ByRef atCutoff() As structCutoff)
        Dim nDataSel As Integer
        Dim nPivot As Integer
        Dim nLastPivot As Integer
        Dim nPrevIdx As Integer
        Dim fLinePrice As Single
        Dim nSign As Integer
        Dim fPivotPrice As Single
        Dim fBarPrice As Single
        Dim anPivotIdx() As Integer
        Dim tPattern As modCommonPattern.structPatterns
        Dim oBlob As CBlob
        Dim fCutoff As Single
        Dim fATR As Single
        Dim fVisibility As Single
        Dim fCloseHiLo As Single
        Dim fVisibleHiLo As Single
        Dim fVisiblePivot As Single
        Dim nNumPivots As Integer

        For nDataSel = 0 To 1
            nPivot = Math.Min(anFirstPivot(nDataSel), oTLData.Pivots.PivotFoundAt(nDataSel)(nBar))
            If nPivot >= 0 Then
                ' nPivot is the most recent unbroken pivot
                ' check each preceeding unbroken pivot
                fPivotPrice = oTLData.ArrData(nDataSel)(nPivot)
                fBarPrice = oTLData.ArrData(nDataSel)(nBar)
                nSign = CTrendline.MakeSign(nDataSel)
                fATR = oTLData.afATR(nBar) * mfATRMultiplier
                ' Visibility shrinks as the correlation coefficient nears 1: 10 * (1 - cc^2), so
                ' the default 0.9 gives 1.9. With ATR 2 and multiplier 0.5, fATR is 1.0 and the
                ' visibility distance is 1.9.
                mfVisibilityMultiplier = CSng(10 * (1 - mfCorrelationCoeff ^ 2))
                fVisibility = fATR * mfVisibilityMultiplier * nSign
                fCloseHiLo = fBarPrice + fVisibility
                ' Multiplying by nSign lets one comparison serve both sides.
                If (fPivotPrice - fCloseHiLo) * nSign <= 0 Then
                    ' plausible new Pivot level
                    anPivotIdx = oTLData.Pivots.PivotIndex(nDataSel)
                    ' Both pivot arguments are non-negative here because their minimum is. A pivot
                    ' must be at least as extreme as this running extreme, taken since the newest
                    ' found pivot, to open a line.
                    fCutoff = CutoffLevel(nBar, oTLData.Pivots.PivotFoundAt(nDataSel)(nBar), oTLData.ArrData(nDataSel), oTLData, nDataSel, atCutoff)
                    nLastPivot = anFirstPivot(nDataSel)

                    Do While (fPivotPrice - fCloseHiLo) * nSign <= 0
                        nPrevIdx = anPivotIdx(nPivot)
                        ' Only pivots older than the earliest open line at entry qualify, so
                        ' existing lines are not opened a second time.
                        If nPivot < nLastPivot Then
                            ' check for new pattern
                            If (fPivotPrice - fCutoff) * nSign >= 0 Then
                                ' check for level line
                                FindSameLevelPivots(nDataSel, fATR, oTLData, nPivot, nNumPivots, fLinePrice)

                                ' update
                                anFirstPivot(nDataSel) = nPivot

                                ' save as potential new pattern
                                oBlob = New CBlob
                                tPattern.oBlob = oBlob
                                oBlob.fATR = fATR
                                oBlob.fLinePrice = fLinePrice
                                oBlob.nDataSelection = CType(nDataSel, CTrendline.enuDataSelection)
                                oBlob.nDataSign = nSign
                                oBlob.nNumPivots = nNumPivots
                                oBlob.nPivotTerm = oTLData.nPivotTerm
                                ' The start bar is nPivot after FindSameLevelPivots has moved it
                                ' to the oldest pivot merged into the level. nFormRec records the
                                ' bar on which the line was found.
                                tPattern.tKey.nStartRec = nPivot
                                tPattern.tKey.nType = CPatternBase.enuPatternType.FORMING
                                tPattern.nFormRec = nBar
                                If Not slFormingData.Contains(tPattern.tKey) Then
                                    slFormingData.Add(tPattern.tKey, tPattern)
                                End If

                                ' for the next iteration, only pivots more extreme need be checked
                                fCutoff = fPivotPrice
                            End If
                        End If

                        ' Steps back from nPivot's table position, which after a merge is the
                        ' oldest merged pivot, so merged pivots are not revisited. The walk ends
                        ' at the first pivot in the table.
                        nPrevIdx = anPivotIdx(nPivot) - 1
                        If nPrevIdx < 0 Then
                            Exit Do
                        End If
                        nPivot = oTLData.Pivots.TablePivots(nDataSel)(nPrevIdx)
                        fPivotPrice = oTLData.ArrData(nDataSel)(nPivot)
                    Loop
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the most extreme value of afData from nPivot through nBar, where extreme means
    ''' furthest in the nSign direction. The per-side cache lets consecutive bars with the same
    ''' pivot scan only the bars after nLastBar, while a new pivot restarts from its own price. For
    ''' example, with nSign +1, pivot price 100 and later bars 101 and 99.5, the result is 101.
    ''' </summary>
    Private Function CutoffLevel(nBar As Integer, ByVal nPivot As Integer, afData() As Single, oTLData As CTrendline.structData, nDataSelection As Integer, ByRef atCutoff() As structCutoff) As Single
        Dim nSign As Integer
        Dim nFirstBar As Integer
        Dim i As Integer
        Dim tCutoff As structCutoff

        nSign = CTrendline.MakeSign(nDataSelection)
        tCutoff = atCutoff(nDataSelection)
        If tCutoff.nPivot = nPivot Then
            ' same pivot - only need to check new bars
            nFirstBar = tCutoff.nLastBar + 1
        Else
            ' new pivot
            nFirstBar = nPivot + 1
            tCutoff.fCutoff = afData(nPivot)
            tCutoff.nPivot = nPivot
        End If

        For i = nFirstBar To nBar
            If (tCutoff.fCutoff - afData(i)) * nSign < 0 Then
                tCutoff.fCutoff = afData(i)
            End If
        Next
        tCutoff.nLastBar = nBar
        atCutoff(nDataSelection) = tCutoff
        Return tCutoff.fCutoff
    End Function

    ''' <summary>
    ''' Tests one open line against bar nBar and returns True when the line must be dropped. A
    ''' high/low that reaches within fATR of the level marks the line in band. Leaving the band
    ''' without breaking reports a reversal and keeps the line open, so later bars can report more
    ''' reversals or a break.
    ''' </summary>
    Private Function ProcessLine(nBar As Integer, oTLData As CTrendline.structData, tPattern As modCommonPattern.structPatterns, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList) As Boolean
        Dim oBlob As CBlob
        Dim fClose As Single
        Dim fHiLo As Single
        Dim fPriceLevel As Single
        Dim fSecondPrice As Single
        Dim fATR As Single
        Dim fLevelATR As Single
        Dim fVisibility As Single
        Dim bRemove As Boolean

        oBlob = DirectCast(tPattern.oBlob, CBlob)
        fHiLo = oTLData.ArrData(CInt(oBlob.nDataSelection))(nBar)
        fClose = oTLData.ArrClose(nBar)
        fPriceLevel = oBlob.fLinePrice
        fATR = oBlob.fATR * oBlob.nDataSign
        mfVisibilityMultiplier = CSng(10 * (1 - mfCorrelationCoeff ^ 2))
        fVisibility = oBlob.fATR * mfVisibilityMultiplier * oBlob.nDataSign
        ' check for pattern end
        ' simple crossing of visibility band
        If (fHiLo - (fPriceLevel - fATR)) * oBlob.nDataSign >= 0 Then
            ' bInBand lives in the shared CBlob object, so it carries over from bar to bar for
            ' this line.
            oBlob.bInBand = True
        ElseIf oBlob.bInBand Then
            DumpReversal(nBar, tPattern, oTLData, slPatternData)
            tPattern.tKey.nType = CPatternBase.enuPatternType.FORMING
            oBlob.bInBand = False
        End If
        fSecondPrice = fPriceLevel + fATR
        ' A break is reported only when the line has two or more pivots or one-pivot breaks are
        ' allowed, but the line is dropped either way.
        If (fClose - fSecondPrice) * oBlob.nDataSign > 0 Then
            If oBlob.nNumPivots >= 2 OrElse mbAllowOnePivotBreak Then
                DumpBreak(nBar, tPattern, oTLData, slPatternData)
            End If
            bRemove = True
        ElseIf (fHiLo - (fPriceLevel - fVisibility)) * oBlob.nDataSign < 0 OrElse nBar - tPattern.tKey.nStartRec > mnMaxLength Then
            tPattern.tKey.nEndRec = nBar - 1
            tPattern.nDirection = CPatternBase.enuSignalSign.NOSIGNAL
            tPattern.tKey.nType = CPatternBase.enuPatternType.OVERAGED
            bRemove = True
        End If

        ProcessLine = bRemove
    End Function

    ''' <summary>
    ''' Returns, per side, the earliest start bar among the given lines, or NumRec - 1 when a side
    ''' has none, so that every pivot before the last record can qualify in FindNewLines.
    ''' </summary>
    Private Function FindFirstPivot(oTLData As CTrendline.structData, ByRef slFormingData As SortedList) As Integer()
        Dim tPattern As modCommonPattern.structPatterns
        Dim oBlob As CBlob
        Dim anRetVal(1) As Integer

        anRetVal(0) = oTLData.NumRec - 1
        anRetVal(1) = oTLData.NumRec - 1

        For Each DE As DictionaryEntry In slFormingData
            tPattern = DirectCast(DE.Value, modCommonPattern.structPatterns)
            oBlob = DirectCast((DirectCast(DE.Value, modCommonPattern.structPatterns).oBlob), CBlob)
            If tPattern.tKey.nStartRec < anRetVal(CInt(oBlob.nDataSelection)) Then
                anRetVal(CInt(oBlob.nDataSelection)) = tPattern.tKey.nStartRec
            End If
        Next

        FindFirstPivot = anRetVal
    End Function

    ''' <summary>
    ''' Widens a level backward through older pivots of the same side. Pivots within fATR of the
    ''' starting pivot's price join: nPivot moves to the oldest joined pivot and fLinePrice becomes
    ''' the running average. Pivots behind fBoundary are skipped, and the first pivot beyond
    ''' fATRBand ends the search, keeping what was gathered. Example with nSign +1, price 100 and
    ''' fATR 1: older pivots 99.5, 98 and 101.5 give a line at 99.75 from two pivots, with 98
    ''' skipped and the search stopping at 101.5.
    ''' </summary>
    Private Sub FindSameLevelPivots(nDataSelection As Integer, fATR As Single, oTLData As CTrendline.structData, ByRef nPivot As Integer, ByRef nNumPivots As Integer, ByRef fLinePrice As Single)
        Dim afData() As Single
        Dim anPivotIdx() As Integer
        Dim anTablePivots() As Integer
        Dim nLastPivot As Integer
        Dim nSign As Integer
        Dim fCandidate As Single
        Dim fBoundary As Single
        Dim fPivotPrice As Single
        Dim fATRBand As Single
        Dim nTablePivot As Integer
        Dim bAccepting As Boolean

        afData = oTLData.ArrData(nDataSelection)
        anPivotIdx = oTLData.Pivots.PivotIndex(nDataSelection)
        anTablePivots = oTLData.Pivots.TablePivots(nDataSelection)
        nLastPivot = anPivotIdx(nPivot) - 1
        nSign = CTrendline.MakeSign(nDataSelection)
        fATRBand = afData(nPivot) + fATR * nSign
        fBoundary = afData(nPivot) - fATR * nSign
        fPivotPrice = afData(nPivot)
        nTablePivot = anTablePivots(anPivotIdx(nPivot))
        nNumPivots = 1
        fLinePrice = fPivotPrice
        bAccepting = True

        Do While nLastPivot >= 0
            fCandidate = afData(anTablePivots(nLastPivot))
            If (fCandidate - fATRBand) * nSign > 0 Then
                ' beyond the visibility - not a valid Pivot
                Exit Sub
            ElseIf (fCandidate - fBoundary) * nSign >= 0 Then
                ' valid level
                ' update with new candidate
                nPivot = anTablePivots(nLastPivot)
                nNumPivots += 1
                fPivotPrice += afData(nPivot)
                fLinePrice = fPivotPrice / nNumPivots

            End If

            nLastPivot -= 1
        Loop
    End Sub

    ''' <summary>
    ''' Reports a reversal at nEndRec, with code "SR" for side 0 or "RR" for side 1. Its direction
    ''' is the opposite of the one DumpBreak gives the same side. The type is stored as BREAK, so
    ''' DrawPatternLines colors it by direction.
    ''' </summary>
    Private Sub DumpReversal(ByVal nEndRec As Integer, ByRef tPattern As modCommonPattern.structPatterns, ByVal oTLData As CTrendline.structData, ByRef slPatternData As SortedList)
        Dim oBlob As CBlob
        Dim sCode As String

        oBlob = DirectCast(tPattern.oBlob, CBlob)

        sCode = New String() {"S", "R"}(CInt(oBlob.nDataSelection)) & "R"


        If tPattern.nFormRec < nEndRec Then
            tPattern.tKey.nEndRec = nEndRec - 1
            tPattern.nDirection = CPatternBase.enuSignalSign.NOSIGNAL
            tPattern.tKey.nType = CPatternBase.enuPatternType.OVERAGED
        End If
        tPattern.nFormRec = nEndRec
        tPattern.tKey.nEndRec = nEndRec
        tPattern.nDirection = CType(-oBlob.nDataSign, CPatternBase.enuSignalSign)
        tPattern.tKey.nType = CPatternBase.enuPatternType.BREAK
        DumpPattern(sCode, tPattern, oTLData, slPatternData)
    End Sub

    ''' <summary>
    ''' Reports a break at nEndRec with code "SB" or "RB", using the side's own sign as the
    ''' direction.
    ''' </summary>
    Private Sub DumpBreak(ByVal nEndRec As Integer, ByRef tPattern As modCommonPattern.structPatterns, oTLData As CTrendline.structData, ByRef slPatternData As SortedList)
        Dim oBlob As CBlob
        Dim sCode As String

        oBlob = DirectCast(tPattern.oBlob, CBlob)
        sCode = New String() {"S", "R"}(CInt(oBlob.nDataSelection)) & "B"
        If tPattern.nFormRec < nEndRec Then
            tPattern.tKey.nEndRec = nEndRec - 1
            tPattern.nDirection = CPatternBase.enuSignalSign.NOSIGNAL
            tPattern.tKey.nType = CPatternBase.enuPatternType.OVERAGED
        End If
        tPattern.nFormRec = nEndRec
        tPattern.tKey.nEndRec = nEndRec
        tPattern.nDirection = CType(oBlob.nDataSign, CPatternBase.enuSignalSign)
        tPattern.tKey.nType = CPatternBase.enuPatternType.BREAK
        DumpPattern(sCode, tPattern, oTLData, slPatternData)
    End Sub

    ''' <summary>
    ''' Adds a result only when its key is not already in the list, filling in codes, key,
    ''' description and measurements first. The slope code comes from the span length and the time
    ''' code from the pivot count, capped at "5+". AddNewPattern applies the Patterns filter.
    ''' </summary>
    Private Sub DumpPattern(sPatternCode As String, ByRef tPattern As modCommonPattern.structPatterns, oTLData As CTrendline.structData, ByRef slPatternData As SortedList)
        Dim oBlob As CBlob
        Dim afMyPatternData(CInt(enuMEAS.enuNumMeasurements) - 1) As Single

        oBlob = DirectCast(tPattern.oBlob, CBlob)
        If Not slPatternData.Contains(tPattern.tKey) Then
            tPattern.sSlopeCode = modCommonPattern.LengthDescriptor(tPattern.tKey.nEndRec - tPattern.tKey.nStartRec)
            tPattern.sTimeCode = CStr(IIf(oBlob.nNumPivots >= 5, "5+", oBlob.nNumPivots))
            tPattern.sPatternCode = sPatternCode
            tPattern.nTerm = oTLData.nPivotTerm
            tPattern.sPatternKey = MakePatternKey(tPattern.nTerm, tPattern.sPatternCode, tPattern.sSlopeCode, tPattern.sTimeCode)
            tPattern.sDescription = Me.PatternDescription(tPattern.sPatternKey)
            tPattern.sPatternName = msName
            If sPatternCode = "SR" OrElse sPatternCode = "RR" Then
                ' Break_Type is -1 for reversals and +1 for breaks, and stays 0 for FORMING
                ' entries. Reversals are dropped under StopAtBreak and breaks under StopAtBounce.
                afMyPatternData(CInt(enuMEAS.Break_Type)) = -1
                If mnFindReversals = CTrendline.enuExtendStop.StopAtBreak Then
                    Exit Sub
                End If
            ElseIf sPatternCode = "SB" OrElse sPatternCode = "RB" Then
                afMyPatternData(CInt(enuMEAS.Break_Type)) = +1
                If mnFindReversals = CTrendline.enuExtendStop.StopAtBounce Then
                    Exit Sub
                End If
            End If

            afMyPatternData(CInt(enuMEAS.Num_Pivots)) = oBlob.nNumPivots
            afMyPatternData(CInt(enuMEAS.Pivot_Term)) = CInt(oTLData.nPivotTerm)
            afMyPatternData(CInt(enuMEAS.Length)) = tPattern.tKey.nEndRec - tPattern.tKey.nStartRec
            tPattern.afMeasurments = afMyPatternData

            ' The blob is encoded last so it captures the line's state at this bar, including
            ' bInBand.
            tPattern.anBlobData = oBlob.EncodeBlob(tPattern.tKey.nStartRec, tPattern.tKey.nEndRec)
            AddNewPattern(tPattern, slPatternData, oTLData.oDP, nPatternsToReturn)
        End If
    End Sub

    ''' <summary>
    ''' Turns earlier results back into pattern entries: each blob is decoded at its form record,
    ''' FORMING entries go to slFormingData for RunPatterns to resume, and the rest go to
    ''' slPatternData, skipping keys already present. It returns True if any rebuild or blob
    ''' reported an error, which makes RunPatterns start over. Results whose form record lies
    ''' outside the data are left out.
    ''' </summary>
    Private Function RebuildPatterns(atResults() As CPatternBase.TypePatternResult, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList, oData As CTrendline.structData) As Boolean
        Dim i As Integer
        Dim tPattern As modCommonPattern.structPatterns
        Dim bHadError As Boolean

        If atResults Is Nothing Then
            Return False
        End If
        mfATRMultiplier = mafParamValue(CInt(enuPARMS.enuParmATRMultiplier))
        For i = 0 To atResults.Length - 1
            bHadError = bHadError Or tPattern.RebuildPattern(atResults(i), oData.oDP)
            tPattern.oBlob = DirectCast(CBlob.DecodeBlob(atResults(i).anBlobData, tPattern.nFormRec, mfATRMultiplier, oData.oDP), CBlob)
            If tPattern.oBlob IsNot Nothing Then
                bHadError = bHadError Or DirectCast(tPattern.oBlob, CBlob).bHasError
                tPattern.RebuildPattern(atResults(i), oData.oDP)
                If tPattern.tKey.nType = CPatternBase.enuPatternType.FORMING Then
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
        Return bHadError
    End Function
End Class
