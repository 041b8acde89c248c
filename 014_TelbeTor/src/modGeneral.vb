' Computes Darvas-style boxes from the bars in oDP. indDarvas walks the bars once, using the
' BullBoxOffTops state machine to find a peak and its confirming bars, and carries the last
' confirmed box forward until a breakout restarts the search. indDarvasDalriza alternates
' top-based and bottom-based searches; each search stops at a breakout bar, and that bar seeds the
' next search. The state machines keep their state in module fields between calls, so each scan
' begins with a reset call, and interleaving two scans would mix their state.
Imports CallaRo

Friend Module modGeneral
#Region "Declarations"
#Region "Constants"
    ''' <summary>
    ''' Three is the count BullBoxOffTops already holds at its first comparison, so this default
    ''' confirms a box as early as that state machine allows.
    ''' </summary>
    Friend Const CONFIRM_DEFAULT As Short = 3
    Friend Const DARKGREY As Integer = &H808080
    Friend Const DARKRED As Integer = &HFF
    Friend Const BRIGHTRED As Integer = &H80FF
    Friend Const BRIGHTPURPLE As Integer = &HFF60E0
    Friend Const GREEN As Integer = &HC000
    Friend Const WHITE As Integer = &HFFFFFF
    Friend Const BLACK As Integer = &H0
    Friend Const FLT_FLOOR As Single = Single.MinValue '-3.402823E+38
#End Region

#Region " Variables for the bull/bear box naming functions "
    'bull variables
    Private mnBullBoxOffTopsState As Short
    ''' <summary>
    ''' Lowest low after the peak, which becomes the box bottom on confirmation. These bull fields
    ''' keep their values across calls.
    ''' </summary>
    Private mfBullMin As Single
    ''' <summary>
    ''' Confirm count: set to 1, then 2, then raised by one for each qualifying bar in state 4.
    ''' </summary>
    Private mnBullMaxConfirms As Short
    ''' <summary>
    ''' Peak high so far, which becomes the box top on confirmation.
    ''' </summary>
    Private mfBullMax As Single


    'bear variables
    Private mnBearBoxOffBottomsState As Short
    ''' <summary>
    ''' Highest high after the trough, which becomes the box top in the bottom-based search.
    ''' </summary>
    Private mfBearMax As Single
    Private mnBearMinState As Short
    ''' <summary>
    ''' Trough low, which becomes the box bottom in the bottom-based search.
    ''' </summary>
    Private mfBearMin As Single

#End Region
#End Region

#Region "Indicator Functions"

    Friend Function indDarvas(ByVal oDP As INSDP, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bUseCloseTops As Boolean, ByVal bUseCloseBottoms As Boolean, ByVal nNeededConfirms As Short, ByRef afTop() As Single, ByRef afBottom() As Single, ByRef anTopIndexes() As Integer, ByRef abCompleteBox() As Boolean) As Boolean
        Dim lRec As Integer, fTopCurrent As Single, fBottomCurrent As Single, bBreakOutTop As Boolean, lTopIndex As Integer

        ' Return Nothing on a Boolean function yields False, and the arrays are left untouched.
        If lStartRec < 0 Then Return Nothing

        If lNumRec > 0 Then
            ReDim afTop(lStartRec + lNumRec - 1)
            ReDim afBottom(lStartRec + lNumRec - 1)
            ReDim anTopIndexes(lStartRec + lNumRec - 1)
            ReDim abCompleteBox(lStartRec + lNumRec - 1)

            'Start by looking for a bear market box
            fTopCurrent = 0
            ' The zero box is never tested. The first bar takes the reset branch and sets
            ' bBreakOutTop, so breakout tests wait for the first confirmation.
            fBottomCurrent = 0

            For lRec = lStartRec To lStartRec + lNumRec - 1
                ' Stores the peak index known before this bar is processed; only the last bar gets
                ' refreshed afterwards.
                anTopIndexes(lRec) = lTopIndex

                ' Breakouts are tested only while a confirmed box stands. Example with closes: for
                ' top 20 and bottom 15, a close of 20.5 breaks out, and that same bar's high
                ' starts the next peak search.
                If (bBreakOutTop = False AndAlso ((bUseCloseTops = True AndAlso oDP.Close(lRec) > fTopCurrent) OrElse (bUseCloseTops = False AndAlso oDP.High(lRec) > fTopCurrent) OrElse (bUseCloseBottoms = True AndAlso oDP.Close(lRec) < fBottomCurrent) OrElse (bUseCloseBottoms = False AndAlso oDP.Low(lRec) < fBottomCurrent))) OrElse lRec = lStartRec Then
                    'break out so reset the top search
                    If lRec <> lStartRec Then abCompleteBox(lRec) = True

                    ' On the last bar no new search is started, so that bar keeps the old box.
                    If lRec <> lStartRec + lNumRec - 1 Then
                        Call BullBoxOffTops(oDP, True, lRec, nNeededConfirms, fTopCurrent, fBottomCurrent, lTopIndex)
                    End If

                    bBreakOutTop = True
                Else
                    ' True means the new box is confirmed, so fTopCurrent and fBottomCurrent hold
                    ' it and breakout testing resumes on the next bar.
                    If BullBoxOffTops(oDP, False, lRec, nNeededConfirms, fTopCurrent, fBottomCurrent, lTopIndex) = True Then
                        If lRec = lStartRec + lNumRec - 1 Then abCompleteBox(lRec) = True
                        bBreakOutTop = False
                    Else
                        If lRec = lStartRec + lNumRec - 1 Then anTopIndexes(lRec) = lTopIndex
                    End If
                End If

                ' Until a search confirms, these keep the previous box, and they are 0 before the
                ' first confirmation.
                afTop(lRec) = fTopCurrent
                afBottom(lRec) = fBottomCurrent
            Next

            indDarvas = True
        End If

    End Function

    ''' <summary>
    ''' Begins with the top-based search. Each search returns either its breakout bar, which seeds
    ''' the next search, or lEndRec + 1, which ends the loop. Box values are written only from each
    ''' confirmation through its breakout and on the last bar.
    ''' </summary>
    Friend Function indDarvasDalriza(ByVal oDP As INSDP, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bUseCloseTop As Boolean, ByVal bUseCloseBottom As Boolean, ByVal nConfirmsTop As Short, ByVal nConfirmsBottom As Short, ByRef afTop() As Single, ByRef afBottom() As Single, ByRef anTopIndexes() As Integer, ByRef anBottomIndexes() As Integer, ByRef abCompleteTopBox() As Boolean, ByRef abCompleteBottomBox() As Boolean) As Boolean
        Dim lEndRec As Integer, lRec As Integer, bBreakOutTop As Boolean

        If lStartRec < 0 Then Return Nothing

        If lNumRec > 0 Then
            lEndRec = lStartRec + lNumRec - 1
            ReDim afTop(lEndRec)
            ReDim afBottom(lEndRec)
            ReDim anTopIndexes(lEndRec)
            ReDim anBottomIndexes(lEndRec)
            ReDim abCompleteTopBox(lEndRec)
            ReDim abCompleteBottomBox(lEndRec)

            'start by looking for a bull market bar
            lRec = lStartRec
            bBreakOutTop = True
            While lRec < lEndRec
                If bBreakOutTop = True Then
                    lRec = GetBoxOffTops(oDP, lRec, lEndRec, bUseCloseTop, nConfirmsTop, afTop, afBottom, anTopIndexes, abCompleteTopBox, bBreakOutTop)
                Else
                    lRec = GetBoxOffBottoms(oDP, lRec, lEndRec, bUseCloseBottom, nConfirmsBottom, afTop, afBottom, anBottomIndexes, abCompleteBottomBox, bBreakOutTop)
                End If
            End While

            indDarvasDalriza = True
        End If

    End Function

    ''' <summary>
    ''' lRecsToProcess is the last index, not a count, and the search resets on lStartRec. After
    ''' confirmation, each bar gets the box and is tested for a breakout. A breakout marks the box
    ''' complete, sets the next direction and returns that bar.
    ''' </summary>
    Private Function GetBoxOffTops(ByVal oDP As INSDP, ByVal lStartRec As Integer, ByVal lRecsToProcess As Integer, ByVal bUseClose As Boolean, ByVal nNeededConfirms As Short, ByRef afTop() As Single, ByRef afBottom() As Single, ByRef anTopIndexes() As Integer, ByRef abCompleteTopBox() As Boolean, ByRef bBreakOutTop As Boolean) As Integer
        Dim lRec As Integer, fLTop As Single, fLBottom As Single, nLastTopIndex As Integer

        fLTop = 0
        fLBottom = 0

        For lRec = lStartRec To lRecsToProcess
            If BullBoxOffTops(oDP, lRec = lStartRec, lRec, nNeededConfirms, fLTop, fLBottom, nLastTopIndex) = True Then
                anTopIndexes(lRec) = nLastTopIndex
                afTop(lRec) = fLTop
                afBottom(lRec) = fLBottom

                If (bUseClose = True AndAlso ((oDP.Close(lRec) > fLTop) OrElse (oDP.Close(lRec) < fLBottom))) OrElse (bUseClose = False AndAlso ((oDP.High(lRec) > fLTop) OrElse (oDP.Low(lRec) < fLBottom))) Then
                    abCompleteTopBox(lRec) = True

                    ' When bUseClose is off, an outside bar that breaks both the top and the
                    ' bottom ends with False from the second test, so the bottom-based search
                    ' follows.
                    If (oDP.Close(lRec) > fLTop And bUseClose = True) OrElse (oDP.High(lRec) > fLTop And bUseClose = False) Then bBreakOutTop = True
                    If (oDP.Close(lRec) < fLBottom And bUseClose = True) OrElse (oDP.Low(lRec) < fLBottom And bUseClose = False) Then bBreakOutTop = False

                    Exit For
                Else
                    If lRec = lRecsToProcess Then
                        abCompleteTopBox(lRec) = True
                    End If
                End If
            Else
                ' At the last bar without a confirmation, the latest peak index is recorded.
                If lRec = lRecsToProcess Then
                    anTopIndexes(lRec) = nLastTopIndex
                    afTop(lRec) = fLTop
                End If
            End If
        Next

        Return lRec
    End Function

    ''' <summary>
    ''' Mirrors GetBoxOffTops, driven by BullBoxOffBottoms, and fills the bottom-index and
    ''' bottom-complete arrays instead.
    ''' </summary>
    Private Function GetBoxOffBottoms(ByVal oDP As INSDP, ByVal lStartRec As Integer, ByVal lRecsToProcess As Integer, ByVal bUseClose As Boolean, ByVal nNeededConfirms As Short, ByRef afTop() As Single, ByRef afBottom() As Single, ByRef anBottomIndexes() As Integer, ByRef abCompleteBottomBox() As Boolean, ByRef bBreakOutTop As Boolean) As Integer
        Dim lRec As Integer, fLTop As Single, fLBottom As Single, nLastBottomIndex As Integer

        fLTop = 0
        fLBottom = 0

        For lRec = lStartRec To lRecsToProcess
            If BullBoxOffBottoms(oDP, lRec = lStartRec, lRec, lRecsToProcess, nNeededConfirms, fLTop, fLBottom, nLastBottomIndex) = True Then
                anBottomIndexes(lRec) = nLastBottomIndex
                afTop(lRec) = fLTop
                afBottom(lRec) = fLBottom

                If (bUseClose = True AndAlso ((oDP.Close(lRec) > fLTop) OrElse (oDP.Close(lRec) < fLBottom))) OrElse (bUseClose = False AndAlso ((oDP.High(lRec) > fLTop) OrElse (oDP.Low(lRec) < fLBottom))) Then
                    abCompleteBottomBox(lRec) = True

                    If (oDP.Close(lRec) > fLTop And bUseClose = True) OrElse (oDP.High(lRec) > fLTop And bUseClose = False) Then bBreakOutTop = True
                    If (oDP.Close(lRec) < fLBottom And bUseClose = True) OrElse (oDP.Low(lRec) < fLBottom And bUseClose = False) Then bBreakOutTop = False

                    Exit For
                Else
                    If lRec = lRecsToProcess Then
                        abCompleteBottomBox(lRec) = True
                    End If
                End If
            Else
                ' Here fLBottom is the running trough, which BullBoxOffBottoms hands back on the
                ' last bar.
                If lRec = lRecsToProcess Then
                    anBottomIndexes(lRec) = nLastBottomIndex
                    afBottom(lRec) = fLBottom
                End If
            End If
        Next

        Return lRec
    End Function

    ''' <summary>
    ''' Takes one bar per call. A high at or above the peak returns the machine to state 1. Example
    ''' with the default of 3: highs 10, 12, 11, 11.5, 11.6 and 11.7, with the fifth and sixth lows
    ''' above the fourth, confirm on the sixth bar with top 12 and the fourth bar's low as bottom.
    ''' </summary>
    Private Function BullBoxOffTops(ByVal oDP As INSDP, ByVal bReset As Boolean, ByVal lIndex As Integer, ByVal nNeededConfirms As Short, ByRef fLTop As Single, ByRef fLBottom As Single, ByRef nLastTopIndex As Integer) As Boolean

        If bReset = True Then
            ' Resetting the state is enough, because the other fields are rewritten before they
            ' are read.
            mnBullBoxOffTopsState = 0
        End If

        Select Case mnBullBoxOffTopsState
            Case 0
                'set the max to the index's high
                mfBullMax = oDP.High(lIndex)
                mnBullBoxOffTopsState = 1

            Case 1
                If mfBullMax > oDP.High(lIndex) Then
                    'you are officially off the top as the next high is lower
                    mnBullBoxOffTopsState = 2
                Else
                    'no it was just going higher
                    mfBullMax = oDP.High(lIndex)
                End If

            Case 2
                If mfBullMax > oDP.High(lIndex) Then
                    'this is your lowest low point on the way back up
                    mnBullBoxOffTopsState = 3
                    mnBullMaxConfirms = 1
                    mfBullMin = oDP.Low(lIndex)
                Else
                    'oops, this was a second high
                    mfBullMax = oDP.High(lIndex)
                    mnBullBoxOffTopsState = 1
                End If

            Case 3
                If mfBullMax > oDP.High(lIndex) Then
                    If mfBullMin < oDP.Low(lIndex) Then
                        'you are on your way back up now
                        mnBullMaxConfirms = 2
                        mnBullBoxOffTopsState = 4
                    Else
                        'not so fast, you may have another lower low.
                        mfBullMin = oDP.Low(lIndex)
                    End If
                Else
                    'oops, back to square one you are looking for a new high
                    mfBullMax = oDP.High(lIndex)
                    mnBullBoxOffTopsState = 1
                End If

            Case 4
                If mfBullMax > oDP.High(lIndex) Then
                    If mfBullMin < oDP.Low(lIndex) Then
                        'you have confirmed this one
                        mnBullMaxConfirms += 1

                        ' The count is already 3 at the first comparison, so any nNeededConfirms
                        ' of 3 or less confirms on the first qualifying bar.
                        If mnBullMaxConfirms >= nNeededConfirms Then
                            mnBullBoxOffTopsState = 5
                            fLTop = mfBullMax
                            fLBottom = mfBullMin
                            Return True
                        End If
                    Else
                        'not so fast, you may have another lower low
                        mnBullBoxOffTopsState = 3
                        ' A lower low drops back to state 3 with a new bottom, and state 3 sets
                        ' the count back to 2 on the next qualifying bar.
                        mfBullMin = oDP.Low(lIndex)
                    End If
                Else
                    'oops, back to square one you are looking for a new high
                    mfBullMax = oDP.High(lIndex)
                    mnBullBoxOffTopsState = 1
                End If

            Case 5
                ' Once confirmed, every later call returns True until a reset, without rewriting
                ' fLTop or fLBottom.
                Return True
        End Select

        ' While the machine is in state 1, this follows the bar of the latest peak or the reset
        ' bar.
        If mnBullBoxOffTopsState = 1 Then nLastTopIndex = lIndex
        Return False
    End Function

    ''' <summary>
    ''' Mirrors BullBoxOffTops onto lows using the bear fields, with the rebound high as the top.
    ''' Without a confirmation it falls through and returns False.
    ''' </summary>
    Private Function BullBoxOffBottoms(ByVal oDP As INSDP, ByVal bReset As Boolean, ByVal lIndex As Integer, ByVal lRecsToProcess As Integer, ByVal nNeededConfirms As Short, ByRef fLTop As Single, ByRef fLBottom As Single, ByRef nLastBottomIndex As Integer) As Boolean

        If bReset = True Then
            mnBearBoxOffBottomsState = 0
        End If

        Select Case mnBearBoxOffBottomsState
            Case 0
                'set the min variables
                mfBearMin = oDP.Low(lIndex)
                mnBearBoxOffBottomsState = 1

            Case 1
                If mfBearMin < oDP.Low(lIndex) Then
                    'you are officially off the top as the low is low
                    mnBearBoxOffBottomsState = 2
                Else
                    'continue looking for the mark
                    mfBearMin = oDP.Low(lIndex)
                End If

            Case 2
                If mfBearMin < oDP.Low(lIndex) Then
                    mnBearBoxOffBottomsState = 3
                    mnBearMinState = 1
                    mfBearMax = oDP.High(lIndex)
                Else
                    'oops, this wasn't the low less was lower
                    mfBearMin = oDP.Low(lIndex)
                    mnBearBoxOffBottomsState = 1
                End If

            Case 3
                If mfBearMin < oDP.Low(lIndex) Then
                    If mfBearMax > oDP.High(lIndex) Then
                        'now you are headed back down the second highest high confirmed
                        mnBearBoxOffBottomsState = 4
                        mnBearMinState = 2
                    Else
                        'go ahead still hasn't confirmed wait for higher high
                        mfBearMax = oDP.High(lIndex)
                    End If
                Else
                    'back to square one you are looking for lower lows
                    mfBearMin = oDP.Low(lIndex)
                    mnBearBoxOffBottomsState = 1
                End If

            Case 4
                If mfBearMin < oDP.Low(lIndex) Then
                    If mfBearMax > oDP.High(lIndex) Then
                        mnBearMinState = mnBearMinState + 1
                        'if checked confirms
                        If mnBearMinState >= nNeededConfirms Then
                            mnBearBoxOffBottomsState = 5
                            fLTop = mfBearMax
                            fLBottom = mfBearMin
                            Return True
                        End If
                    Else
                        mnBearBoxOffBottomsState = 3
                        mfBearMax = oDP.High(lIndex)
                    End If
                Else
                    mfBearMin = oDP.Low(lIndex)
                    mnBearBoxOffBottomsState = 1
                End If

            Case 5
                Return True
        End Select

        If mnBearBoxOffBottomsState = 1 Then nLastBottomIndex = lIndex
        If lIndex = lRecsToProcess Then fLBottom = mfBearMin

    End Function


#End Region
End Module
