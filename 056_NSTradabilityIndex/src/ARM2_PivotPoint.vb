' Builds, for one bar and one term, a chain of alternating peak and valley bar indices that runs
' back in time, and stores it in public arrays that callers read after each call. GetPivotPionts
' first asks SeekPivot for the most recent peak and valley seen from the bar and ranks them newest
' first. It then extends the chain from per-bar pivot arrays until ten points are found, a
' negative entry appears or bar 0 is passed. In the backward search, SeekPivot may replace the
' stored pivot with a deeper low or higher high that passes a per-term percentage threshold. Each
' call overwrites the slots for its term, so a caller must read the results before the next call
' for the same term.
Imports CallaRo

Public Class ARM2_PivotPoint

    ''' <summary>
    ''' GetPivotPionts only asks for Backward; a value other than Forward or Backward makes
    ''' SeekPivot return 0.
    ''' </summary>
    Private Enum enuDirection As Integer

        enuDirectionForward = 0
        enuDirectionBackward = 1
        enuDirectionUndefined = 999
    End Enum
    ''' <summary>
    ''' Values 0 and 1 are also written as literals into anType and compared against other classes'
    ''' enums with the same values, so they must stay 0 and 1.
    ''' </summary>
    Public Enum enuPivotType As Short

        enuPivotTypePeak = 0
        enuPivotTypeValley = 1
    End Enum

    ''' <summary>
    ''' Caps the chain length per term: appending stops once anFound reaches 10, so the second
    ''' dimension of anPoint and anType (0 to 12) is never exceeded.
    ''' </summary>
    Private Const MAXNUM_PIVOTPOINT As Integer = 10

    ''' <summary>
    ''' Number of pivot slots filled per term; 0 means no chain was built, otherwise slots 1 to
    ''' anFound hold pivots.
    ''' </summary>
    Public anFound(5) As Integer
    ''' <summary>
    ''' Per term, slot 0 holds the evaluated bar itself and slots 1 upward hold pivot bar indices,
    ''' newest first and strictly decreasing.
    ''' </summary>
    Public anPoint(5, 12) As Integer
    ''' <summary>
    ''' Pivot kind per slot as enuPivotType values, 0 peak and 1 valley; slot 0 holds the marker 999
    ''' because it is the evaluated bar, not a pivot.
    ''' </summary>
    Public anType(5, 12) As Integer


    ''' <summary>
    ''' Fills the term's row of anFound, anPoint and anType as seen from bar nToday. Entries of
    ''' anPPivots and anVPivots are read as pivot bar indices, one entry per bar, scanned from
    ''' nToday back to 0.
    ''' </summary>
    Public Sub GetPivotPionts(ByVal nToday As Integer,
                              ByVal nEnd As Integer,
                              ByVal afClose() As Single,
                              ByVal afHigh() As Single,
                              ByVal afLow() As Single,
                              ByRef anPPivots() As Integer,
                              ByRef anVPivots() As Integer,
                              ByVal enuTerm As enuTerm)

        Dim nRecent_ppivot_index As Integer = 0
        Dim nRecent_vpivot_index As Integer = 0
        Dim i As Integer = 0
        Dim nNew_ppivot_index As Integer
        Dim nNew_vpivot_index As Integer

        Dim bVerifiedPivot As Boolean = False

        ' The header is reset before any early exit, so a failed search leaves anFound at 0 and
        ' readers see an empty chain.
        anType(enuTerm, 0) = 999
        anPoint(enuTerm, 0) = nToday
        anFound(enuTerm) = 0

        ' Find the most recent peak and valley.

        nRecent_ppivot_index = SeekPivot(enuPivotType.enuPivotTypePeak, enuDirection.enuDirectionBackward,
                                                afClose, afHigh, afLow, nToday, nEnd, anPPivots, anVPivots, enuTerm)
        nRecent_vpivot_index = SeekPivot(enuPivotType.enuPivotTypeValley, enuDirection.enuDirectionBackward,
                                                afClose, afHigh, afLow, nToday, nEnd, anPPivots, anVPivots, enuTerm)

        ' SeekPivot returns 0 for no pivot, so bar 0 cannot serve as a pivot and the chain stays
        ' empty.
        If nRecent_ppivot_index = 0 Or nRecent_vpivot_index = 0 Then
            Exit Sub
        End If

        ' If both searches land on the same bar nothing is ranked and anFound stays 0.
        If nRecent_ppivot_index <> nRecent_vpivot_index Then

            'the more recent pivot goes to index 1, the older one to index 2.
            If nRecent_ppivot_index > nRecent_vpivot_index Then

                anType(enuTerm, 1) = 0 'peak point
                anPoint(enuTerm, 1) = nRecent_ppivot_index
                anType(enuTerm, 2) = 1 'valley point
                anPoint(enuTerm, 2) = nRecent_vpivot_index

            Else

                anType(enuTerm, 1) = 1 'valley point
                anPoint(enuTerm, 1) = nRecent_vpivot_index
                anType(enuTerm, 2) = 0 'peak point
                anPoint(enuTerm, 2) = nRecent_ppivot_index

            End If

            ' Example: nToday 50, peak 45 and valley 40 give slot 1 = peak 45 and slot 2 = valley
            ' 40, and the loop next looks for a peak entry earlier than bar 40.
            anFound(enuTerm) = 2

            'Find the terms pivots.
            For i = nToday To 0 Step -1

                nNew_ppivot_index = anPPivots(i)
                nNew_vpivot_index = anVPivots(i)
                bVerifiedPivot = False

                ' Checked before appending, so anFound never goes past MAXNUM_PIVOTPOINT.
                If anFound(enuTerm) >= MAXNUM_PIVOTPOINT Then
                    Exit Sub
                End If

                If nNew_ppivot_index < 0 Or nNew_vpivot_index < 0 Then
                    Exit Sub
                End If

                ' After a peak only an earlier valley may be appended, and after a valley only an
                ' earlier peak, so types alternate and indices fall. Entries at or after the last
                ' point are skipped, which ignores the same pivot repeated across consecutive
                ' bars.
                If anType(enuTerm, anFound(enuTerm)) = enuPivotType.enuPivotTypePeak Then
                    If nNew_vpivot_index < anPoint(enuTerm, anFound(enuTerm)) Then

                        anFound(enuTerm) = anFound(enuTerm) + 1
                        anType(enuTerm, anFound(enuTerm)) = enuPivotType.enuPivotTypeValley
                        anPoint(enuTerm, anFound(enuTerm)) = nNew_vpivot_index
                        bVerifiedPivot = True

                    End If
                End If

                ' bVerifiedPivot stops a peak from being appended in the same iteration as a
                ' valley, so at most one point is added per bar.
                If bVerifiedPivot = False Then

                    If anType(enuTerm, anFound(enuTerm)) = enuPivotType.enuPivotTypeValley Then
                        If nNew_ppivot_index < anPoint(enuTerm, anFound(enuTerm)) Then

                            anFound(enuTerm) = anFound(enuTerm) + 1
                            anType(enuTerm, anFound(enuTerm)) = enuPivotType.enuPivotTypePeak
                            anPoint(enuTerm, anFound(enuTerm)) = nNew_ppivot_index

                        End If
                    End If
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns a pivot bar index of the requested type, or 0 when none is found, either array is
    ''' Nothing or the term is outside 0 to 2.
    ''' </summary>
    Private Function SeekPivot(ByVal PivoType As enuPivotType,
                               ByVal enuDir As enuDirection,
                               ByVal afClose() As Single,
                               ByVal afhigh() As Single, ByVal afLow() As Single,
                               ByVal nStart As Integer, ByVal nEnd As Integer,
                               ByVal anPPivots() As Integer, ByVal anVPivots() As Integer,
                               ByVal EnuTerm As enuTerm) As Integer

        'Seek Pivot returns the index position of the most recent pivot found in a 
        'forward or backward direction from the position of nStart... (Since nStart is the position index of the current price high bar, or valley bar, the first pivot found 
        'will be the price high bar, or low bar of the current isolated price.)

        Dim index As Integer = 0
        Dim nPivot As Integer = 0
        Dim nCandidateP As Integer = 0
        Dim nCandidateV As Integer = 0

        Dim nHeight_or_Depth As Integer = 0
        Dim nMinimumRetracement As Integer = 0

        ' Exiting without assignment returns the Integer default 0.
        If anPPivots Is Nothing Or anVPivots Is Nothing Then

            Exit Function

        ElseIf EnuTerm < 0 Or EnuTerm > 2 Then

            SeekPivot = 0
            Exit Function

        End If

        ' Forward returns the first entry, among bars nStart+1 to nEnd, whose pivot index lies
        ' after nStart and not past nEnd.
        If enuDir = enuDirection.enuDirectionForward Then

            If PivoType = enuPivotType.enuPivotTypePeak Then
                nCandidateP = nStart + 1
            ElseIf PivoType = enuPivotType.enuPivotTypeValley Then
                nCandidateV = nStart + 1
            End If

            For index = nStart + 1 To nEnd

                If PivoType = enuPivotType.enuPivotTypePeak Then
                    nPivot = anPPivots(index)
                Else
                    nPivot = anVPivots(index)
                End If

                If nPivot > nStart And nPivot <= nEnd Then
                    SeekPivot = nPivot
                    Exit Function
                End If

            Next

            SeekPivot = 0

        ElseIf enuDir = enuDirection.enuDirectionBackward Then

            ' Backward starts from the pivots recorded at bar nStart; if either is 0 or negative
            ' the result is 0.
            nCandidateP = anPPivots(nStart)
            nCandidateV = anVPivots(nStart)

            If nCandidateP <= 0 Or nCandidateV <= 0 Then
                SeekPivot = 0
                Exit Function
            End If


            ' Minimum distance, in whole percent of nStart's close, that a bar must reach to
            ' replace the stored pivot; a term matching none of the cases leaves it 0.
            Select Case EnuTerm

                Case Is = CallaRo.enuTerm.eShort

                    nMinimumRetracement = 3

                Case Is = CallaRo.enuTerm.eMedium

                    nMinimumRetracement = 5

                Case Is = CallaRo.enuTerm.eLong

                    nMinimumRetracement = 8

            End Select

            ' When the stored peak is newer than the stored valley, a peak request returns that
            ' peak unchanged and a valley request searches the bars after it.
            If nCandidateP > nCandidateV Then

                If PivoType = enuPivotType.enuPivotTypePeak Then

                    SeekPivot = nCandidateP

                Else

                    ' Scans from nStart-1 back to the bar after the peak. Depth is the percent
                    ' that bar's low sits below nStart's close, rounded into an Integer. Each hit
                    ' raises the threshold to its own depth, so the deepest qualifying low wins,
                    ' with ties going to the older bar. Example, short term: close 100 with lows
                    ' 98 and 96 gives depths 2 and 4, and only 4 passes 3. If nothing passes, the
                    ' stored valley is returned. A zero close at nStart skips every test.
                    For index = nStart - 1 To nCandidateP + 1 Step -1

                        If afClose(nStart) <> 0 Then
                            nHeight_or_Depth = 100 * (afClose(nStart) - afLow(index)) / afClose(nStart)

                            If nHeight_or_Depth >= nMinimumRetracement Then

                                nCandidateV = index
                                nMinimumRetracement = nHeight_or_Depth

                            End If
                        End If

                    Next
                    SeekPivot = nCandidateV

                End If

            Else

                ' Mirror case with the valley newer: a peak request scans for the highest high
                ' above nStart's close after that valley, using the same raising threshold.
                If PivoType = enuPivotType.enuPivotTypeValley Then

                    SeekPivot = nCandidateV

                Else

                    For index = nStart - 1 To nCandidateV + 1 Step -1
                        If afClose(nStart) <> 0 Then

                            nHeight_or_Depth = 100.0 * (afhigh(index) - afClose(nStart)) / afClose(nStart)

                            If nHeight_or_Depth >= nMinimumRetracement Then

                                nCandidateP = index
                                nMinimumRetracement = nHeight_or_Depth

                            End If
                        End If
                    Next
                    SeekPivot = nCandidateP

                End If
            End If

            Exit Function
        End If

        ' Reached only when enuDir is neither Forward nor Backward.
        SeekPivot = 0

    End Function

End Class
