' Tracks swing pivots bar by bar and provides price-series helpers for an indicator class.
' indWTPivots and indPercentPivots are called once per bar. The caller keeps their state in ByRef
' arguments: the direction, the candidate extreme and its bar. Each confirmed pivot is pushed into
' fixed-length history arrays, newest at index 0. indGuppyCBL builds high and low countback series
' with CalculateCountback, then walks the bars from 21 onward, handing those series to
' CDevPivots.bCalculatePivots. Other members give a moving average of price times volume, a
' range-to-volatility ratio, reference closes aligned over the overlapping dates, and small array
' searches, true range and seasonal-period mapping.
Option Strict Off
Option Explicit On
Imports CallaRo
Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase

#Region "Indicators"


    ''' <summary>
    ''' Runs once per bar. While the direction is up, each new high replaces the candidate. A high
    ''' pivot is confirmed when afMeasure falls more than fPivotSense times afATR(nRec) below its
    ''' value at the candidate bar; down mode mirrors this. Example: sense 2 and ATR 1.5 give a
    ''' threshold of 3, so a candidate with measure 50 is confirmed once the measure drops below 47.
    ''' A direction of 0 changes nothing.
    ''' </summary>
    Public Overrides Function indWTPivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByVal fPivotSense As Single, ByRef bSignalOK As Boolean, ByRef afATR() As Single) As Boolean

        Dim nNumArrayValues, j As Integer
        Dim bRetVal As Boolean

        ' This length bounds the shifts for all four history arrays, so each must hold at least
        ' this many entries, and at least two for the final check.
        nNumArrayValues = afLowPivot.Length
        Dim fReversalValue As Single = fPivotSense * afATR(nRec)
        If (nPivotType > 0) Then
            If (fHigh > fNewPivot) Then ' This is a new high
                fNewPivot = fHigh
                nNewPivotBar = nRec
            Else
                ' The extreme is tracked with the high, but the reversal is tested on afMeasure at
                ' the current bar against afMeasure at the candidate bar.
                If (afMeasure(nRec) < afMeasure(nNewPivotBar) - fReversalValue) Then
                    ' We have broken the trend up: add a high pivot,
                    ' start looking for a pivot low now.
                    For j = nNumArrayValues - 1 To 1 Step -1
                        ' Shifting right drops the oldest entry and keeps index 0 as the most
                        ' recent pivot.
                        afHighPivot(j) = afHighPivot(j - 1)
                        anHighBar(j) = anHighBar(j - 1)
                    Next j
                    afHighPivot(0) = fNewPivot
                    anHighBar(0) = nNewPivotBar
                    nPivotType = -1
                    ' After a high pivot, the search for a low starts from this bar's low.
                    fNewPivot = fLow
                    nNewPivotBar = nRec
                    bSignalOK = True
                End If
            End If
        ElseIf (nPivotType < 0) Then
            If (fLow < fNewPivot) Then ' This is a new low
                fNewPivot = fLow
                nNewPivotBar = nRec
            Else
                If (afMeasure(nRec) > afMeasure(nNewPivotBar) + fReversalValue) Then
                    ' We have broken the trend down: add a low pivot,
                    ' start looking for a high pivot now.
                    For j = nNumArrayValues - 1 To 1 Step -1
                        afLowPivot(j) = afLowPivot(j - 1)
                        anLowBar(j) = anLowBar(j - 1)
                    Next j
                    afLowPivot(0) = fNewPivot
                    anLowBar(0) = nNewPivotBar
                    nPivotType = 1
                    fNewPivot = fHigh
                    nNewPivotBar = nRec
                    bSignalOK = True
                End If
            End If
        End If

        ' Check if we got the first set of pivots
        bRetVal = False
        ' The oldest two bar entries of each history differ only after enough pivots have been
        ' shifted through to fill the arrays, provided the arrays start with equal entries. And
        ' evaluates both sides.
        If ((anLowBar(nNumArrayValues - 1) <> anLowBar(nNumArrayValues - 2)) And (anHighBar(nNumArrayValues - 1) <> anHighBar(nNumArrayValues - 2))) Then
            bRetVal = True
        End If
        Return bRetVal

    End Function
    ''' <summary>
    ''' Same state machine as indWTPivots, but the reversal threshold is a percentage of the current
    ''' measure rather than a multiple of ATR.
    ''' </summary>
    Public Overrides Function indPercentPivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByVal fPivotSense As Single, ByRef bSignalOK As Boolean) As Boolean

        Dim nNumArrayValues, j As Integer
        Dim bRetVal As Boolean

        nNumArrayValues = afLowPivot.Length
        ' Example: a sense of 5 and a measure of 200 give a threshold of 10.
        Dim fReversalValue As Single = (fPivotSense / 100) * afMeasure(nRec)
        If (nPivotType > 0) Then
            If (fHigh > fNewPivot) Then ' This is a new high
                fNewPivot = fHigh
                nNewPivotBar = nRec
            Else
                If (afMeasure(nRec) < afMeasure(nNewPivotBar) - fReversalValue) Then
                    ' We have broken the trend up: add a high pivot,
                    ' start looking for a pivot low now.
                    For j = nNumArrayValues - 1 To 1 Step -1
                        afHighPivot(j) = afHighPivot(j - 1)
                        anHighBar(j) = anHighBar(j - 1)
                    Next j
                    afHighPivot(0) = fNewPivot
                    anHighBar(0) = nNewPivotBar
                    nPivotType = -1
                    fNewPivot = fLow
                    nNewPivotBar = nRec
                    bSignalOK = True
                End If
            End If
        ElseIf (nPivotType < 0) Then
            If (fLow < fNewPivot) Then ' This is a new low
                fNewPivot = fLow
                nNewPivotBar = nRec
            Else
                If (afMeasure(nRec) > afMeasure(nNewPivotBar) + fReversalValue) Then
                    ' We have broken the trend down: add a low pivot,
                    ' start looking for a high pivot now.
                    For j = nNumArrayValues - 1 To 1 Step -1
                        afLowPivot(j) = afLowPivot(j - 1)
                        anLowBar(j) = anLowBar(j - 1)
                    Next j
                    afLowPivot(0) = fNewPivot
                    anLowBar(0) = nNewPivotBar
                    nPivotType = 1
                    fNewPivot = fHigh
                    nNewPivotBar = nRec
                    bSignalOK = True
                End If
            End If
        End If

        ' Check if we got the first set of pivots
        bRetVal = False
        If ((anLowBar(nNumArrayValues - 1) <> anLowBar(nNumArrayValues - 2)) And (anHighBar(nNumArrayValues - 1) <> anHighBar(nNumArrayValues - 2))) Then
            bRetVal = True
        End If
        Return bRetVal

    End Function

    Public Overrides Function indCalculateMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afVolume() As Single, ByVal nPeriods As Integer, ByRef afValues() As Single) As Boolean

        ' Sized before the guard. With Double arithmetic, nPeriods 0 yields infinity rather than
        ' an exception, and the guard then rejects it.
        Dim afPriceVolume(lNumRec - 1) As Double
        Dim dDenominator As Double = 1.0# / nPeriods
        Dim dSum As Double = 0
        Dim lPriceVolume As Integer
        Dim afPrice As Single()
        Dim afVol As Single()

        ' At least nPeriods + 1 records are needed, and the period must be positive.
        If lNumRec < nPeriods + 1 OrElse nPeriods <= 0 Then
            indCalculateMoneyFlow = False
            Exit Function
        End If

        ' Localization for time
        afPrice = afData
        afVol = afVolume
        ' afValues is ByRef, so the caller's array is replaced by a fresh zeroed one.
        ReDim afValues(lNumRec - 1)

        ' Calculate price times volume
        For lPriceVolume = 0 To lNumRec - 1
            afPriceVolume(lPriceVolume) = afPrice(lPriceVolume) * afVol(lPriceVolume)
            ' The stored value is the sum before this bar is added, so the output at bar i
            ' averages the nPeriods products before i. Example with nPeriods 2 and products 10,
            ' 20, 30: the outputs are 0, 5 and 15.
            afValues(lPriceVolume) = dSum
            If (lPriceVolume < nPeriods) Then
                ' Until nPeriods bars have been seen, the sum only grows, so early outputs are
                ' partial averages.
                dSum += (afPriceVolume(lPriceVolume) * dDenominator)
            Else
                ' Calculate moving average
                dSum += (afPriceVolume(lPriceVolume) * dDenominator) - (afPriceVolume(lPriceVolume - nPeriods) * dDenominator)
            End If
        Next lPriceVolume
        indCalculateMoneyFlow = True

    End Function

    Public Overrides Function indGuppyCBL(ByVal nPeriods As Integer, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nNumRec As Integer, ByRef afIndicator() As Single, ByRef anPivotRec() As Integer, ByRef anPivotDir() As Integer) As Boolean


        ' Pivot stuff
        Dim lCountBackPeriods As Integer = 3
        Dim lCurrentPivotRec, j, lCurrentPivotDir, lCurrentPivotRecUsed As Integer
        Dim fNewPivot As Single
        ' An upper bound of lCountBackPeriods gives four slots per array.
        Dim lCurrentPivotHighRec(lCountBackPeriods), lCurrentPivotLowRec(lCountBackPeriods) As Integer
        Dim afHighPivots(nNumRec - 1), afLowPivots(nNumRec - 1) As Single
        Dim fCurrentPivot As Single
        Dim af3UpPivotValues(lCountBackPeriods), af3DownPivotValues(lCountBackPeriods) As Single
        Dim bHighProvPivot As Boolean

        ' Bars before this stay at zero in all three outputs, because ReDim zero-fills them.
        Dim lStartRec As Integer = 21
        Dim fCalcResult, fCurrentPivotValue, fLastPivotDir As Single

        ' We need sufficient records to calculate
        indGuppyCBL = False
        ' More than 21 records are required, otherwise the method returns False.
        If lStartRec >= nNumRec Then Exit Function
        If nPeriods < 0 Then Exit Function

        ' Initialize array lengths
        ReDim afIndicator(nNumRec - 1)
        ReDim anPivotRec(nNumRec - 1)
        ReDim anPivotDir(nNumRec - 1)
        Dim anMajorStop(nNumRec - 1) As Integer

        'Calculate countback
        If Not CalculateCountback(0, nNumRec, afHigh, nPeriods, True, afHighPivots) Then Exit Function
        If Not CalculateCountback(0, nNumRec, afLow, nPeriods, False, afLowPivots) Then Exit Function

        ' nPeriods - 1 is clamped to 0..3 so it indexes within the four-slot countback arrays.
        Dim nIndex As Integer = nPeriods - 1
        If nIndex > 3 Then nIndex = 3
        If nIndex < 0 Then nIndex = 0

        ' Initialize our pivots
        indInitializeWTPivots(afHigh, afLow, afClose, lCurrentPivotDir, fNewPivot, lCurrentPivotRecUsed, lCurrentPivotHighRec, af3UpPivotValues, lCurrentPivotLowRec, af3DownPivotValues, bHighProvPivot, lCountBackPeriods, lStartRec)

        ' Calculate the indicator values
        For lCurrentPivotRec = lStartRec To nNumRec - 1
            ' Calculate my current pivot value ...
            fCurrentPivotValue = fCurrentPivot
            ' The direction is saved before the call so that a flip on this bar can be detected.
            fLastPivotDir = lCurrentPivotDir
            ' All pivot state is carried through ByRef arguments. afClose serves as the measure,
            ' and fCurrentPivot is read back as this bar's value.
            fCalcResult = CDevPivots.bCalculatePivots(afHigh(lCurrentPivotRec), afLow(lCurrentPivotRec), afClose(lCurrentPivotRec), afClose, lCurrentPivotRec, lCurrentPivotDir, fNewPivot, lCurrentPivotRecUsed, lCurrentPivotHighRec, af3UpPivotValues, lCurrentPivotLowRec, af3DownPivotValues, bHighProvPivot, fCurrentPivot, afLowPivots, afHighPivots)
            afIndicator(lCurrentPivotRec) = fCurrentPivot
            ' Save the pivot recs
            anPivotRec(lCurrentPivotRec) = lCurrentPivotRec
            ' On the bar where the direction flips, the indicator keeps the pivot value from
            ' before the call rather than the new one.
            If fLastPivotDir <> lCurrentPivotDir Then afIndicator(lCurrentPivotRec) = fCurrentPivotValue
            ' Scans back from the current bar for the most recent low (up) or high (down) exactly
            ' equal to the pivot. If none matches, the current bar stays as the pivot rec.
            For j = lCurrentPivotRec To 0 Step -1
                If IIf(lCurrentPivotDir > 0, afLow(j) = fCurrentPivot, afHigh(j) = fCurrentPivot) Then
                    anPivotRec(lCurrentPivotRec) = j
                    Exit For
                End If
            Next
            anPivotDir(lCurrentPivotRec) = lCurrentPivotDir
            anMajorStop(lCurrentPivotRec) = IIf(lCurrentPivotDir > 0, lCurrentPivotHighRec(nIndex), lCurrentPivotLowRec(nIndex))

        Next lCurrentPivotRec
        Return True

    End Function

    ''' <summary>
    ''' For each bar, builds a chain starting at the current value. Each next entry is the nearest
    ''' earlier value beyond the previous entry: higher when bHigh is set, lower otherwise. The
    ''' output is the nPeriods-th chain entry, or the deepest entry if the chain is shorter. Example
    ''' for highs with nPeriods 3 and values 5, 7, 6, 8, 4: the outputs are 5, 7, 7, 8, 8.
    ''' </summary>
    Friend Shared Function CalculateCountback _
                        (ByVal nStartRec As Integer,
                         ByVal nNumRec As Integer,
                         ByVal afValues() As Single,
                         ByVal nPeriods As Integer,
                         ByVal bHigh As Boolean,
                         ByRef afGuppyCBL() As Single) As Boolean

        Dim j, nEndRec As Integer

        ' Error checking
        nEndRec = nStartRec + nNumRec - 1

        If (nStartRec < 0) Then
            CalculateCountback = False
            Exit Function
        End If
        If (nPeriods < 1) Then
            CalculateCountback = False
            Exit Function
        End If
        If (afValues Is Nothing) OrElse (afValues.Length = 0) Then
            CalculateCountback = False
            Exit Function
        End If

        Dim dspec As Integer
        ' The arrays hold 2 * nPeriods + 1 slots, and the insert path grows them with ReDim
        ' Preserve.
        Dim afTopBottom(2 * nPeriods) As Single
        Dim alTopBottom(2 * nPeriods) As Integer

        ' Define an array to store high's and low's in.
        afTopBottom(0) = afValues(nStartRec)
        Dim nCount As Integer = 1
        Dim lSensiblePeriods As Integer = 1

        Dim lBar, lCurrentBar, lStartBar, lCountbackBar, lFillingBar As Integer

        ' Seeds the chain by walking back from nStartRec. It stops once nPeriods entries exist.
        For lBar = 0 To nStartRec
            If IIf(bHigh, afValues(nStartRec - lBar) > afTopBottom(nCount - 1), afValues(nStartRec - lBar) < afTopBottom(nCount - 1)) Then
                afTopBottom(nCount) = afValues(nStartRec - lBar)
                alTopBottom(nCount) = nStartRec - lBar
                lSensiblePeriods = lSensiblePeriods + 1
                nCount = nCount + 1
                ' Be careful not to run out of memory
                If (nCount = nPeriods) OrElse (nCount > 2 * nPeriods) Then
                    Exit For
                End If
            End If
        Next

        ' Falls back to the deepest chain entry when fewer than nPeriods exist.
        dspec = System.Math.Min(lSensiblePeriods, nPeriods)
        If (dspec > 0) Then afGuppyCBL(nStartRec) = afTopBottom(dspec - 1)

        For lCurrentBar = nStartRec + 1 To nEndRec
            ' A value less extreme than the chain head becomes the new head. The old chain stays
            ' valid behind it, so every entry shifts down one slot.
            If IIf(bHigh, afValues(lCurrentBar) < afTopBottom(0), afValues(lCurrentBar) > afTopBottom(0)) Then
                lSensiblePeriods = lSensiblePeriods + 1
                If lSensiblePeriods > afTopBottom.Length Then
                    ReDim Preserve afTopBottom(lSensiblePeriods + 10)
                    ReDim Preserve alTopBottom(lSensiblePeriods + 10)
                End If
                ' We can safely insert this on the top of the list
                For j = 1 To lSensiblePeriods - 1
                    afTopBottom(lSensiblePeriods - j) = afTopBottom(lSensiblePeriods - j - 1)
                    alTopBottom(lSensiblePeriods - j) = alTopBottom(lSensiblePeriods - j - 1)
                Next
                ' Do it yourself (insert) 
                '-----------------------
                afTopBottom(0) = afValues(lCurrentBar)                     ' Insert the number you want
                alTopBottom(0) = lCurrentBar

            Else
                ' Finds the first entry the new value does not pass. If no entry stops the loop, j
                ' ends at lSensiblePeriods, so nothing is copied below.
                For j = 1 To lSensiblePeriods - 1
                    If IIf(bHigh, (afValues(lCurrentBar) < afTopBottom(j)), afValues(lCurrentBar) > afTopBottom(j)) Then
                        Exit For
                    End If
                Next
                'insert yourself
                '--------------
                afTopBottom(0) = afValues(lCurrentBar)
                alTopBottom(0) = lCurrentBar

                ' full (insert)
                '-------------
                Dim jj As Integer = 1
                ' Entries passed by the new value are discarded, and the survivors are moved up to
                ' follow the new head.
                For lFillingBar = 1 To lSensiblePeriods - j
                    afTopBottom(lFillingBar) = afTopBottom(j + lFillingBar - 1)
                    alTopBottom(lFillingBar) = alTopBottom(j + lFillingBar - 1)
                    jj += 1
                Next
                ' Refills the missing slots by scanning back from the bar before the previous
                ' entry for a value beyond it. jj counts how many slots end up filled.
                For lFillingBar = lSensiblePeriods - j + 1 To nPeriods - 1
                    lStartBar = alTopBottom(lFillingBar - 1) - 1

                    For lCountbackBar = lStartBar To 0 Step -1
                        If IIf(bHigh, afValues(lCountbackBar) > afTopBottom(lFillingBar - 1), afValues(lCountbackBar) < afTopBottom(lFillingBar - 1)) Then
                            afTopBottom(lFillingBar) = afValues(lCountbackBar)
                            alTopBottom(lFillingBar) = lCountbackBar

                            jj += 1
                            Exit For
                        End If
                    Next
                    ' A scan that reaches bar 0 without a match leaves the counter at -1, and the
                    ' chain stays short.
                    If lCountbackBar < 0 Then Exit For
                Next
                lSensiblePeriods = jj
            End If
            dspec = System.Math.Min(nPeriods, lSensiblePeriods)
            If (dspec > 0) Then afGuppyCBL(lCurrentBar) = afTopBottom(dspec - 1)
        Next

        Return True

    End Function

    ''' <summary>
    ''' Divides (highest high minus lowest low over nPeriods) by the nPeriods average of high minus
    ''' low. Example: 110 - 100 over an average range of 2 gives 5. Index 0 and any bar with a zero
    ''' average range stay at 0.
    ''' </summary>
    Public Overrides Function indR2VRatio(ByVal oDP As CNSDPBase, ByVal nPeriods As Integer, ByRef afR2V() As Single) As Boolean

        Dim r As Integer
        Dim nEndRec As Integer = oDP.NumRec - 1
        Dim adtData() As Date
        Dim afHigh(), afLow() As Single

        ' Get our data
        adtData = oDP.ArrDate
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow

        Dim afRange(nEndRec) As Single
        Dim afAvgRange(nEndRec) As Single
        Dim afHHSMA(nEndRec) As Single
        Dim afLLSMA(nEndRec) As Single

        ReDim afR2V(nEndRec)

        ' Exit Function here returns the default False, leaving afR2V already resized.
        If Not indHighestHigh(0, nEndRec + 1, afHigh, nPeriods, afHHSMA) Then Exit Function
        If Not indLowestLow(0, nEndRec + 1, afLow, nPeriods, afLLSMA) Then Exit Function

        For r = 0 To nEndRec
            afRange(r) = afHigh(r) - afLow(r)
        Next r
        If Not indSimpleMovAvg(0, nEndRec + 1, afRange, nPeriods, afAvgRange) Then
            Return False
        End If
        For r = 1 To nEndRec
            If Not afAvgRange(r) = 0 Then
                afR2V(r) = (afHHSMA(r) - afLLSMA(r)) / afAvgRange(r)
            End If
        Next r

        Return (True)

    End Function

    ''' <summary>
    ''' Fills afReferenceClose, aligned to oDP's bars, with the reference symbol's close on the same
    ''' date, and FLT_FLOOR outside the overlapping range. A negative FindRecordByDate result leaves
    ''' that slot at 0. nNumRec is the loop bound on input and, on output, the count of bars from
    ''' nOffset up to the end of the overlap.
    ''' </summary>
    Public Shared Function GetCloseArrays(ByVal oDP As COTDPBase, ByVal oReferenceSymbol As COTDPBase, ByRef afReferenceClose As Single(), ByRef nOffset As Integer, ByRef nNumRec As Integer) As Boolean

        Dim dateStart, dateEnd As Date
        Dim nMainIndex, nRefIndex As Integer

        ReDim afReferenceClose(oDP.NumRec - 1)
        If Not FindOverlappingDateRange(oDP.ArrDate, oDP.NumRec, oReferenceSymbol.ArrDate, oReferenceSymbol.NumRec, dateStart, dateEnd) Then Return (False)

        nOffset = oDP.FindRecordByDate(dateStart)
        For nMainIndex = 0 To nNumRec - 1
            If oDP.Date(nMainIndex) >= dateStart And oDP.Date(nMainIndex) <= dateEnd Then
                nRefIndex = oReferenceSymbol.FindRecordByDate(oDP.Date(nMainIndex))
                If nRefIndex >= 0 Then afReferenceClose(nMainIndex) = oReferenceSymbol.Close(nRefIndex)
            Else
                afReferenceClose(nMainIndex) = FLT_FLOOR
                If oDP.Date(nMainIndex) > dateEnd Then
                    ' Example: the overlap spans main bars 5 to 9. Bar 10 is past the end, so
                    ' nNumRec becomes 10 - 5 = 5.
                    nNumRec = nMainIndex - nOffset
                    Return (True)
                End If
            End If
        Next
        ' When the loop completes, nMainIndex equals the input nNumRec, so the result is that
        ' count minus nOffset.
        nNumRec = nMainIndex - nOffset
        Return (True)

    End Function

    ''' <summary>
    ''' Reads only the first and last dates of each series, so both must be sorted ascending. It
    ''' returns their intersection, and False when they do not overlap; a single shared date still
    ''' counts as an overlap.
    ''' </summary>
    Private Shared Function FindOverlappingDateRange(ByVal arrDates1() As Date, ByVal nNumRec1 As Integer, ByVal arrDates2() As Date, ByVal nNumRec2 As Integer, ByRef dateMin As Date, ByRef dateMax As Date) As Boolean

        Dim dateMin1, dateMax1, dateMin2, dateMax2 As Date

        'check array dimension
        If nNumRec1 <= 0 Then Return (False)
        If nNumRec2 <= 0 Then Return (False)

        'get min/max for given series
        dateMin1 = arrDates1(0)
        dateMax1 = arrDates1(nNumRec1 - 1)
        dateMin2 = arrDates2(0)
        dateMax2 = arrDates2(nNumRec2 - 1)

        'min/max of the overlapping range
        If dateMin2 < dateMin1 Then
            dateMin = dateMin1
        Else
            dateMin = dateMin2
        End If
        If dateMax2 > dateMax1 Then
            dateMax = dateMax1
        Else
            dateMax = dateMax2
        End If

        'check if works
        If dateMax < dateMin Then Return (False)

        Return (True)

    End Function

    Public Overrides ReadOnly Property CustomerNumber() As Integer
        Get
            ' The first read creates a CSecurity and caches its number; later reads return the
            ' cached value.
            If Not mbCustNumSet Then
                Dim clsSecurity As New CSecurity
                mnCustNum = clsSecurity.CustomerNumber
                mbCustNumSet = True
            End If
            Return mnCustNum
        End Get
    End Property

    ''' <summary>
    ''' Where the reference value changes at an index, writes the move from the value before that
    ''' change, divided by the new value. Example: 100 then 110 gives (110 - 100) / 110, about
    ''' 0.0909. Unchanged values carry the previous output forward, FLT_FLOOR inputs leave their
    ''' slot untouched, and nStartIndex must be at least 1.
    ''' </summary>
    Private Shared Function CalculatePercentageMovementByPivots _
                        (ByVal afReferenceArray() As Single,
                         ByRef afOutputArray() As Single,
                         ByVal nStartIndex As Integer,
                         ByVal nEndIndex As Integer) As Boolean

        Dim nArrayIndex As Integer

        For nArrayIndex = nStartIndex To nEndIndex
            If nArrayIndex > afReferenceArray.Length - 1 Then
                afOutputArray(nArrayIndex) = FLT_FLOOR
            ElseIf afReferenceArray(nArrayIndex) = FLT_FLOOR Then
            ElseIf afReferenceArray(nArrayIndex) <> afReferenceArray(nArrayIndex - 1) Then
                If afReferenceArray(nArrayIndex) <> 0.0# Then
                    afOutputArray(nArrayIndex) = (afReferenceArray(nArrayIndex) - afReferenceArray(FindPreviousMoveIndex(afReferenceArray, nArrayIndex))) / afReferenceArray(nArrayIndex)
                Else
                    afOutputArray(nArrayIndex) = FLT_FLOOR
                End If
            Else
                afOutputArray(nArrayIndex) = afOutputArray(nArrayIndex - 1)
            End If
        Next

        Return (True)

    End Function

    ''' <summary>
    ''' Counts positions whose value differs from the one before and is not FLT_FLOOR, returning the
    ''' index of the nN-th such change, or 0 if there are fewer. For a non-empty array the scan
    ''' starts at 1. Example: 1, 1, 2, 2, 3 with nN 2 returns 4.
    ''' </summary>
    Private Shared Function FindNthChange(ByVal afChanges() As Single, ByVal nN As Integer) As Integer

        Dim nCount, nStartArrayIndex, nStartValidPosition As Integer
        Dim nChanges As Integer = 0

        nCount = 0
        nStartArrayIndex = GetStartIndex(afChanges)
        If nCount > nStartArrayIndex Then
            nStartValidPosition = nStartArrayIndex
        Else
            nStartValidPosition = nCount
        End If
        If nStartValidPosition = 0 Then
            nStartValidPosition = 1
        End If
        For nCount = nStartValidPosition To afChanges.Length - 1
            If afChanges(nCount) <> afChanges(nCount - 1) And afChanges(nCount) <> FLT_FLOOR Then
                nChanges = nChanges + 1
                If nChanges = nN Then
                    Return (nCount)
                End If
            End If
        Next

        Return (0)

    End Function

    ''' <summary>
    ''' Scans back from nIndex for the first value that differs from its predecessor and returns
    ''' that predecessor's index. When the call site already knows the value changed at nIndex, this
    ''' is nIndex - 1.
    ''' </summary>
    Private Shared Function FindPreviousMoveIndex(ByVal afMoves() As Single, ByVal nIndex As Integer) As Integer

        Dim nCount As Integer

        For nCount = nIndex To afMoves.GetLowerBound(0) + 1 Step -1
            If afMoves(nCount) <> afMoves(nCount - 1) Then
                Return (nCount - 1)
            End If
        Next

        Return (afMoves.GetLowerBound(0))

    End Function

    ''' <summary>
    ''' Returns, as a Single, the last index of the run of equal values containing nIndex. Example:
    ''' 4, 4, 5 from index 0 returns 1. With no change ahead, it returns the last index.
    ''' </summary>
    Private Shared Function FindNextMove(ByVal afMoves() As Single, ByVal nIndex As Integer) As Single

        Dim nCount As Integer

        For nCount = nIndex To afMoves.Length - 2
            If afMoves(nCount) <> afMoves(nCount + 1) Then
                Return (nCount)
            End If
        Next

        Return (afMoves.Length - 1)

    End Function

    ''' <summary>
    ''' Returns the first index whose value lies strictly between -1e20 and 1e20, or the last index
    ''' if none does.
    ''' </summary>
    Private Shared Function GetStartIndex(ByVal afData() As Single) As Integer

        Dim nIndex As Integer

        For nIndex = 0 To afData.Length - 1
            If afData(nIndex) > -1.0E+20 And afData(nIndex) < 1.0E+20 Then
                Exit For
            End If
        Next

        If nIndex > afData.Length - 1 Then
            nIndex = afData.Length - 1
        End If

        Return (nIndex)

    End Function

    ''' <summary>
    ''' lLoop serves as the current bar, and anPeaks must be at least as long as anValleys. If the
    ''' later turning point is a peak, the peak is that bar's high and the valley is the lowest low
    ''' from there to lLoop. Otherwise the valley is that bar's low and the peak is the highest high
    ''' over the same span. The output arrays must already be sized by the caller.
    ''' </summary>
    Private Shared Function GetLevels _
                        (ByVal afHigh() As Single,
                         ByVal afLow() As Single,
                         ByVal anPeaks() As Integer,
                         ByVal anValleys() As Integer,
                         ByRef afPeaks() As Single,
                         ByRef afValleys() As Single) As Boolean

        Dim lCount, lLoop, lPeakStartPoint, lValleyStartPoint As Integer

        ' Check that we have data
        If ((anPeaks Is Nothing) OrElse (anPeaks.Length = 0)) _
        Or ((anValleys Is Nothing) OrElse (anValleys.Length = 0)) _
        Then
            Return False
        End If

        ' Loop finding all the peaks and valleys
        For lLoop = 0 To UBound(anValleys)

            lPeakStartPoint = anPeaks(lLoop)
            lValleyStartPoint = anValleys(lLoop)

            If lPeakStartPoint < 0 Or lValleyStartPoint < 0 Then
                ' This sets the value of the levels to zero, not to cloud the chart when displayed
                afValleys(lLoop) = 0
                afPeaks(lLoop) = 0
            ElseIf lPeakStartPoint > lValleyStartPoint Then
                afPeaks(lLoop) = afHigh(lPeakStartPoint)
                afValleys(lLoop) = afLow(lPeakStartPoint)
                ' Go back to the previous valley
                For lCount = lPeakStartPoint + 1 To lLoop
                    afValleys(lLoop) = System.Math.Min(afValleys(lLoop), afLow(lCount))
                Next lCount
            Else
                afPeaks(lLoop) = afHigh(lValleyStartPoint)
                ' Go back to the previous peak
                For lCount = lValleyStartPoint + 1 To lLoop
                    afPeaks(lLoop) = System.Math.Max(afPeaks(lLoop), afHigh(lCount))
                Next lCount
                afValleys(lLoop) = afLow(lValleyStartPoint)
            End If

        Next


        Return (True)

    End Function

    ''' <summary>
    ''' Returns the largest of the three distances; ties go to the earlier argument.
    ''' </summary>
    Private Shared Function PureATR _
                        (ByVal fDistance1 As Single,
                         ByVal fDistance2 As Single,
                         ByVal fDistance3 As Single) As Single

        If (fDistance1 >= fDistance2) And (fDistance1 >= fDistance3) Then
            Return fDistance1
        ElseIf (fDistance2 >= fDistance1) And (fDistance2 >= fDistance3) Then
            Return fDistance2
        Else
            Return fDistance3
        End If

    End Function
    ''' <summary>
    ''' True range of one bar. Example: high 12, low 10 and previous close 8 give max(2, 4, 2) = 4.
    ''' </summary>
    Public Shared Function ATR _
                   (ByVal fHigh As Single,
                    ByVal fLow As Single,
                    ByVal fPrevClose As Single) As Single

        Dim fDistance1, fDistance2, fDistance3 As Single

        fDistance1 = System.Math.Abs(fHigh - fLow)
        fDistance2 = System.Math.Abs(fPrevClose - fHigh)
        fDistance3 = System.Math.Abs(fPrevClose - fLow)

        ' Get the max value of the three to get the pure ATR
        Return PureATR(fDistance1, fDistance2, fDistance3)

    End Function

    ''' <summary>
    ''' For each index, counts how many immediately preceding values it strictly exceeds (nType 1)
    ''' or strictly undercuts (nType -1). After passing a bar, it skips the bars that bar already
    ''' passed by jumping anSuper(bar) + 1. Example: values 3, 1, 2, 5 with nType 1 give 0, 0, 1, 3.
    ''' anSuper must hold nCount entries.
    ''' </summary>
    Private Shared Function GetSuper _
                        (ByVal afValue() As Single,
                         ByVal nType As Integer,
                         ByRef anSuper() As Integer,
                         ByVal nCount As Integer) As Boolean

        Dim nIndex, nOuter As Integer

        If nCount < 1 Then
            Return False
        End If

        For nIndex = 0 To nCount - 1
            nOuter = 1
            Do
                If nIndex - nOuter >= 0 Then
                    If nType * afValue(nIndex) > nType * afValue(nIndex - nOuter) Then
                        nOuter = nOuter + anSuper(nIndex - nOuter) + 1
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Loop
            anSuper(nIndex) = nOuter - 1
        Next

        Return True

    End Function

    ''' <summary>
    ''' Maps each floating day span to a periodicity, from ten days to Daily through 180 or more
    ''' days to Yearly. Any other value throws.
    ''' </summary>
    Private Shared Function GetSeasonalityFloatingPeriod(nPeriod As CallaRo.enuSeasonalityFloatingPeriod) As CallaRo.enuPeriodicity
        Select Case nPeriod
            Case enuSeasonalityFloatingPeriod.tenDays
                Return enuPeriodicity.Daily
            Case enuSeasonalityFloatingPeriod.twentyDays
                Return enuPeriodicity.Weekly
            Case enuSeasonalityFloatingPeriod.fiftyDays
                Return enuPeriodicity.Monthly
            Case enuSeasonalityFloatingPeriod.oneHundredTwentyDays
                Return enuPeriodicity.Quarterly
            Case enuSeasonalityFloatingPeriod.oneHundredEightyDaysOrMore
                Return enuPeriodicity.Yearly
            Case Else
                Throw New ApplicationException("Invalid seasonality period: " & CStr(nPeriod))
        End Select

    End Function
#End Region

End Class
