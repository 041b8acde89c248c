' Computes upper and lower trendlines over a price series and exposes them through the calculation
' base's array interface. Calculate fetches peak and valley bar indices from the data provider's
' peaks-and-valleys calculation for the same term, then runs CDCalcTrendLine twice: over highs
' with peaks as pivots, and over lows with valleys, with the sign nType mirroring the comparisons.
' Each pass walks the bars in order and fits lines to a hull built by QuickHull, AddPoint and
' ShiftHull. It records when a line is replaced, broken or stopped, and maps bars to the line
' current there. TrendLineDataByRecord joins the resulting per-bar index arrays to the line
' arrays.
Option Strict On
Option Explicit On

Imports CallaRo
Imports PelviLix.modUtility

''' <summary>
''' The two GUIDs fix the COM class and interface identities, so changing them breaks clients
''' registered against the existing ones.
''' </summary>
<ComClass("B4D3E451-EB2E-4D33-A3AC-67C6FD00823B", "42C67992-5C15-4A27-A009-22E53D4C0563")>
Public NotInheritable Class CCalc_DPTrendLines
    Inherits CCalculationsBase
    Implements IDisposable

    ''' <summary>
    ''' Bar count from the last Calculate. It also serves as the "not reached" value in a line's
    ''' nBroken and nStop, so it must be set before either pass runs.
    ''' </summary>
    Private mlNumRec As Integer

    Private mnTerm As enuTerm
    ''' <summary>
    ''' For each bar, the index into matTrendLineUpper of the line that applies there. Index 0 is
    ''' the placeholder line added first in each pass.
    ''' </summary>
    Private manIndexPeak() As Integer
    ''' <summary>
    ''' Same as manIndexPeak, but indexes matTrendLineLower from the valley pass.
    ''' </summary>
    Private manIndexValley() As Integer

    ''' <summary>
    ''' One count shared by both line arrays. Calculate leaves it at the lower pass's count, because
    ''' that pass runs last.
    ''' </summary>
    Private mnNumTrendlines As Integer
    ''' <summary>
    ''' After Calculate this holds the whole line stack, so its length can exceed the number of
    ''' lines actually stored.
    ''' </summary>
    Private matTrendLineUpper() As tTrendLine
    Private matTrendLineLower() As tTrendLine

    Private Const TLACHUNKSIZE = 32
    Private Const HULL_INCREMENT = 32

#Region "IClone"

    ''' <summary>
    ''' Only the base constructor runs, so the four arrays stay Nothing. Reading data before
    ''' Calculate or a setter fills them raises NullReferenceException.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

    Public Overrides ReadOnly Property Name As String
        Get
            Return "TrendLines"
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID As String
        Get
            ' tNone and any other value fall to Case Else, which gives the bare name "TrendLines".
            Select Case mnTerm
                Case enuTerm.tShort
                    Return Name & " Short Term"
                Case enuTerm.tMedium
                    Return Name & " Medium Term"
                Case enuTerm.tLong
                    Return Name & " Long Term"
                Case Else
                    Return Name
            End Select

        End Get
    End Property

    Public Overrides Property Term() As enuTerm
        Get
            Return mnTerm
        End Get
        Set(ByVal Value As enuTerm)
            mnTerm = Value
        End Set
    End Property

    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Err.Raise(E_NOTIMPL)
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Single)
            ' Setting zero is accepted silently; any other value raises, since there are no
            ' parameters.
            If Value = 0 Then Exit Property
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Err.Raise(E_NOTIMPL)
        End Get
    End Property

#Region "IArray"

    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Return 4
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            ' Indexes 0 and 1 are the per-bar line-index arrays; 2 and 3 are the line arrays
            ' themselves.
            Select Case nArrayIndex
                Case 0
                    Return "Upper trendline index"
                Case 1
                    Return "Lower trendline index"
                Case 2
                    Return "Upper trendline data"
                Case 3
                    Return "Lower trendline data"
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
    End Property

    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As CCalculationsBase.enumCalculationArrayType
        Select Case nArrayIndex
            Case 0
                Return CCalculationsBase.enumCalculationArrayType.tInt
            Case 1
                Return CCalculationsBase.enumCalculationArrayType.tInt
            Case 2
                Return CCalculationsBase.enumCalculationArrayType.tTrendLine
            Case 3
                Return CCalculationsBase.enumCalculationArrayType.tTrendLine
            Case Else
                Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
        End Select
    End Function

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            ' Returns the bar count for every index, including the two line arrays, whose real
            ' length is the line count.
            Return mlNumRec
        End Get
    End Property

#Region "IArray - IArrayInteger"

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        ' Index 0 is the peak pass (upper lines) and 1 is the valley pass (lower lines). Other
        ' indexes raise.
        Select Case nArrayIndex
            Case 0
                Return CopyArray(manIndexPeak)
            Case 1
                Return CopyArray(manIndexValley)
            Case Else
                Err.Raise(E_NOTIMPL)
        End Select
    End Function

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Select Case nArrayIndex
            Case 0
                manIndexPeak = CopyArray(anData)
            Case 1
                manIndexValley = CopyArray(anData)
            Case Else
                Err.Raise(E_NOTIMPL)
        End Select
    End Sub

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            ' Direct element access with no bounds check beyond the array's own, so lRec must lie
            ' within 0 to mlNumRec - 1.
            Select Case nArrayIndex
                Case 0
                    Return manIndexPeak(lRec)
                Case 1
                    Return manIndexValley(lRec)
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
        Set(ByVal Value As Integer)
            Select Case nArrayIndex
                Case 0
                    manIndexPeak(lRec) = Value
                Case 1
                    manIndexValley(lRec) = Value
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Set
    End Property

#End Region

#Region "IArray - IArrayTrendLine"

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal nRec As Integer) As tTrendLine
        Get
            ' Two-step lookup from bar to line index to line. For example, if manIndexPeak(120) =
            ' 3, the result is matTrendLineUpper(3). An index of 0 returns the placeholder line,
            ' whose nValid is -1.
            Dim nIdx As Integer
            If bUpper Then
                nIdx = manIndexPeak(nRec)
                Return matTrendLineUpper(nIdx)
            Else
                nIdx = manIndexValley(nRec)
                Return matTrendLineLower(nIdx)
            End If
        End Get
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        If bUpper Then
            Return matTrendLineUpper(lTrendLineRec)
        Else
            Return matTrendLineLower(lTrendLineRec)
        End If
    End Function

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal nTrendLineRec As Integer, ByRef nData As tTrendLine)
        ' Writing past the count grows both arrays together to exactly count = index + 1. For
        ' example, with a count of 5, setting index 7 gives a count of 8, leaves slots 5 and 6 at
        ' default values, and drops any spare slots beyond the count. CShort raises
        ' OverflowException when index + 1 exceeds 32767.
        If nTrendLineRec >= mnNumTrendlines Then
            mnNumTrendlines = CShort(nTrendLineRec + 1)
            ReDim Preserve matTrendLineUpper(mnNumTrendlines - 1),
                           matTrendLineLower(mnNumTrendlines - 1)
        End If
        If bUpper Then
            matTrendLineUpper(nTrendLineRec) = nData
        Else
            matTrendLineLower(nTrendLineRec) = nData
        End If
    End Sub

#End Region

#Region "IArray - ISingle"

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Single)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

#End Region

#End Region

#Region "ICalculation"

    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal lStartRec As Integer)
        ' afParams carries the single term-dependent value passed to the peaks-and-valleys lookup.
        Dim afParams(0) As Single
        Dim anPP() As Integer
        Dim anpV() As Integer
        Select Case mnTerm
            Case enuTerm.tLong
                afParams(0) = 16
            Case enuTerm.tMedium
                afParams(0) = 7
            Case enuTerm.tShort
                afParams(0) = 3
            Case enuTerm.tNone
                afParams(0) = 0
        End Select

        ' The peaks-and-valleys calculation comes from the data provider, keyed by type, term and
        ' afParams.
        Dim oCalc As CCalculationsBase = oDP.GetDPCalculation(enuDPCalculationType.tDPPeaksAndValleys, mnTerm, afParams)
        ' If it covers fewer records than the data, it is recalculated from record 0 first.
        ' lStartRec is not used; both passes always cover every bar.
        If oCalc.ArrayNumRec(0) < oDP.NumRec Then oCalc.Calculate(oDP, 0)
        anPP = oCalc.ArrayIntegerData(0)
        anpV = oCalc.ArrayIntegerData(1)
        ' If either index array is missing, Calculate exits, leaving earlier results and mlNumRec
        ' as they were.
        If anPP Is Nothing OrElse anpV Is Nothing Then Exit Sub
        If anPP.Length < oDP.NumRec Then
        End If
        ' Set before the passes, because they compare nBroken and nStop against mlNumRec.
        mlNumRec = oDP.NumRec

        ' The upper pass (nType 1) runs before the lower pass (-1). The Boolean result of each
        ' pass is not examined.
        CDCalcTrendLine(oDP, anPP, anpV, 1)
        CDCalcTrendLine(oDP, anPP, anpV, -1)
        oCalc = Nothing
    End Sub

    ''' <summary>
    ''' Computes one side's lines. Each bar that carries a new pivot may produce a line fitted along
    ''' the hull from the line start to the most extreme bar since the pivot. Later bars either
    ''' replace that line, mark where price crosses it (nBroken), or mark the next opposite pivot
    ''' after the break (nStop). Results go to the peak/upper fields when nType &gt; 0 and to the
    ''' valley/lower fields otherwise.
    ''' </summary>
    Private Function CDCalcTrendLine(ByVal oDP As COTDPBase, ByRef anPP() As Integer, ByRef anpV() As Integer, ByVal nType As Integer) As Boolean
        Dim tTLA As New tTEMPLINEARRAY(32)
        Dim tPrevTrendLine As tTrendLine
        Dim tHullLine As New tHULL(20)
        Dim nPrvTDir As Integer
        Dim anTBOs() As Long
        Dim anIndexPeak() As Integer
        Dim anPivot() As Integer
        Dim anHIP() As Integer
        Dim nStartOfLastValidLine As Integer
        Dim nCurrentStart As Integer
        Dim nStartOfCurrentLine As Integer
        Dim nCurrentBrokenBar As Integer
        Dim nNewStart As Integer
        Dim nLineEnd As Integer
        Dim fBreakIntercept As Single
        Dim fBreakSlope As Single
        Dim bNewBrk As Boolean
        Dim bNewLine As Boolean
        Dim bNewStrt As Boolean
        Dim nCurrentEnd As Integer
        Dim fBrkValue As Single
        Dim lS As Integer
        Dim nBrokenFrom As Integer
        Dim lSS As Integer
        Dim lE As Integer
        Dim lP1 As Integer
        Dim lP2 As Integer
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim fTLValue As Single
        Dim bIsOK As Boolean
        Dim nNumDPRecs As Integer

        ' With zero records, ReDim to -1 gives empty arrays, the bar loop never runs, and only the
        ' placeholder line is stored.
        nNumDPRecs = oDP.NumRec
        ReDim afHigh(nNumDPRecs - 1)
        ReDim afLow(nNumDPRecs - 1)
        ReDim anTBOs(nNumDPRecs - 1)
        ReDim anIndexPeak(nNumDPRecs - 1)

        If nType > 0 Then
            ' Check the previous peak to the latest valley
            anPivot = anPP
            ' anHIP holds the opposite-side pivots. For the upper pass these are valley bars, used
            ' to find where a line stops.
            anHIP = anpV

            Array.Copy(oDP.ArrHigh, afHigh, nNumDPRecs)
            Array.Copy(oDP.ArrLow, afLow, nNumDPRecs)
        Else
            ' Check the previous valley to the latest peak
            anPivot = anpV
            anHIP = anPP

            ' The lower pass swaps highs and lows, so the same code, with signs flipped by nType,
            ' works on mirrored data.
            Array.Copy(oDP.ArrLow, afHigh, nNumDPRecs)
            Array.Copy(oDP.ArrHigh, afLow, nNumDPRecs)
        End If

        ' TBO values serve as the x coordinate for every slope and intercept below, instead of the
        ' bar index.
        Array.Copy(oDP.ArrTBO, anTBOs, nNumDPRecs)

        nCurrentStart = -1
        nCurrentBrokenBar = 0

        tPrevTrendLine.fSlope = 0
        tPrevTrendLine.fIntercept = 0
        tPrevTrendLine.nStart = 0
        tPrevTrendLine.nBroken = 0
        tPrevTrendLine.nStop = 0
        tPrevTrendLine.nStopValid = 0
        ' Placeholder line at stack index 0. nValid -1 marks it as no real line, and nBroken 0
        ' keeps it from being tested for breaks.
        tPrevTrendLine.nValid = -1

        addLineTLA(tTLA, tPrevTrendLine)

        For lS = 0 To nNumDPRecs - 1
            bNewLine = False
            ' A pivot index of 0 is skipped, and nStartOfLastValidLine = 0 means no pivot has been
            ' seen yet, so a pivot at bar 0 can never start a line.
            If anPivot(lS) > 0 AndAlso anPivot(lS) <> nStartOfLastValidLine Then

                If (nStartOfLastValidLine = 0) Then

                    ' First valid peak or valley in data
                    nStartOfLastValidLine = anPivot(lS)
                    nCurrentStart = anPivot(lS)
                    nStartOfCurrentLine = anPivot(lS)
                    bNewStrt = True

                Else
                    ' Last valid peak or valley in data is nonzero
                    If ((afHigh(anPivot(lS)) - afHigh(nCurrentStart)) * nType <= 0) Then
                        ' this peak or valley is lower
                        ' in magnitude than the previous peak or valley

                        nStartOfLastValidLine = anPivot(lS)
                        nCurrentStart = anPivot(lS)
                        bNewLine = True

                    ElseIf (nStartOfCurrentLine = nCurrentStart) Then

                        ' The previous peak or valley was lower in magnitude
                        ' than the previous peak or valley, now move to the current
                        ' peak or valley
                        nStartOfLastValidLine = anPivot(lS)
                        nCurrentStart = anPivot(lS)
                        nStartOfCurrentLine = anPivot(lS)
                        bNewStrt = True

                    Else
                        ' The current peak or valley is higher in magnitude
                        ' than the previous peak or valley,
                        ' move line with current start point

                        nStartOfLastValidLine = anPivot(lS)
                        nCurrentStart = anPivot(lS)
                        nStartOfCurrentLine = anPivot(lS)
                        bNewStrt = True
                    End If
                End If

                ' After the block above, the first two tests hold, so this runs when the new pivot
                ' moved nCurrentStart while nStartOfCurrentLine stayed at an older pivot, or when
                ' bNewBrk is set.
                If (nStartOfLastValidLine = anPivot(lS) AndAlso
                    nStartOfLastValidLine = nCurrentStart AndAlso
                    nStartOfCurrentLine <> nStartOfLastValidLine) OrElse bNewBrk Then

                    ' Peak to Peak or Valley to Valley
                    bNewBrk = False
                    nCurrentEnd = Math.Max(0, anPivot(lS))
                    nBrokenFrom = 0
                    ' If the past was not broken then find the first broken point
                    ' and if no point is broken then start is where data is original
                    If (bNewStrt = False) Then
                        nBrokenFrom = anHIP(lS)
                        Do While nBrokenFrom <= lS
                            If ((afLow(nBrokenFrom) - afLow(anHIP(lS))) * nType >= 0) Then
                                nBrokenFrom += 1
                            Else
                                Exit Do
                            End If
                        Loop

                    End If
                    If (nBrokenFrom <= lS AndAlso
                        nStartOfCurrentLine < Math.Max(0, anPivot(lS))) Then
                        ' Finds the most extreme bar from the pivot to lS, and the "<=" makes ties
                        ' move to the later bar. For example, highs of 50, 47, 48, 47 at bars 30
                        ' to 33 give bar 33.
                        nCurrentBrokenBar = nCurrentEnd
                        fBrkValue = afHigh(nCurrentBrokenBar)
                        nBrokenFrom = nCurrentEnd + 1
                        While (nBrokenFrom <= lS)
                            If ((afHigh(nBrokenFrom) - fBrkValue) * nType <= 0) Then
                                nCurrentBrokenBar = nBrokenFrom
                                fBrkValue = afHigh(nBrokenFrom)
                            End If
                            nBrokenFrom += 1
                        End While
                        If nCurrentBrokenBar > nStartOfCurrentLine Then
                            tHullLine.Destroy()
                            ' Passing -nType makes QuickHull keep points above the chord in the
                            ' upper pass, which gives the upper hull of the highs from the line
                            ' start to the extreme bar.
                            tHullLine = QuickHull(nStartOfCurrentLine, nCurrentBrokenBar, -nType, anTBOs, afHigh, bIsOK)
                            If tHullLine.nSize > 0 AndAlso bIsOK Then
                                ' nSP - 1 holds the goal, so the search starts one vertex before
                                ' it. It walks back until a vertex lies before the pivot. For
                                ' example, stack [10, 31, 33] with pivot 30 gives the segment from
                                ' bar 10 to bar 31.
                                lSS = tHullLine.nSP - 2
                                '-> ignore start of trendline which are high of the day
                                While (lSS >= 0 AndAlso tHullLine.anStack(lSS) >= anPivot(lS))
                                    lSS -= 1
                                End While
                                If (lSS >= 0) Then
                                    nNewStart = tHullLine.anStack(lSS)
                                    lP1 = tHullLine.anStack(lSS)
                                    nLineEnd = tHullLine.anStack(lSS + 1)
                                    lP2 = tHullLine.anStack(lSS + 1)
                                    ' For example, highs of 52 at TBO 100 and 49 at TBO 106 give a
                                    ' slope of -0.5 and an intercept of 102, so the line passes
                                    ' through 52 at x = 100.
                                    fBreakSlope = (afHigh(lP1) - afHigh(lP2)) / (anTBOs(lP1) - anTBOs(lP2))
                                    fBreakIntercept = afHigh(lP1) - fBreakSlope * (anTBOs(lP1))
                                    ' bNewStrt clears only once a sloped line exists. From then
                                    ' on, new pivots run the broken-from scan above.
                                    If (bNewStrt = True AndAlso
                                        fBreakSlope <> 0) Then
                                        bNewStrt = False
                                    End If
                                End If

                            Else
                                ' If the hull fails, the pass returns False without storing
                                ' anything, so this side's fields keep their earlier contents.
                                tHullLine.Destroy()
                                ReDim anIndexPeak(-1)
                                Return False
                            End If
                        Else
                            ' If the extreme bar is not after the start, the bar loop ends. The
                            ' lines collected so far are still stored after the loop.
                            Exit For
                        End If
                    End If
                End If
            End If ' ends the "New Trendline" logic segment

            ' This section checks whether or not a trendline has been broken.

            If ((fBreakSlope <> 0) AndAlso
                (((floatAbs(fBreakSlope - tPrevTrendLine.fSlope) > 0.0001) OrElse
                (floatAbs(fBreakIntercept - tPrevTrendLine.fIntercept) > 0.001)) OrElse
                (nNewStart <> tPrevTrendLine.nStart))) Then

                ' Finds the first bar after the line's end whose value passes the line by more
                ' than 1e-5. If none does, the For loop leaves lE = lS + 1.
                For lE = nLineEnd + 1 To lS
                    fTLValue = CSng(fBreakSlope * anTBOs(lE) + fBreakIntercept)
                    If ((fTLValue - afHigh(lE)) * nType < -0.00001) Then
                        Exit For
                    End If
                Next lE
                ' The line is recorded when it follows a lower pivot, when the previous line is
                ' already broken, or when the new line holds through lS. It is skipped only when
                ' none of these hold.
                If (Not (Not bNewLine AndAlso
                         tPrevTrendLine.nBroken = mlNumRec)) OrElse
                    (lE > lS) Then
                    tPrevTrendLine.nValid = lS
                    ' For example, with mlNumRec = 500 and no crossing, nBroken is 500, meaning
                    ' unbroken.
                    tPrevTrendLine.nBroken = CInt(TIIf((lE <= lS), lE, mlNumRec))
                    ' The stop is the opposite pivot only if that pivot comes after the break.
                    ' Otherwise nStop is mlNumRec, with nStopValid -1.
                    tPrevTrendLine.nStop = TIIf((anHIP(lS) > tPrevTrendLine.nBroken), anHIP(lS), mlNumRec)
                    tPrevTrendLine.nStopValid = TIIf(tPrevTrendLine.nStop = mlNumRec, -1, lS)
                    tPrevTrendLine.fSlope = fBreakSlope
                    tPrevTrendLine.fIntercept = fBreakIntercept
                    tPrevTrendLine.nStart = nNewStart
                    If Not addLineTLA(tTLA, tPrevTrendLine) Then
                        MsgBox(TL("AddLineTLA failed"), vbCritical, TL("Error in DataLoad"))
                    End If
                    ' Index of the newest stacked line, used below to map bars to it.
                    nPrvTDir = tTLA.nIdx - 1
                ElseIf ((tPrevTrendLine.nStop = mlNumRec) AndAlso
                       (anHIP(lS) > tPrevTrendLine.nBroken)) Then
                    ' The working copy and the stacked top entry are updated together so that
                    ' later comparisons see the same stop.
                    tPrevTrendLine.nStop = anHIP(lS)
                    tPrevTrendLine.nStopValid = lS
                    tTLA.atStack(tTLA.nIdx - 1).nStop = tPrevTrendLine.nStop
                    tTLA.atStack(tTLA.nIdx - 1).nStopValid = tPrevTrendLine.nStopValid
                End If


            Else
                ' With no new line, an unbroken current line is tested at lS alone. Any crossing,
                ' with no tolerance here, marks it broken at this bar.
                If tPrevTrendLine.nBroken = mlNumRec Then
                    fTLValue = CSng(fBreakSlope * anTBOs(lS) + fBreakIntercept)
                    If ((fTLValue - afHigh(lS)) * nType < 0) Then
                        tTLA.atStack(tTLA.nIdx - 1).nBroken = lS
                        tPrevTrendLine.nBroken = lS
                    ElseIf ((tPrevTrendLine.nStop = mlNumRec) AndAlso
                        (anHIP(lS) > tPrevTrendLine.nBroken)) Then

                        tPrevTrendLine.nStop = anHIP(lS)
                        tPrevTrendLine.nStopValid = lS
                        tTLA.atStack(tTLA.nIdx - 1).nStop = tPrevTrendLine.nStop
                        tTLA.atStack(tTLA.nIdx - 1).nStopValid = tPrevTrendLine.nStopValid

                    End If
                End If
                ' nPrvTDir starts at 0, so bars before the first real line map to the placeholder.
                ' Bars handled by the branch above leave anIndexPeak(lS) at 0.
                If nPrvTDir >= 0 Then
                    anIndexPeak(lS) = nPrvTDir
                Else
                    If (lS > 0) AndAlso (anIndexPeak(lS - 1) > 0) Then
                        anIndexPeak(lS) = anIndexPeak(lS - 1)
                    Else
                        anIndexPeak(lS) = 0
                    End If
                End If
            End If
        Next lS
        If nType > 0 Then
            manIndexPeak = anIndexPeak
            matTrendLineUpper = tTLA.atStack
        Else
            manIndexValley = anIndexPeak
            matTrendLineLower = tTLA.atStack
        End If
        ' Each pass overwrites the count, so after Calculate it reflects the lower pass.
        mnNumTrendlines = tTLA.nIdx
        tHullLine.Destroy()
        tTLA.Destroy()
        Return True
    End Function

    ''' <summary>
    ''' Grows the stack by 32 entries when nIdx reaches the last slot, then stores the line at nIdx,
    ''' the next free slot, and moves nIdx on, so the newest line is atStack(nIdx - 1) as the caller
    ''' reads it. Always returns True.
    ''' </summary>
    Private Function addLineTLA(ByRef tTLA As tTEMPLINEARRAY, ByRef tAsstLine As tTrendLine) As Boolean
        ' For example, nMax 32 and nIdx 31 resize the stack to 64 slots and set nMax to 64.
        If tTLA.nIdx >= tTLA.nMax - 1 Then
            ReDim Preserve tTLA.atStack(tTLA.nMax + 31)
            tTLA.nMax += 32
        End If
        tTLA.atStack(tTLA.nIdx) = tAsstLine
        tTLA.nIdx += 1

        Return True

    End Function

    ''' <summary>
    ''' A hull with nAllocation = 1 accepts no points. nSP is the next free slot, so the points are
    ''' anStack(0) to anStack(nSP - 1), as ShiftHull and the caller read them. When the top reaches
    ''' the last slot, the stack grows by 32; for example, nSize 32 with nSP 31 becomes 64 slots.
    ''' </summary>
    Private Function AddPoint(ByVal nAddeddum As Integer, ByRef tHullLine As tHULL) As Boolean
        ' Routine to add a point to the existing hull.
        ' Memory is dynamically allocated in HULL_INCREMENT
        ' sized chunks, so we need to add if necessary.

        If tHullLine.nAllocation = 1 Then
            Return False
        End If

        If tHullLine.nSP >= tHullLine.nSize - 1 Then
            ReDim Preserve tHullLine.anStack(tHullLine.nSize + 31)
            tHullLine.nSize += 32
        End If
        tHullLine.anStack(tHullLine.nSP) = nAddeddum
        tHullLine.nSP += 1
        Return True
    End Function

    ''' <summary>
    ''' Sign of the 2D cross product of two vectors. For example, (1, 0) then (1, 1) gives 1*1 - 0*1
    ''' = 1, a left turn.
    ''' </summary>
    Private Function CCW1(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Integer
        Dim fCrossProduct As Single
        fCrossProduct = (fX1 * fY2 - fY1 * fX2)
        ' if fCrossProduct > 0, (x2,y2) is to the left of (x1,y1)
        ' if fCrossProduct = 0, (x2,y2) is parallel to (x1,y1)
        ' if fCrossProduct < 0, (x2,y2) is to the right of (x1,y1)

        If fCrossProduct > 0 Then
            Return 1
        ElseIf fCrossProduct < 0 Then
            Return -1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Removes middle points until the last three turn strictly in the nType direction. For
    ''' example, with nType -1, the points (0,0), (1,0), (2,5) give a cross product of 5, so CCW1
    ''' returns 1 and (1,0) is removed. The points (0,0), (1,2), (2,0) give -4 and are kept.
    ''' </summary>
    Private Function ShiftHull(ByVal nType As Integer, ByRef tHullLine As tHULL, ByVal anX() As Long, ByVal afY() As Single) As Boolean

        If tHullLine.nSize <= 0 Then
            Return False
        End If

        Dim lPointer As Integer
        Dim nStack() As Integer

        lPointer = tHullLine.nSP
        ' Arrays are reference types, so writes through nStack change tHullLine.anStack directly.
        ' Only nSP needs writing back.
        nStack = tHullLine.anStack

        If nType > 0 Then
            nType = 1
        ElseIf nType < 0 Then
            nType = -1
        End If

        ' At this point, the last three points added to the stack are not
        ' colinear or backwards according to the current change.

        If (lPointer < 3) Then
            Return True
        End If

        Dim lP As Integer
        Dim lPoint As Integer
        Dim lPM1 As Integer

        lP = nStack(lPointer - 3)
        lPoint = nStack(lPointer - 2)
        lPM1 = nStack(lPointer - 1)

        While (lPointer >= 3)
            If (nType * CCW1(anX(lPoint) - anX(lP), afY(lPoint) - afY(lP), anX(lPM1) - anX(lPoint), afY(lPM1) - afY(lPoint)) > 0) Then
                Exit While
            Else
                ' The top point moves into the removed middle slot, and the old top slot is marked
                ' -1.
                nStack(lPointer - 2) = lPM1
                nStack(lPointer - 1) = -1
                lPointer -= 1
                ' The window slides back one point only while at least three points remain.
                ' Otherwise the loop condition ends it.
                If (lPointer > 2) Then
                    lPoint = lP
                    lP = nStack(lPointer - 3)
                End If
            End If
        End While
        tHullLine.nSP = lPointer
        Return True
    End Function

    ''' <summary>
    ''' Builds a one-sided hull of (anx, afy) from nStart to nGoal. Points on the kept side of the
    ''' moving chord toward the goal are skipped. A point on the other side is pushed, the chord is
    ''' rebuilt from it to the goal, and ShiftHull pops points that would break convexity.
    ''' </summary>
    Private Function QuickHull(ByVal nStart As Integer, ByVal nGoal As Integer, ByVal nType As Integer, ByVal anx() As Long, ByVal afy() As Single, ByRef bOK As Boolean) As tHULL
        Dim tHullLine As New tHULL
        Dim lIndex As Integer
        Dim fSlope As Single
        Dim fIntercept As Single
        Dim fAssistIntercept As Single

        'anX is the index of TBO's
        'afY is the list of Highs or Lows that we are using
        '  if nType is > 0 then we are looking for peaks and if
        '   nType is < 0 then we are looking for valleys

        fSlope = 0
        fIntercept = 0
        ' Equal x values at both ends would make the slope a division by zero, so the hull fails
        ' instead.
        If (anx(nGoal) = anx(nStart)) Then GoTo Epic_Fail

        fSlope = CSng((afy(nGoal) - afy(nStart)) / (anx(nGoal) - anx(nStart)))
        fIntercept = afy(nStart) - fSlope * anx(nStart)

        AddPoint(nStart, tHullLine)
        lIndex = nStart + 1
        While (lIndex < nGoal)
            ' For example, with nType -1, start (0,10) and goal (4,6): (1,8) gives -1 and is
            ' skipped. (2,9) gives 1 and is pushed, with a new chord of slope -1.5. (3,7) is
            ' skipped. The hull becomes [0, 2, 4].
            fAssistIntercept = afy(lIndex) - fSlope * anx(lIndex) - fIntercept
            If ((fAssistIntercept * nType) >= 0) Then
                lIndex = lIndex + 1
            Else
                If AddPoint(lIndex, tHullLine) = False Then
                    GoTo Epic_Fail
                End If
                If (anx(nGoal) = anx(lIndex)) Then GoTo Epic_Fail
                fSlope = CSng((afy(nGoal) - afy(lIndex)) / (anx(nGoal) - anx(lIndex)))
                fIntercept = afy(lIndex) - fSlope * anx(lIndex)

                ShiftHull(nType, tHullLine, anx, afy)
                lIndex = lIndex + 1
            End If
        End While

        AddPoint(nGoal, tHullLine)

        ShiftHull(nType, tHullLine, anx, afy)

        bOK = True
        Return tHullLine

Epic_Fail:
        ' Either there was a memory allocation error in a subsidiary routine, or
        ' we failed to fill the "top" part of the stack, and the function
        ' never returned properly (we got to this block of code).

        tHullLine.Destroy()
        ' On failure bOK is False, and CDCalcTrendLine stops the pass.
        bOK = False
        Return tHullLine
    End Function

    Private Function floatAbs(ByVal x As Single) As Single
        ' TIIf picks -x or x, and the result is converted back to Single.
        Return CType(TIIf((x < 0), -x, x), Single)
    End Function

    Public Overrides Function Clone() As CCalculationsBase
        ' Only the term is carried over. The new instance holds no computed arrays until its own
        ' Calculate runs.
        Dim oNew As CCalculationsBase = New CCalc_DPTrendLines()
        oNew.Term = mnTerm
        Return oNew
    End Function

#End Region

#Region "INSPointAndFigure"

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Err.Raise(E_NOTIMPL)
    End Sub

#End Region

#Region "INSWildersPivot"

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Err.Raise(E_NOTIMPL)
    End Function

#End Region

#Region "INSDP"

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Return 3
        End Get
    End Property

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Err.Raise(E_NOTIMPL)
    End Function

#End Region

#Region "Strings, Booleans, Dates and Doubles"

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As String)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Double)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

#End Region

#Region "IDisposableObject"

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Only the array references are dropped. mlNumRec and mnNumTrendlines keep their values.
        manIndexPeak = Nothing
        manIndexValley = Nothing
        matTrendLineUpper = Nothing
        matTrendLineLower = Nothing
    End Sub

#End Region

End Class
