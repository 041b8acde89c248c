' Finds horizontal support and resistance lines from price pivots and reports when price turns
' back from them or closes through them, plus the lines still open at the end of the data.
' RunPatterns loads the parameters into fields and seeds open lines from prior results. Then, for
' each chosen pivot term, PatternSupportResistance walks the bars. FindNewLines opens lines at
' earlier pivots that price has come back to, and ProcessLine tests each open line for a reversal,
' break or expiry, handing hits to DumpReversal or DumpBreak and then DumpPattern. Each line's
' level, ATR width, pivot count and band state travel in a CBlob, bit-packed into the result so
' plotting and later incremental runs can decode it. The parameter fields must be loaded before
' lines are found or drawn, which is why the plotting entry points reload the ones they read.
Imports CallaRo

Public Class CPatternSupportResistance3
    Inherits CPatternBase
    ''' <summary>
    ''' Display-setting index for forming lines: the third of the four colours set in the
    ''' constructor ("Forming").
    ''' </summary>
    Private Const nFORMINGLINE = 2
    ''' <summary>
    ''' Display-setting index for the two ATR band lines ("ATR Band").
    ''' </summary>
    Private Const nATRBAND = 3

    ''' <summary>
    ''' Per-side cache for CutoffLevel, so successive bars for the same pivot continue the scan
    ''' instead of restarting it: nPivot is the pivot the scan started from, nLastBar the last bar
    ''' read and fCutoff the most extreme value seen so far.
    ''' </summary>
    Private Structure structCutoff
        Dim nPivot As Integer
        Dim nLastBar As Integer
        Dim fCutoff As Single
    End Structure
    Private mnPivotTerm As CTrendline.enuPivotTerms
    Private mnPivotPeriod As Integer
    ''' <summary>
    ''' Scales the 14-period ATR into the band half-width used for touching, breaking and grouping
    ''' pivots.
    ''' </summary>
    Private mfATRMultiplier As Single
    ''' <summary>
    ''' Recomputed as 10 * (1 - r²) from the correlation coefficient; with the default 0.9 that is
    ''' 10 * 0.19 = 1.9, widening the ATR for the reach and expiry tests.
    ''' </summary>
    Private mfVisibilityMultiplier As Single
    Private mfCorrelationCoeff As Single
    Private mnMaxLength As Integer
    Private mnMinLength As Integer
    ''' <summary>
    ''' When false, a break of a line built on a single pivot closes the line without reporting a
    ''' break.
    ''' </summary>
    Private mbAllowOnePivotBreak As Boolean
    Private mbDrawATRBand As Boolean
    ''' <summary>
    ''' Checked in DumpPattern: StopAtBreak suppresses reversal reports and StopAtBounce suppresses
    ''' break reports; any other value lets both through.
    ''' </summary>
    Private mnFindReversals As CTrendline.enuExtendStop
    ''' <summary>
    ''' Passed to AddNewPattern to choose which results are kept.
    ''' </summary>
    Private nPatternsToReturn As modCommonPattern.enuPatterns

    ''' <summary>
    ''' True because FindPatterns can take earlier results, reopen their forming lines and skip
    ''' patterns already reported.
    ''' </summary>
    Public Overrides ReadOnly Property UsesPriorResults As Boolean
        Get
            Return True
        End Get
    End Property
    Public Enum enuPatterns
        enuPatternsFormedOnly = -1
        enuPatternsReturnAll = 0
        enuPatternsFormedAndFormingOnly = 1
    End Enum

    ''' <summary>
    ''' One flag per parameter, all set true in the constructor; the pivot-term flag also makes
    ''' RunPatterns scan by the term bitmask instead of by a fixed pivot period.
    ''' </summary>
    Public mabParmIsEditable() As Boolean

    ''' <summary>
    ''' The parameters in enuPARMS order (in no folder: written for this project from their uses).
    ''' A CPRM3 pattern.
    ''' </summary>
    Public Sub New()
        Dim asNames() As String = {"Pivot Term", "Pivot Period", "Find Reversals", "Correlation Coefficient", "Min Length", "Max Length", "HL Over N Periods",
            "Allow One Pivot Break", "Draw ATR Band", "ATR Multiplier", "Confirmation Bars", "Patterns"}
        ' Defaults line up with asNames; the pivot term 7 sets bits 4, 2 and 1, each of which
        ' RunPatterns tests, and the ATR multiplier of 0.5 halves the ATR for every band width.
        Dim afDefaults() As Single = {7, 3, CTrendline.enuExtendStop.StopAtBreakOrBounce, 0.9, 10, 250, 10, 0, 0, 0.5, 1, modCommonPattern.enuPatterns.enuPatternsReturnAll}
        mabParmIsEditable = Enumerable.Repeat(True, asNames.Length).ToArray()
        CPRM3 = True
        InitializeDescription(206, "Support and Resistance", "SR", "Support and resistance lines are levels where two or more pivots turned; a close through the level is a break, a turn back from it a reversal.")
        InitializeParameters(asNames.Length, asNames, Enumerable.Repeat(enuParamType.Float, asNames.Length).ToArray(), afDefaults)
        ' Colour slots 0 and 1 are picked by what CTrendline.SignToData returns for a formed
        ' signal's direction, slot 2 by nFORMINGLINE and slot 3 by nATRBAND.
        InitializeDisplaySettings(4, {"Shorts", "Longs", "Forming", "ATR Band"}, {Color.Red, Color.LimeGreen, Color.Gray, Color.Silver}, New enuLineStyle(3) {}, New Short() {1, 1, 1, 1})
        ' Measurement names are the enuMEAS member names before the count member.
        InitializeSystemMeasurements(enuMEAS.enuNumMeasurements, [Enum].GetNames(GetType(enuMEAS)).Take(enuMEAS.enuNumMeasurements).ToArray())
        InitializeDefaultStrengthSettings(New Integer() {1, 5, 10, 13, 15}, New Single() {0, 1, 3, 5, 6})
    End Sub

    Private mnNumUserEditable As Integer
    Public Enum enuMEAS
        Pivot_Term
        Break_Type
        Num_Pivots
        Length
        enuNumMeasurements
    End Enum
    Public Enum enuPARMS
        enuParmPivotTerm
        enuParmPivotPeriod
        enuParmFindReversals
        enuParmCorrelationCoeff
        enuParmMinLength
        enuParmMaxLength
        enuParmHLOverNPeriods
        enuParmAllowOnePivotBreak
        enuParmDrawATRBand
        enuParmATRMultiplier
        enuConfirmBars
        enuParmPatterns
        enuNumParameters
    End Enum
    ''' <summary>
    ''' Counts parameters whose editable flag is set; with the constructor's flags that is all
    ''' twelve.
    ''' </summary>
    Public ReadOnly Property NumUserParms As Integer
        Get
            Dim nCnt As Integer
            For n = 0 To UBound(mabParmIsEditable)
                If mabParmIsEditable(n) Then nCnt += 1
            Next
            Return nCnt
        End Get
    End Property
    ''' <summary>
    ''' Per-line state carried from bar to bar and stored in results: data selection (0 yields "S"
    ''' codes, 1 "R"), its sign, whether price is inside the touch band, pivot count, level price,
    ''' ATR width and pivot term; bHasError collects encoder and decoder errors.
    ''' </summary>
    Public Class CBlob
        Public nDataSelection As CTrendline.enuDataSelection
        Public nDataSign As Integer
        Public bInBand As Boolean
        Public nNumPivots As Integer
        Public fLinePrice As Single
        Public Atr As Single
        Public nPivotTerm As CallaRo.enuTerm
        Public bHasError As Boolean

        ''' <summary>
        ''' Packs the fields into a bit stream: 1 bit each for data selection and band flag, 6 bits
        ''' for the pivot count (room for 0 to 63), 2 bits for the pivot term, then the level and
        ''' the ATR as singles; the sign and the start and end records are not written.
        ''' </summary>
        Public Function EncodeBlob(nStartRec As Integer, nEndRec As Integer) As Byte()
            Dim oCoder As CBitEncoder = New CBitEncoder
            oCoder.OpenBitEncoder(8)
            oCoder.Encode(1, Me.nDataSelection)
            oCoder.Encode(1, Me.bInBand)
            oCoder.Encode(6, Me.nNumPivots)
            oCoder.Encode(2, Me.nPivotTerm)
            oCoder.Encode(Me.fLinePrice)
            oCoder.Encode(Me.Atr)
            Dim obj As Byte() = oCoder.CloseBitEncoder()
            ' Or keeps an error already recorded on the blob.
            Me.bHasError = Me.bHasError Or oCoder.HasError
            Return obj
        End Function
        ''' <summary>
        ''' Reads the fields in exactly the order and widths EncodeBlob wrote them; returns Nothing
        ''' when the form record lies outside the data, and rebuilds the sign from the data
        ''' selection since it is not stored.
        ''' </summary>
        Public Shared Function DecodeBlob(aByte() As Byte, nFormRec As Integer, fATRMultiplier As Single, oDP As CallaRo.CNSDPBase) As CBlob
            Dim oCoder As CBitEncoder = New CBitEncoder
            Dim oBlob As New CBlob
            If nFormRec < 0 Or nFormRec >= oDP.NumRec Then Return Nothing
            oCoder.OpenBitDecoder(aByte)
            oBlob.nDataSelection = oCoder.Decode(1, GetType(Integer))
            oBlob.bInBand = oCoder.Decode(1, GetType(Boolean))
            oBlob.nNumPivots = oCoder.Decode(6, GetType(Integer))
            oBlob.nPivotTerm = oCoder.Decode(2, GetType(Integer))
            oBlob.fLinePrice = oCoder.Decode(GetType(Single))
            oBlob.Atr = oCoder.Decode(GetType(Single))
            oCoder.CloseBitDecoder()
            oBlob.bHasError = oBlob.bHasError Or oCoder.HasError
            oBlob.nDataSign = CTrendline.MakeSign(oBlob.nDataSelection)
            Return oBlob
        End Function
    End Class

    ''' <summary>
    ''' Out-of-range indices read as not editable instead of throwing.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterEditable(nIndex As Integer) As Boolean
        Get
            If nIndex < 0 Or nIndex >= mabParmIsEditable.Length Then Return False
            Return mabParmIsEditable(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Fewer than five records yields Nothing; prior results let RunPatterns resume instead of
    ''' starting empty, and bCPRM3 is set on each returned result.
    ''' </summary>
    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, atResults() As TypePatternResult,
                                           ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()
        Dim slPattern As SortedList = New SortedList
        Dim slForming As SortedList = New SortedList
        Dim n As Integer
        If oDP.NumRec <= 4 Then Return Nothing

        RunPatterns(nStartRec, nEndRec, oDP, oIndicatorLib, Nothing, atResults, slPattern, slForming)
        Dim atR As TypePatternResult() = modCommonPattern.GetResults(slPattern)
        If atR IsNot Nothing Then
            For n = 0 To atR.Length - 1
                atR(n).bCPRM3 = True
            Next
        End If
        Return atR
    End Function
    ''' <summary>
    ''' Scans every record with no prior results and returns the data of every stored pattern,
    ''' including the FORMING entries added when the scan ends.
    ''' </summary>
    Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
        Dim slPattern As SortedList = New SortedList
        Dim slForming As SortedList = New SortedList
        If oDP.NumRec <= 4 Then Return Nothing
        RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, Nothing, Nothing, slPattern, slForming)
        Return modCommonPattern.GetData(slPattern)
    End Function
    ''' <summary>
    ''' Draws every stored pattern, forming lines included, from the level and ATR kept in its blob;
    ''' RunPatterns has just loaded the parameter fields DrawPatternLines reads.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, oPlot As CSystemPlotBase)
        Dim slP As SortedList = New SortedList
        Dim slF As SortedList = New SortedList
        Dim oBlob As CBlob
        Dim oML As CMultiLines = New CMultiLines
        Dim nYData()() As Single

        RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, oPlot, Nothing, slP, slF)

        nYData = New Single()() {oDP.ArrLow, oDP.ArrHigh}
        For Each oDPR As DictionaryEntry In slP
            Dim tPattern As structPatterns = oDPR.Value
            oBlob = tPattern.oBlob
            DrawPatternLines(oBlob, tPattern.tKey.nStartRec, tPattern.tKey.nEndRec, tPattern.nDirection, tPattern.tKey.nType, oPlot, oDP)
        Next
    End Sub
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase,
                                             oPlot As CSystemPlotBase, ByVal tResult As TypePatternResult,
                                             ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim oML As CMultiLines = New CMultiLines
        Dim oBlob As CBlob
        Dim nDirection As Integer
        Dim nLine(1) As Integer
        Dim fLine(1) As Single
        Dim nYData()() As Single = New Single()() {oDP.ArrLow, oDP.ArrHigh}


        ' The blob is decoded against the record where the pattern formed; a date not found in the
        ' data draws nothing.
        Dim nFormRec As Integer = oDP.FindRecordByDate(tResult.dFormDate)
        If nFormRec < 0 Then Exit Sub

        ' No scan may have loaded these fields, and DrawPatternLines reads mbDrawATRBand.
        mfATRMultiplier = mafParamValue(enuPARMS.enuParmATRMultiplier)
        mbDrawATRBand = Not mafParamValue(enuPARMS.enuParmDrawATRBand) = 0
        oBlob = CBlob.DecodeBlob(tResult.anBlobData, nFormRec, mfATRMultiplier, oDP)
        If oBlob.bHasError Then Exit Sub

        nDirection = IIf(tResult.nDirection = enuSignalSign.eLong, 1, 0)

        DrawPatternLines(oBlob, nStartRec, nEndRec, tResult.nDirection, tResult.nType, oPlot, oDP)
    End Sub
    ''' <summary>
    ''' Draws a horizontal segment at the line's level from start to end and, when the band is
    ''' enabled, two more one ATR width above and below it; for example, level 100 with Atr 2 puts
    ''' band lines at 102 and 98.
    ''' </summary>
    Private Sub DrawPatternLines(oBlob As CBlob, nStartRec As Integer, nEndRec As Integer, nDirection As enuSignalSign, nType As enuPatternType, oPlot As CSystemPlotBase, oDP As CNSDPBase)
        Dim nYData()() As Single = New Single()() {oDP.ArrLow, oDP.ArrHigh}
        Dim nWindow As Integer
        Dim nSign As Short
        Dim nLine(1) As Integer
        Dim fLine(1) As Single

        nWindow = ParameterValue(enuPARMS.enuConfirmBars)

        ' Stored end records of signals include the confirmation window, so remove it and end the
        ' line at the signal bar. Forming lines hold no window. Nothing is drawn when no length is left.
        If nType <> enuPatternType.eForming Then nEndRec -= (nWindow - 1)
        If nEndRec <= nStartRec Then Exit Sub

        ' Formed signals take the long or short colour from their direction; forming lines and any
        ' other type use the forming colour.
        If nType = enuPatternType.eFormed Then
            nSign = CTrendline.SignToData(nDirection)
        Else
            nSign = nFORMINGLINE
        End If

        nLine(0) = nStartRec
        nLine(1) = nEndRec
        fLine(0) = oBlob.fLinePrice
        fLine(1) = oBlob.fLinePrice
        oPlot.PlotPricePolyLine(nLine, fLine, nFORMINGLINE, manLineColor(nSign), manLineStyle(nSign), manLineWidth(nSign))
        If mbDrawATRBand Then
            fLine(0) = oBlob.fLinePrice + oBlob.Atr
            fLine(1) = oBlob.fLinePrice + oBlob.Atr
            oPlot.PlotPricePolyLine(nLine, fLine, nFORMINGLINE, manLineColor(nATRBAND), manLineStyle(nATRBAND), manLineWidth(nATRBAND))
            fLine(0) = oBlob.fLinePrice - oBlob.Atr
            fLine(1) = oBlob.fLinePrice - oBlob.Atr
            oPlot.PlotPricePolyLine(nLine, fLine, nFORMINGLINE, manLineColor(nATRBAND), manLineStyle(nATRBAND), manLineWidth(nATRBAND))
        End If

    End Sub

    ''' <summary>
    ''' Maps a code to its text; an unrecognised code falls through and returns Nothing. Codes are
    ''' the pattern letters plus the pivot-count suffix built in DumpPattern.
    ''' </summary>
    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Select Case sCode
            Case "SB1" : Return "Support Break(1)"
            Case "SB2" : Return "Support Break(2)"
            Case "SB3" : Return "Support Break(3)"
            Case "SB4" : Return "Support Break(4)"
            Case "SB5+" : Return "Support Break(5+)"
            Case "SR1" : Return "Support Reversal(1)"
            Case "SR2" : Return "Support Reversal(2)"
            Case "SR3" : Return "Support Reversal(3)"
            Case "SR4" : Return "Support Reversal(4)"
            Case "SR5+" : Return "Support Reversal(5+)"
            Case "RB1" : Return "Resistance Break(1)"
            Case "RB2" : Return "Resistance Break(2)"
            Case "RB3" : Return "Resistance Break(3)"
            Case "RB4" : Return "Resistance Break(4)"
            Case "RB5+" : Return "Resistance Break(5+)"
            Case "RR1" : Return "Resistance Reversal(1)"
            Case "RR2" : Return "Resistance Reversal(2)"
            Case "RR3" : Return "Resistance Reversal(3)"
            Case "RR4" : Return "Resistance Reversal(4)"
            Case "RR5+" : Return "Resistance Reversal(5+)"
            Case Else
                If sCode.StartsWith("EXP") Then Return "Expired Line"
                If sCode.StartsWith("FORMING") Then Return "Forming Line"
        End Select
    End Function
    ''' <summary>
    ''' Every support and resistance break and reversal code for pivot counts 1 to 5+, plus the
    ''' expired and forming codes.
    ''' </summary>
    Public Overrides Function GetAllPatternCodes() As String()
        Dim asRet() As String = {"SB1", "SB2", "SB3", "SB4", "SB5+", "SR1", "SR2", "SR3", "SR4", "SR5+",
            "RB1", "RB2", "RB3", "RB4", "RB5+", "RR1", "RR2", "RR3", "RR4", "RR5+",
            "EXP1", "EXP2", "EXP3", "EXP4", "EXP5+", "FORMING1", "FORMING2", "FORMING3", "FORMING4", "FORMING5+"}
        Return asRet
    End Function
    ''' <summary>
    ''' Expired and forming codes are hidden, case-insensitively; every other code is visible.
    ''' </summary>
    Default Public Overrides ReadOnly Property SubPatternVisible(sCode As String) As Boolean
        Get
            Return Not (sCode.ToUpper.StartsWith("EXP") Or sCode.ToUpper.StartsWith("FORMING"))
        End Get
    End Property

    ''' <summary>
    ''' Keeps only the pattern and time parts of the key, which DumpPattern fills with the letters
    ''' and the pivot count, so "SB" and "3" give "SB3"; the term and length parts are dropped.
    ''' </summary>
    Public Overrides Function GetPatternCodeFromKey(sKey As String) As String
        Dim sTerm As String
        Dim sPattern As String
        Dim sSlope As String
        Dim sTime As String

        ParseThePatternKey(sKey, sTerm, sPattern, sSlope, sTime)
        Return sPattern & sTime
    End Function
    Public Overrides ReadOnly Property UsesTerm() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Measurements for this pattern are filled in DumpPattern instead.
    ''' </summary>
    Public Overrides Function CalculateSystemMeasurements(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, nIndex As Integer) As Single()
        Return Nothing
    End Function


    Private Sub RunPatterns(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase,
                            ByVal oPlot As IOTSystemPlot, ByVal atResults() As TypePatternResult,
                            ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)

        Dim n As Integer
        Dim tData As CTrendline.structData
        Dim nTerm As Integer
        Dim slData As SortedList = New SortedList
        ' Parameter fields are refreshed on every run, so the helpers below always see the current
        ' settings.
        mnPivotTerm = mafParamValue(enuPARMS.enuParmPivotTerm)
        mnPivotPeriod = mafParamValue(enuPARMS.enuParmPivotPeriod)
        mnFindReversals = mafParamValue(enuPARMS.enuParmFindReversals)
        mfATRMultiplier = mafParamValue(enuPARMS.enuParmATRMultiplier)
        mfCorrelationCoeff = mafParamValue(enuPARMS.enuParmCorrelationCoeff)
        mnMinLength = mafParamValue(enuPARMS.enuParmMinLength)
        mnMaxLength = mafParamValue(enuPARMS.enuParmMaxLength)
        mbAllowOnePivotBreak = Not mafParamValue(enuPARMS.enuParmAllowOnePivotBreak) = 0
        mbDrawATRBand = Not mafParamValue(enuPARMS.enuParmDrawATRBand) = 0
        nPatternsToReturn = mafParamValue(enuPARMS.enuParmPatterns)

        ' The ATR uses 14 periods; every band width below is this ATR scaled by the multiplier.
        tData = New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)
        tData.InitAverageTrueRange(14, oIndicatorLib)

        ' Prior results are split into open lines and finished patterns; if any failed to rebuild
        ' or decode, both lists are replaced with empty ones and the scan carries nothing over.
        ' The lists are ByRef, so the caller receives the new ones.
        If RebuildPatterns(atResults, slPatternData, slFormingData, tData) Then
            atResults = Nothing
            slPatternData = New SortedList
            slFormingData = New SortedList
        End If

        ' nTerm halves on each pass (4, 2, 1, ...) while n steps from the long term toward the
        ' very short one, so a bit set in the parameter selects that term's pivots.
        If mabParmIsEditable(enuPARMS.enuParmPivotTerm) Then
            nTerm = 4
            For n = enuTerm.eLong To enuTerm.eVeryShort Step -1
                If (mnPivotTerm And nTerm) Then
                    tData.InitPivotPoints(CType(n, enuTerm), oIndicatorLib)

                    ' Only open lines built on this term's pivots are handed over, so each term's
                    ' lines are tested against its own pivot tables; slData is cleared afterwards
                    ' so the next term starts empty.
                    For Each oDPR As DictionaryEntry In slFormingData
                        Dim oBlob As CBlob = CType(CType(oDPR.Value, structPatterns).oBlob, CBlob)
                        If oBlob.nPivotTerm = tData.nPivotTerm Then
                            slData.Add(oDPR.Key, oDPR.Value)
                        End If
                    Next
                    PatternSupportResistance(nStartRec, nEndRec, tData, slPatternData, slData)
                    slData.Clear()
                End If
                nTerm >>= 1
            Next
        Else
            ' Otherwise pivots come from the fixed period, and nothing is scanned if they fail to
            ' initialise.
            If tData.InitPivotPoints(mnPivotPeriod, oIndicatorLib) Then
                For Each oDPR As DictionaryEntry In slFormingData
                    Dim oBlob As CBlob = CType(CType(oDPR.Value, structPatterns).oBlob, CBlob)
                    If oBlob.nPivotTerm = tData.nPivotTerm Then
                        slData.Add(oDPR.Key, oDPR.Value)
                    End If
                Next
                PatternSupportResistance(nStartRec, nEndRec, tData, slPatternData, slData)
                slData.Clear()
            End If
        End If
        slPatternData.TrimToSize()
    End Sub

    ''' <summary>
    ''' For each bar in range, opens new lines, then tests every open line and removes those that
    ''' break, expire or fail the lookback check; lines still open at the end are reported as
    ''' FORMING, running to the last record. nFirstPivot holds, per side, the earliest start bar
    ''' among open lines, and FindNewLines opens lines only at pivots earlier than it.
    ''' </summary>
    Private Sub PatternSupportResistance(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oTLData As CTrendline.structData,
                                         ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)
        Dim n As Integer
        Dim nD As Integer
        Dim nFirstPivot(1) As Integer
        Dim tP As structPatterns
        Dim oBlob As CBlob
        Dim tCutoff(1) As structCutoff

        nFirstPivot = FindFirstPivot(oTLData, slFormingData)

        For n = nStartRec To nEndRec
            FindNewLines(n, oTLData, nFirstPivot, slFormingData, tCutoff)
            ' Walks backwards so RemoveAt does not shift entries still to be visited.
            For nD = slFormingData.Count - 1 To 0 Step -1
                Dim bGood As Boolean = True
                tP = slFormingData.GetByIndex(nD)
                oBlob = tP.oBlob
                ' The line is rejected when any of the HL-over-N bars before its start pivot went
                ' beyond it: a higher high for a line on highs, a lower low for a line on lows.
                ' For example, N of 10 with a start pivot at bar 40 checks bars 30 to 39.
                For c = Math.Max(0, tP.tKey.nStartRec - CInt(ParameterValue(enuPARMS.enuParmHLOverNPeriods))) To tP.tKey.nStartRec - 1
                    If oBlob.nDataSelection = CTrendline.enuDataSelection.High Then
                        If oTLData.oDP.High(c) > oTLData.oDP.High(tP.tKey.nStartRec) Then
                            bGood = False
                            Exit For
                        End If
                    ElseIf oBlob.nDataSelection = CTrendline.enuDataSelection.Low Then
                        If oTLData.oDP.Low(c) < oTLData.oDP.Low(tP.tKey.nStartRec) Then
                            bGood = False
                            Exit For
                        End If
                    End If
                Next
                ' VB's Or evaluates both sides, so ProcessLine runs, and may report a pattern,
                ' even for a line that failed the lookback check.
                If (ProcessLine(n, oTLData, tP, slPatternData, slFormingData)) Or Not bGood Then
                    slFormingData.RemoveAt(nD)
                    oBlob = tP.oBlob
                    ' If the removed line held the earliest pivot for its side, the earliest is
                    ' recomputed from the lines left.
                    If nFirstPivot(oBlob.nDataSelection) = tP.tKey.nStartRec Then nFirstPivot(oBlob.nDataSelection) = FindFirstPivot(oTLData, slFormingData)(oBlob.nDataSelection)
                End If
            Next
        Next
        ' Lines still open after the last bar are recorded as forming patterns with no direction,
        ' ending at the final record.
        For nD = slFormingData.Count - 1 To 0 Step -1
            tP = slFormingData.GetByIndex(nD)
            tP.tKey.nEndRec = oTLData.NumRec - 1
            tP.tKey.nType = enuPatternType.eForming
            tP.nDirection = 0
            DumpPattern("FORMING", tP, oTLData, slPatternData)
        Next
    End Sub

    ''' <summary>
    ''' For each side, walks pivots backwards from the earlier of the side's earliest open-line
    ''' pivot and the pivot found at this bar. It opens a line at each earlier pivot at least as
    ''' extreme as the cutoff, and stops when a pivot lies too far beyond the bar's value or the
    ''' table runs out.
    ''' </summary>
    Private Sub FindNewLines(ByVal nBar As Integer, ByVal oTLData As CTrendline.structData, ByRef anFirstPivot() As Integer,
                             ByRef slFormingData As SortedList, ByRef atCutoff() As structCutoff)
        Dim n As Integer
        For n = 0 To 1
            Dim nPivot As Integer = Math.Min(anFirstPivot(n), oTLData.Pivots.PivotFoundAt(n)(nBar))
            If nPivot < 0 Then Continue For

            Dim afData() As Single = oTLData.ArrData(n)

            Dim fP As Single = afData(nPivot)
            Dim fB As Single = afData(nBar)
            Dim nSign As Integer = CTrendline.MakeSign(n)
            Dim fATR As Single = oTLData.afATR(nBar) * mfATRMultiplier
            mfVisibilityMultiplier = 10 * (1 - mfCorrelationCoeff ^ 2)
            Dim fATRAdj As Single = fATR * mfVisibilityMultiplier * nSign
            ' The limit is the bar's value pushed out by the widened ATR toward the sign. For
            ' example, with sign +1, bar 100, ATR 2 after the multiplier and r 0.9, the limit is
            ' 100 + 2 * 1.9 = 103.8, so a pivot at 104 ends the walk.
            Dim fPLimit As Single = fB + fATRAdj

            If (fP - fPLimit) * nSign > 0 Then Continue For

            Dim anPivot() As Integer = oTLData.Pivots.PivotIndex(n)
            ' Most extreme value, in the sign's direction, from the pivot found at this bar
            ' through this bar; an older pivot must reach it, so it is not exceeded by that pivot
            ' or any bar after it.
            Dim fCutoff As Single = CutoffLevel(nBar, oTLData.Pivots.PivotFoundAt(n)(nBar), afData, oTLData, n, atCutoff)
            Dim nLast As Integer = anFirstPivot(n)
            Dim fLinePrice As Single
            Dim nPLast As Integer
            Dim nPFirst As Integer

            Do While (fP - fPLimit) * nSign <= 0
                nPLast = anPivot(nPivot)
                ' Only pivots earlier than the side's current earliest open line can open a new
                ' one.
                If (nPivot < nLast) AndAlso ((fP - fCutoff) * nSign >= 0) Then
                    ' Moves nPivot back to the earliest pivot within one ATR of this one and
                    ' returns the count and average price, so the line starts at the earliest
                    ' grouped pivot and the walk continues from there.
                    FindSameLevelPivots(n, fATR, oTLData, nPivot, nPFirst, fLinePrice)
                    anFirstPivot(n) = nPivot

                    Dim oBlob As CBlob = New CBlob
                    Dim tPattern As structPatterns
                    tPattern.oBlob = oBlob
                    oBlob.Atr = fATR
                    oBlob.fLinePrice = fLinePrice
                    oBlob.nDataSelection = n
                    oBlob.nDataSign = nSign
                    oBlob.nNumPivots = nPFirst
                    oBlob.nPivotTerm = oTLData.nPivotTerm
                    tPattern.tKey.nStartRec = nPivot
                    tPattern.tKey.nType = enuPatternType.eForming
                    tPattern.nFormRec = nBar
                    ' A line already open under the same key is kept unchanged.
                    If Not slFormingData.Contains(tPattern.tKey) Then slFormingData.Add(tPattern.tKey, tPattern)

                    ' Raising the cutoff to this pivot means any older pivot must be at least as
                    ' extreme to open another line.
                    fCutoff = fP
                End If
                ' PivotIndex maps a bar to its position in the pivot table and TablePivots maps a
                ' position back to a bar, so this steps to the previous pivot; passing position 0
                ' ends the walk.
                nPLast = oTLData.Pivots.PivotIndex(n)(nPivot) - 1
                If nPLast < 0 Then Exit Do
                nPivot = oTLData.Pivots.TablePivots(n)(nPLast)
                fP = afData(nPivot)
            Loop
        Next
    End Sub
    ''' <summary>
    ''' Returns the most extreme value in the sign's direction from nPivot through nBar, continuing
    ''' the cached scan when called again for the same pivot. For example, with sign +1, a pivot
    ''' value of 10 followed by 12 and 11 gives 12, and a call for the next bar reads only that one
    ''' bar.
    ''' </summary>
    Private Function CutoffLevel(ByVal nBar As Integer, ByVal nPivot As Integer, ByVal afData() As Single,
                                 ByVal oTLData As CTrendline.structData, ByVal nDataSelection As Integer,
                                 ByRef atCutoff() As structCutoff) As Single
        Dim nStart As Integer
        Dim nSign As Integer = CTrendline.MakeSign(nDataSelection)
        Dim tCutOff As structCutoff = atCutoff(nDataSelection)

        If tCutOff.nPivot = nPivot Then
            nStart = tCutOff.nLastBar + 1
        Else
            nStart = nPivot + 1
            tCutOff.fCutoff = afData(nPivot)
            tCutOff.nPivot = nPivot
        End If
        For n = nStart To nBar
            If (tCutOff.fCutoff - afData(n)) * nSign < 0 Then
                tCutOff.fCutoff = afData(n)
            End If
        Next
        tCutOff.nLastBar = nBar
        atCutoff(nDataSelection) = tCutOff
        Return tCutOff.fCutoff
    End Function
    ''' <summary>
    ''' Tests one open line against a bar and returns True when the line should be dropped. fATR is
    ''' the band half-width signed toward the line's side, and fATR2 is the same width widened by
    ''' the visibility multiplier.
    ''' </summary>
    Private Function ProcessLine(ByVal nBar As Integer, ByVal oTLData As CTrendline.structData, ByVal tPattern As structPatterns,
                                 ByRef slPatternData As SortedList, ByRef slFormingData As SortedList) As Boolean
        Dim oBlob As CBlob = tPattern.oBlob
        Dim fBar As Single = oTLData.ArrData(oBlob.nDataSelection)(nBar)
        Dim fClose As Single = oTLData.ArrClose(nBar)
        Dim fATR As Single = oBlob.Atr * oBlob.nDataSign

        mfVisibilityMultiplier = 10 * (1 - mfCorrelationCoeff ^ 2)
        Dim fATR2 As Single = oBlob.Atr * mfVisibilityMultiplier * oBlob.nDataSign
        Dim bLineBreak As Boolean

        ' For example, with sign +1, level 100 and Atr 2, a high of 98.5 is at or beyond 98 and
        ' counts as inside the band; a later high of 97 after being inside reports a reversal.
        If (fBar - (oBlob.fLinePrice - fATR)) * oBlob.nDataSign >= 0 Then
            oBlob.bInBand = True
        ElseIf oBlob.bInBand Then
            DumpReversal(nBar, tPattern, oTLData, slPatternData)
            tPattern.tKey.nType = 0
            oBlob.bInBand = False
        End If

        ' A close beyond the level by more than the band is a break; in the example, a close of
        ' 102.5 exceeds 102. The line ends either way, but a single-pivot break is reported only
        ' when allowed.
        If (fClose - (oBlob.fLinePrice + fATR)) * oBlob.nDataSign > 0 Then
            If oBlob.nNumPivots >= 2 OrElse mbAllowOnePivotBreak Then DumpBreak(nBar, tPattern, oTLData, slPatternData)
            bLineBreak = True
        ElseIf (fBar - (oBlob.fLinePrice - fATR2)) * oBlob.nDataSign < 0 OrElse nBar - tPattern.tKey.nStartRec > mnMaxLength Then
            tPattern.tKey.nEndRec = nBar - 1
            tPattern.nDirection = 0
            tPattern.tKey.nType = 3
            bLineBreak = True
        End If
        Return bLineBreak
    End Function
    ''' <summary>
    ''' Earliest start bar per side among the given open lines, defaulting to the last record when a
    ''' side has none, so any real pivot is earlier.
    ''' </summary>
    Private Function FindFirstPivot(ByVal oTLData As CTrendline.structData, ByRef slFormingData As SortedList) As Integer()
        Dim tP As structPatterns
        Dim oBlob As CBlob
        Dim nFirstPivot(1) As Integer
        nFirstPivot(CTrendline.enuDataSelection.High) = oTLData.NumRec - 1
        nFirstPivot(CTrendline.enuDataSelection.Low) = oTLData.NumRec - 1

        For Each oDPR As DictionaryEntry In slFormingData
            tP = oDPR.Value
            oBlob = CType(CType(oDPR.Value, structPatterns).oBlob, CBlob)
            If tP.tKey.nStartRec < nFirstPivot(oBlob.nDataSelection) Then nFirstPivot(oBlob.nDataSelection) = tP.tKey.nStartRec
        Next
        Return nFirstPivot
    End Function

    ''' <summary>
    ''' Walks back from nPivot through earlier pivots, grouping those within fATR of its value and
    ''' skipping those beyond the band on the far side; it stops at the first one beyond the band on
    ''' the sign's side. The band stays centred on the starting pivot, not on the running average.
    ''' Example, sign +1, pivot 100, fATR 2: earlier pivots 101, 95, 99, 103 give 101 (2 pivots,
    ''' 100.5), skip 95, add 99 (3, 100), then stop at 103.
    ''' </summary>
    Private Sub FindSameLevelPivots(ByVal nDataSelection As Integer, ByVal fATR As Single, ByVal oTLData As CTrendline.structData,
                                    ByRef nPivot As Integer, ByRef nNumPivots As Integer, ByRef fLinePrice As Single)
        Dim fData() As Single = oTLData.ArrData(nDataSelection)
        Dim anPivot() As Integer = oTLData.Pivots.PivotIndex(nDataSelection)
        Dim anTablePivots() As Integer = oTLData.Pivots.TablePivots(nDataSelection)

        Dim nPLast As Integer = anPivot(nPivot) - 1
        Dim nSign As Integer = CTrendline.MakeSign(nDataSelection)
        Dim fForward As Single = fData(nPivot) + fATR * nSign
        Dim fBack As Single = fData(nPivot) - fATR * nSign
        Dim fPrice As Single = fData(nPivot)
        Dim fNext As Single
        Dim nFirst As Integer = anTablePivots(anPivot(nPivot))
        Dim bFirst As Boolean = True

        nNumPivots = 1
        fLinePrice = fPrice
        Do While Not (nPLast < 0)
            fNext = fData(anTablePivots(nPLast))
            If (fNext - fForward) * nSign > 0 Then Exit Do
            If (fNext - fBack) * nSign >= 0 Then
                nPivot = anTablePivots(nPLast)
                nNumPivots = nNumPivots + 1
                fPrice += fData(nPivot)
                fLinePrice = fPrice / nNumPivots
            End If
            nPLast -= 1
        Loop
    End Sub
    ''' <summary>
    ''' Reports a turn back from the line at nEndRec, in the direction opposite the line's sign; the
    ''' signal end is extended by the confirmation window, and nothing is reported when that runs
    ''' past the data.
    ''' </summary>
    Private Sub DumpReversal(ByVal nEndRec As Integer, ByRef tPattern As structPatterns, ByVal oTLData As CTrendline.structData,
                             ByRef slPatternData As SortedList)
        Dim oBlob As CBlob = tPattern.oBlob
        Dim asData() As String = {"S", "R"}
        Dim sCode As String = asData(oBlob.nDataSelection) & "R"
        Dim nWindow As Integer = ParameterValue(enuPARMS.enuConfirmBars)

        If tPattern.nFormRec < nEndRec Then
            tPattern.tKey.nEndRec = nEndRec - 1
            tPattern.nDirection = 0
            tPattern.tKey.nType = 3
        End If
        tPattern.nFormRec = nEndRec
        tPattern.tKey.nEndRec = nEndRec + (nWindow - 1)       'check last bar in window
        If tPattern.tKey.nEndRec >= oTLData.ArrClose.Length Then Exit Sub

        tPattern.nDirection = -oBlob.nDataSign

        ' With more than one confirmation bar, the close at the window's end must have moved away
        ' from the line compared with the signal bar: lower for a resistance reversal, higher for
        ' a support reversal. For example, 3 bars with signal bar 50 compares close 52 with close
        ' 50.
        If nWindow > 1 Then
            If sCode = "RR" Then
                If oTLData.ArrClose(tPattern.tKey.nEndRec) >= oTLData.ArrClose(tPattern.tKey.nEndRec - (nWindow - 1)) Then Exit Sub
            ElseIf sCode = "SR" Then
                If oTLData.ArrClose(tPattern.tKey.nEndRec) <= oTLData.ArrClose(tPattern.tKey.nEndRec - (nWindow - 1)) Then Exit Sub
            End If
        End If
        tPattern.tKey.nType = enuPatternType.eFormed
        DumpPattern(sCode, tPattern, oTLData, slPatternData)
    End Sub

    ''' <summary>
    ''' Reports a close through the line at nEndRec, in the line's own sign direction, with the same
    ''' window extension as DumpReversal.
    ''' </summary>
    Private Sub DumpBreak(ByVal nEndRec As Integer, ByRef tPattern As structPatterns, ByVal oTLData As CTrendline.structData,
                          ByRef slPatternData As SortedList)
        Dim oBlob As CBlob = tPattern.oBlob
        Dim asData() As String = {"S", "R"}
        Dim sCode As String = asData(oBlob.nDataSelection) & "B"
        Dim nWindow As Integer = ParameterValue(enuPARMS.enuConfirmBars)

        If tPattern.nFormRec < nEndRec Then
            tPattern.tKey.nEndRec = nEndRec - 1
            tPattern.nDirection = 0
            tPattern.tKey.nType = 3
        End If
        tPattern.nFormRec = nEndRec
        tPattern.tKey.nEndRec = nEndRec + (nWindow - 1)       'check last bar in window
        If tPattern.tKey.nEndRec >= oTLData.ArrClose.Length Then Exit Sub
        tPattern.nDirection = oBlob.nDataSign
        ' Confirmation mirrors DumpReversal in the break direction: a support break needs a lower
        ' close at the window's end, a resistance break a higher one. The first test keeps the
        ' compared index from going below zero.
        If nWindow > 1 Then
            If tPattern.tKey.nEndRec < nWindow - 1 Then Exit Sub
            If sCode = "SB" Then
                If oTLData.ArrClose(tPattern.tKey.nEndRec) >= oTLData.ArrClose(tPattern.tKey.nEndRec - (nWindow - 1)) Then Exit Sub
            ElseIf sCode = "RB" Then
                If oTLData.ArrClose(tPattern.tKey.nEndRec) <= oTLData.ArrClose(tPattern.tKey.nEndRec - (nWindow - 1)) Then Exit Sub
            End If
        End If

        tPattern.tKey.nType = enuPatternType.eFormed
        DumpPattern(sCode, tPattern, oTLData, slPatternData)
    End Sub

    ''' <summary>
    ''' Stores a pattern only when its key is new, so a pattern rebuilt from prior results or found
    ''' again is not reported twice. The time code is the pivot count capped at "5+", so 7 pivots on
    ''' a support break gives "SB5+".
    ''' </summary>
    Private Sub DumpPattern(ByVal sPatternCode As String, ByRef tPattern As structPatterns, ByVal oTLData As CTrendline.structData,
                            ByRef slPatternData As SortedList)
        Dim oBlob As CBlob = tPattern.oBlob
        Dim nM(enuMEAS.enuNumMeasurements - 1) As Single

        If Not slPatternData.Contains(tPattern.tKey) Then
            tPattern.sSlopeCode = modCommonPattern.LengthDescriptor(tPattern.tKey.nEndRec - tPattern.tKey.nStartRec)
            tPattern.sTimeCode = IIf(oBlob.nNumPivots >= 5, "5+", oBlob.nNumPivots)
            tPattern.sPatternCode = sPatternCode
            tPattern.nTerm = oTLData.nPivotTerm
            tPattern.sPatternKey = MakePatternKey(tPattern.nTerm, tPattern.sPatternCode, tPattern.sSlopeCode, tPattern.sTimeCode)
            tPattern.sDescription = PatternDescription(tPattern.sPatternKey)
            tPattern.sPatternName = msName

            ' Reversals get break type -1 and breaks 1, and the find-reversals setting can drop
            ' either kind here; FORMING codes match neither branch and keep type 0.
            If sPatternCode = "SR" OrElse sPatternCode = "RR" Then
                nM(enuMEAS.Break_Type) = -1
                If mnFindReversals = CTrendline.enuExtendStop.StopAtBreak Then Exit Sub
            ElseIf sPatternCode = "SB" OrElse sPatternCode = "RB" Then
                nM(enuMEAS.Break_Type) = 1
                If mnFindReversals = CTrendline.enuExtendStop.StopAtBounce Then Exit Sub
            End If

            nM(enuMEAS.Num_Pivots) = oBlob.nNumPivots
            nM(enuMEAS.Pivot_Term) = oTLData.nPivotTerm
            nM(enuMEAS.Length) = tPattern.tKey.nEndRec - tPattern.tKey.nStartRec
            tPattern.afMeasurments = nM

            ' This encoded snapshot is what DecodeBlob restores when plotting or resuming from
            ' these results.
            tPattern.anBlobData = oBlob.EncodeBlob(tPattern.tKey.nStartRec, tPattern.tKey.nEndRec)
            AddNewPattern(tPattern, slPatternData, oTLData.oDP, nPatternsToReturn)
        End If
    End Sub

    ''' <summary>
    ''' Decodes each prior result into a pattern and its blob. Forming ones go back into the
    ''' open-line list so the scan can continue them, and the rest into the pattern list, where they
    ''' block duplicates. Results whose blob decodes to Nothing are skipped, and True comes back if
    ''' any rebuild or decode reported an error.
    ''' </summary>
    Private Function RebuildPatterns(atResults() As TypePatternResult, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList,
                                     oData As CTrendline.structData) As Boolean
        Dim n As Integer
        Dim sp As structPatterns
        Dim bErr As Boolean

        If atResults Is Nothing Then Return False

        mfATRMultiplier = mafParamValue(enuPARMS.enuParmATRMultiplier)
        For n = 0 To atResults.Length - 1
            ' The first rebuild fills nFormRec, which DecodeBlob range-checks against the data.
            bErr = bErr Or sp.RebuildPattern(atResults(n), oData.oDP)
            sp.oBlob = CBlob.DecodeBlob(atResults(n).anBlobData, sp.nFormRec, mfATRMultiplier, oData.oDP)
            If sp.oBlob IsNot Nothing Then
                bErr = bErr Or CType(sp.oBlob, CBlob).bHasError
                sp.RebuildPattern(atResults(n), oData.oDP)
                If sp.tKey.nType = enuPatternType.eForming Then
                    If Not slFormingData.Contains(sp.tKey) Then slFormingData.Add(sp.tKey, sp)
                Else
                    If Not slPatternData.Contains(sp.tKey) Then slPatternData.Add(sp.tKey, sp)
                End If
            End If
        Next
        Return bErr
    End Function


End Class
