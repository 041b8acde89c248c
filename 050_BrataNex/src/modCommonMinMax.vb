Public Module modCommonMinMax
    ''' <summary>
    ''' Lowest finite Single, written over every entry that is not a kept extreme; callers treat
    ''' this value as dead.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.402823466E+38
    ''' <summary>
    ''' Tolerance so a slot holding FLT_FLOOR tests as dead even after widening to Double.
    ''' </summary>
    Private Const ALMOST_ZERO As Double = 0.000001 ' Not exact zero

    ' Find the maximums in a block of data, which contains a block of equal values at the top.
    ' ALL but the last value at the top will be set to the floor value.
    ' returns:  afDataHi, modified data.
    ' This algorithm is likely different than peeking from the center outwards. E.g. 5 equal values in a row,
    ' the first one is peaked, then 3 in the center are removed, then last is peaked.
    Public Sub FindMaximaFirstEq(ByRef afDataHi() As Single)
        Dim n As Integer
        Dim fCur As Double
        Dim nTopIdx As Integer
        Dim nBotIdx As Integer
        Dim nTopSlopIdx As Integer = -1
        Dim bTopSlopIdxIsBotIdx As Boolean = True
        Dim bInitialBotFlag As Boolean
        Dim nUBound As Integer

        ' The array needs at least one element, because afDataHi(n) is read after the skip loop.
        nUBound = UBound(afDataHi)

        ' Skip to past any initial equal value
        n = 0
        ' The loop stops at nUBound, so if every slot is dead the last one is still read as the
        ' start value.
        While n < nUBound AndAlso IsZero(afDataHi(n) - FLT_FLOOR)
            n += 1
        End While

        fCur = afDataHi(n)
        nBotIdx = n
        nTopIdx = n
        For n = n + 1 To nUBound
            If IsZero(afDataHi(n) - FLT_FLOOR) Then
                ' These is set to exactly FLT_FLOOR, so it's a dead value, don't use it.
            Else
                ' Read as a < fCur OrElse (a = fCur And flag): values on a falling run, or flat
                ' right after a fall, are never peaks.
                If afDataHi(n) < fCur OrElse afDataHi(n) = fCur And bTopSlopIdxIsBotIdx Then
                    If afDataHi(n) < fCur Then
                        nBotIdx = -1
                    End If
                    ' See a bottom
                    fCur = afDataHi(n)
                    ' fCur keeps the real value before the slot is overwritten, so later
                    ' comparisons never see the floor.
                    afDataHi(n) = FLT_FLOOR
                    nTopSlopIdx = -1
                    nTopIdx = n
                    bTopSlopIdxIsBotIdx = True
                Else
                    If afDataHi(n) = fCur Then
                        ' Remember the plateau's first index. It survives if the series then falls
                        ' (1,3,3,2 ends as floor,3,floor,floor) and is killed if it rises again.
                        If nTopSlopIdx = -1 Then nTopSlopIdx = n - 1
                        afDataHi(n) = FLT_FLOOR
                    Else
                        If nTopSlopIdx <> -1 Then
                            afDataHi(nTopSlopIdx) = FLT_FLOOR  'Kill last slope
                            nTopSlopIdx = -1
                        ElseIf (nBotIdx <> -1) Then
                            afDataHi(nBotIdx) = FLT_FLOOR
                            nBotIdx = -1
                        End If
                        fCur = afDataHi(n)  ' Can cause a two level in a row.
                        If bInitialBotFlag Then
                            bInitialBotFlag = False
                        Else
                            ' Rising past the previous top means that top was not a peak; with
                            ' 1,2,3 only the 3 survives.
                            afDataHi(nTopIdx) = FLT_FLOOR
                        End If
                    End If
                    ' New Top
                    nTopIdx = n
                    bTopSlopIdxIsBotIdx = False
                End If
            End If
        Next

        Return
    End Sub

    Public Sub FindMinimaFirstEq(ByRef afDataLo() As Single)
        FindMinimaFirstEq(afDataLo, UBound(afDataLo))
    End Sub

    ' Find the minimum in a slope of data, which contains a block of equal values at the bottom.
    ' if an equal block, ALL but the last value at the bottom will be set to floor.
    Public Sub FindMinimaFirstEq(ByRef afDataLo() As Single, ByVal nUBound As Integer)
        Dim n As Integer
        Dim fCur As Double
        Dim nTopIdx As Integer
        Dim nBotIdx As Integer
        Dim nBotSlopIdx As Integer = -1
        Dim bBotSlopIdxIsTopIdx As Boolean = True

        ' Skip to past any initial equal value
        n = 0
        While n < nUBound AndAlso IsZero(afDataLo(n) - FLT_FLOOR)
            n += 1
        End While

        fCur = afDataLo(n)
        nTopIdx = n
        nBotIdx = n
        For n = n + 1 To nUBound
            If IsZero(afDataLo(n) - FLT_FLOOR) Then
                ' These are set to exactly FLT_FLOOR, so it's a dead value, don't use it.
            Else

                ' Mirror of FindMaximaFirstEq: rising values, or flat right after a rise, are
                ' never troughs; 3,1,1,2 ends as floor,1,floor,floor.
                If afDataLo(n) > fCur OrElse afDataLo(n) = fCur And bBotSlopIdxIsTopIdx Then
                    ' See a top
                    If afDataLo(n) > fCur Then
                        nTopIdx = -1
                    End If
                    fCur = afDataLo(n)
                    afDataLo(n) = FLT_FLOOR
                    nBotSlopIdx = -1
                    nBotIdx = n
                    bBotSlopIdxIsTopIdx = True
                Else
                    If afDataLo(n) = fCur Then
                        If nBotSlopIdx = -1 Then
                            nBotSlopIdx = n - 1
                        End If
                        afDataLo(n) = FLT_FLOOR
                    Else
                        If nBotSlopIdx <> -1 Then
                            afDataLo(nBotSlopIdx) = FLT_FLOOR  'Kill last slop
                            nBotSlopIdx = -1
                        ElseIf nTopIdx <> -1 Then
                            afDataLo(nTopIdx) = FLT_FLOOR
                            nTopIdx = -1
                        End If
                        fCur = afDataLo(n)  ' Can cause a two in a row.
                        ' Falling below the previous bottom means that bottom was not a trough.
                        afDataLo(nBotIdx) = FLT_FLOOR
                    End If
                    ' New bottom
                    nBotIdx = n
                    bBotSlopIdxIsTopIdx = False
                End If
            End If
        Next
        Return
    End Sub

    Private Function IsZero(ByVal fArg As Double) As Boolean
        IsZero = Math.Abs(fArg) < ALMOST_ZERO
    End Function
End Module
