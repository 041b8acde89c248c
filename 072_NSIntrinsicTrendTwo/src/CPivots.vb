' Tracks swing highs and lows bar by bar for the intrinsic trend fit. nPivotType records whether a
' high (1) or a low (-1) is being sought, and fNewPivot/nNewPivotBar hold the best candidate so
' far. A reversal of more than fSense times ATR, or a break of the last opposite pivot, confirms
' the candidate, pushes it into the high or low history with index 0 newest, and flips the search.
' bCalculatePivots must be called once per bar in increasing order, since each call depends on the
' state left by the one before.
Option Explicit On
Option Strict On

Friend Class CPivots

    Public nPivotType As Integer

    Public fNewPivot As Single
    Public nNewPivotBar As Integer

    Public anLowBar() As Integer
    Public afLowPivot() As Single

    Public anHighBar() As Integer
    Public afHighPivot() As Single

    Public bSignalOk As Boolean

    ''' <summary>
    ''' Arrays are sized PivotCount + 1, giving six slots indexed 0 to 5, with index 0 the newest
    ''' confirmed pivot.
    ''' </summary>
    Public PivotCount As Integer = 5
    Private TargetValue As Single

    Dim fSense As Single

    Public Sub New(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nStart As Integer, ByVal Sensitivity As Single)
        Dim n As Integer
        'We have to set up the PivotArray
        fSense = Sensitivity

        ReDim afHighPivot(PivotCount)
        ReDim afLowPivot(PivotCount)
        ReDim anHighBar(PivotCount)
        ReDim anLowBar(PivotCount)

        ' Slots 1 to PivotCount-1 are seeded with the first close; slot 0 is set below for one
        ' side only, and the last slot stays 0.
        For n = 1 To PivotCount - 1
            afHighPivot(n) = afClose(nStart)
            afLowPivot(n) = afClose(nStart)
            anLowBar(n) = nStart
            anHighBar(n) = nStart
        Next

        ' The direction of the second bar's high picks the first search. Rising means looking for
        ' a high, with bar nStart+1's low as the provisional low pivot; otherwise the search is
        ' for a low. Bar nStart+1 must exist.
        If afHigh(nStart + 1) > afHigh(nStart) Then
            nPivotType = 1
            anLowBar(0) = nStart + 1
            afLowPivot(0) = afLow(nStart + 1)
            fNewPivot = afHigh(nStart + 1)
            nNewPivotBar = nStart + 1
        Else
            nPivotType = -1
            anHighBar(0) = nStart + 1
            afHighPivot(0) = afHigh(nStart + 1)
            fNewPivot = afLow(nStart + 1)
            nNewPivotBar = nStart + 1
        End If
        bSignalOk = False

    End Sub

    
    Public Function bCalculatePivots(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
                                    ByRef afATR() As Single, ByVal nRec As Integer) As Integer
        Dim n As Integer, i As Integer
        Dim lSize As Integer
        Dim fPrevPivot As Single
        Dim fLastHigh As Single
        Dim fLastLow As Single
        Dim fLastClose As Single
        Dim nNewPivoOccurred As Integer
        ' Static in an instance method, so it counts confirmed pivots for this object across
        ' calls.
        Static nPivValue As Integer

        lSize = afLowPivot.Length
        nNewPivoOccurred = 0
        fLastHigh = afHigh(nRec)
        fLastLow = afLow(nRec)
        fLastClose = afClose(nRec)

        ' While searching for a high, a new higher high only moves the candidate.
        If nPivotType > 0 Then
            If fLastHigh > fNewPivot Then
                fNewPivot = fLastHigh
                nNewPivotBar = nRec
                nNewPivoOccurred = 0
            ElseIf afHigh(nRec) < afHigh(nNewPivotBar) - (fSense * afATR(nRec)) Or afLow(nRec) < afLowPivot(0) Then
                ' History shifts down one slot, dropping the oldest, so index 0 can take the new
                ' pivot.
                For i = lSize - 1 To 1 Step -1
                    afHighPivot(i) = afHighPivot(i - 1)
                    anHighBar(i) = anHighBar(i - 1)
                Next
                afHighPivot(0) = fNewPivot
                anHighBar(0) = nNewPivotBar
                nNewPivoOccurred = -1
                nPivotType = -1
                ' The search flips to lows, starting from this bar's low.
                fNewPivot = fLastLow
                nNewPivotBar = nRec
                nPivValue += 1
            End If
        ElseIf nPivotType < 0 Then
            If fLastLow < fNewPivot Then
                fNewPivot = fLastLow
                nNewPivotBar = nRec
                nNewPivoOccurred = 0
            ElseIf afLow(nRec) > afLow(nNewPivotBar) + (afATR(nRec) * fSense) Or afHigh(nRec) > afHighPivot(0) Then
                For i = lSize - 1 To 1 Step -1
                    afLowPivot(i) = afLowPivot(i - 1)
                    anLowBar(i) = anLowBar(i - 1)
                Next
                afLowPivot(0) = fNewPivot
                anLowBar(0) = nNewPivotBar
                nNewPivoOccurred = 1
                nPivotType = 1
                fNewPivot = fLastHigh
                nNewPivotBar = nRec
                nPivValue += 1
            End If
        End If

        ' bSignalOk becomes True after the fourth confirmed pivot and is never reset.
        If nPivValue > 3 Then
            bSignalOk = True
        End If

        ' Returns 1 when a low pivot was just confirmed, -1 for a high, 0 otherwise.
        bCalculatePivots = nNewPivoOccurred
    End Function

End Class
