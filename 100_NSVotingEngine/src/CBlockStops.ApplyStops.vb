' Turns raw long and short entry signals into trades with stop-based exits, by running a
' per-record state machine over the signal array. The main ApplyStops walks records from nBeg to
' nEnd through pending entry, open position, pending exit and re-entry states. It fills one
' COrderStrategy per accepted trade and writes flag bits back into anSig. After each placed exit
' it calls ApplyReEntryRules to decide whether a new position is marked, and it hands the
' collected orders to CreateOrders. The second ApplyStops overload only marks entries and exits in
' anSig, reusing the same cached exit data and execution settings held in the class fields.
Option Strict Off
Option Explicit On

Partial Public Class CBlockStops
    Inherits CallaRo.CStrategyBlockBase

    ''' <summary>
    ''' Decides whether a new position may be opened at record nRec after an exit and, if so, marks
    ''' it in anSig; it returns True only when a marker was placed. nFirstEntryRec is the first
    ''' entry of the current trade chain and nNumReEntry counts the re-entries already made in it.
    ''' On success nReEntryRec and bReEntryLong receive the record and direction of the new
    ''' position. afOptParam(0) caps the count, afOptParam(1) caps the accumulated loss and
    ''' afOptParam(2) caps how many records may pass since the first entry.
    ''' </summary>
    Private Function ApplyReEntryRules(ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal afClose() As Single, ByVal oProfitData As CallaRo.IProfitData,
                                        ByVal bLong As Boolean, ByRef anSig() As Integer, ByVal nRec As Integer, ByVal nEnd As Integer, ByVal nFirstEntryRec As Integer,
                                        ByRef nReEntryRec As Integer, ByRef nNumReEntry As Integer, ByRef bReEntryLong As Boolean) As Boolean
        Dim tPS As PelviLix.modProfit.TypeProfitStats

        With mtReEntryExecution
            '---Check for exit
            If nRec > nEnd Then
                Return False
            End If
            '---Check for a valid ReEntry
            If .mnExecution = CBlockStops.enumReEntryExecution.enuNone _
                    OrElse nNumReEntry >= mtReEntryExecution.afOptParam(0) _
                    OrElse nRec - nFirstEntryRec >= mtReEntryExecution.afOptParam(2) _
                    OrElse (anSig(nRec) And 251658240) = 251658240 Then
                Return False
            Else
                ' On the chain's first record there are no trades to total, so the loss check is
                ' skipped.
                If nRec > nFirstEntryRec Then
                    '---Calculate stats of all trades since entry
                    tPS.Calculate(anSig, afClose, alTBO, nNumBarsPerYear, oProfitData, nFirstEntryRec, nRec - nFirstEntryRec + 1)

                    '---Open position not to exceed allowed overall loss
                    If -tPS.fTotalNet > mtReEntryExecution.afOptParam(1) Then
                        Return False
                    End If
                End If
                '---Set ReEntryRec
                nNumReEntry = nNumReEntry + 1
                nReEntryRec = nRec

                '---Place the marker in the signal array
                Select Case .mnExecution
                    ' Re-entering the same side clears the opposite direction bit, sets this
                    ' side's bit and adds the 2097152 flag.
                    Case CBlockStops.enumReEntryExecution.enuReEnter
                        If bLong Then
                            anSig(nReEntryRec) = (anSig(nReEntryRec) And Not 2) Or 1 Or 2097152
                        Else
                            anSig(nReEntryRec) = (anSig(nReEntryRec) And Not 1) Or 2 Or 2097152
                        End If
                        bReEntryLong = (bLong)

                    ' Reversing clears this side's bit and the 2097152 flag, sets the opposite bit
                    ' and adds the 4194304 flag, so bReEntryLong reports the opposite of bLong.
                    Case CBlockStops.enumReEntryExecution.enuReverse
                        If bLong Then
                            anSig(nReEntryRec) = (anSig(nReEntryRec) And Not 1 And Not 2097152) Or 2 Or 4194304
                        Else
                            anSig(nReEntryRec) = (anSig(nReEntryRec) And Not 2 And Not 2097152) Or 1 Or 4194304
                        End If
                        bReEntryLong = (bLong = False)
                    Case Else
                        ApplyReEntryRules = False
                        Exit Function
                End Select
                Return True
            End If

        End With
    End Function

    ''' <summary>
    ''' Builds the order list for records nBeg to nEnd and returns how many orders it holds. In
    ''' eSignalState, None finds an entry signal, the Pending states ask CalcEntryOrder to fill it,
    ''' and the In states find the exit through the cached exit calculator and TradeCalculate. The
    ''' PendingExit states ask CalcExitOrder to place that exit, and the ReEntry states consult
    ''' ApplyReEntryRules. Several states set nSig to a target record minus one, so the For loop's
    ''' increment lands on the record to handle in the new state.
    ''' </summary>
    Friend Function ApplyStops(ByVal oDP As CallaRo.CNSDPBase, ByVal anTBO() As Integer, ByVal afClose() As Single, ByVal nNumBarsPerYear As Integer,
                                ByVal tCommissions As CallaRo.TypeTradeCommissions,
                                ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef anSig() As Integer, ByVal anExitSig() As Integer,
                                ByVal nNumSig As Integer, ByRef aoOrders() As CallaRo.COrderStrategy, ByVal nBeg As Integer, ByVal nEnd As Integer,
                                ByVal bUseRepeatingSignals As Boolean, ByVal bAllTrades As Boolean, ByVal bMechanicalExits As Boolean, ByVal bOneOrderOnly As Boolean,
                                ByVal bCheckPendingSignals As Boolean) As Integer

        Dim oDPD As CallaRo.CNSDPBase
        Dim nSig As Integer
        Dim ltNextSignal As CallaRo.INSTradePeriodPC
        Dim ltPSTD As tPSTD
        Dim nNext As Integer
        Dim lNextSig As enuSignalState
        Dim fValue As Single
        Dim sLabel As String
        Dim fAdvise As Single
        Dim sLabel1 As String
        Dim nNextEntryRec As Integer
        Dim nNextExitRec As Integer
        Dim afOptParams() As Single
        Dim afDynamicOptParams() As Single
        Dim nNumOptParams As Integer
        Dim adEntryExecutionDate() As Date
        Dim nEntryExecutionRec As Integer
        Dim lEntryExecutionPeriod As Integer
        Dim nReEntryRec As Integer
        Dim nNumReEntry As Integer
        Dim bLong As Boolean
        Dim nPendEntryRec As Integer
        Dim bReEntryLong As Boolean
        Dim nExitRec As Integer
        Dim aszActionHistory() As String
        Dim afValueHistory() As Single
        Dim abLongHistory() As Boolean
        Dim nNumOrders As Integer

        Dim eSignalState As enuSignalState
        Dim enumEntryExecution As CBlockStops.enumEntryExecution
        Dim enumExitExecution As CBlockStops.enumExitExecution
        Dim nExit As Integer

        enumEntryExecution = mtEntryExecution.mnExecution
        enumExitExecution = mtExitExecution.mnExecution

        ' -1 matches no record, so the first entry signal is never mistaken for the one just
        ' handled.
        nPendEntryRec = -1
        nNumOrders = 0
        ' Starts with room for nNumSig orders; the loop grows the array whenever it fills.
        ReDim aoOrders(nNumSig - 1)
        lNextSig = enuSignalState.None

        '---If the data period has been calculated, clear the signals
        'that lie before the start of the base period data
        If oDP.Period.Calculated Then
            oDPD = oDP.GetDP(CallaRo.enuDPConfirmation.Current, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
            If Not oDPD Is Nothing Then
                If oDPD.NumRec > 0 Then
                    For nSig = nBeg To nEnd
                        If oDP.Date(nSig) < oDPD.Date(0) Then
                            anSig(nSig) = 0
                            nBeg = nSig + 1
                        Else
                            Exit For
                        End If
                    Next
                End If
            End If

        End If

        '---Convert the signal entry time into actual trade execution time based upon settings
        If mbUseEntries Then
            ' Execution time boundaries are only prepared for daily data; otherwise the arrays and
            ' periods passed to IsValidEntry stay unset.
            If oDP.Periodicity = CallaRo.enuPeriodicity.Daily Then
                GetEntryExecutionTimeBoundaryData(oDP, adEntryExecutionDate, ltNextSignal, nEntryExecutionRec, lEntryExecutionPeriod)
            End If
            If mtEntryExecution.mnExecution = CBlockStops.enumEntryExecution.enuMarketRange _
                        Or mtEntryExecution.mnExecution = CBlockStops.enumEntryExecution.enuLimitRange Then
                ' Range executions need their option parameters; if these cannot be obtained, 0 is
                ' returned before any record is scanned.
                If Not GetEntryExecutionData(oDP, afOptParams, afDynamicOptParams, nNumOptParams) Then Return 0
            End If
        End If

        '---Obtain exits
        nExit = GetCachedExits(oDP, nEnd)

        eSignalState = enuSignalState.None

        ' nSig is changed inside the loop; setting it to r - 1 makes the next pass handle record
        ' r, which is how states reprocess a record or jump ahead to an exit.
        For nSig = nBeg To nEnd
            Select Case eSignalState
                Case enuSignalState.None
                    ' Reset per trade chain: an nReEntryRec of -1 tells the ReEntry states to
                    ' anchor the chain at the entry record.
                    nNumReEntry = 0
                    nReEntryRec = -1
                    ' Bit 1 marks a long entry and bit 2 a short one, as the comments below state;
                    ' nPendEntryRec stops the record just used for a pending entry from being
                    ' picked up again.
                    If (anSig(nSig) And 1) <> 0 And nPendEntryRec <> nSig Then
                        '---Find the first long entry valid for trade
                        If IsValidEntry(True, nSig, oDP, adEntryExecutionDate, ltNextSignal, nEntryExecutionRec, lEntryExecutionPeriod) Then
                            nNextEntryRec = nSig
                            eSignalState = enuSignalState.PendingLong
                            nPendEntryRec = nSig
                            ' Stepping back one record lets PendingLong try the entry on this same
                            ' record, with a fresh order object in the next free slot.
                            nSig = nSig - 1
                            aoOrders(nNumOrders) = New CallaRo.COrderStrategy
                        Else
                            ' Subtracting 1 clears bit 1, which is known to be set here.
                            anSig(nSig) = anSig(nSig) - 1 'Invalidate the signal
                        End If
                    ElseIf (anSig(nSig) And 2) <> 0 And nPendEntryRec <> nSig Then
                        '--Find the first short entry valid for trade
                        If IsValidEntry(False, nSig, oDP, adEntryExecutionDate, ltNextSignal, nEntryExecutionRec, lEntryExecutionPeriod) Then
                            nNextEntryRec = nSig
                            eSignalState = enuSignalState.PendingShort
                            nPendEntryRec = nSig
                            nSig = nSig - 1
                            aoOrders(nNumOrders) = New CallaRo.COrderStrategy
                        Else
                            ' Subtracting 2 clears bit 2, which is known to be set here.
                            anSig(nSig) = anSig(nSig) - 2 'Invalidate the signal
                        End If
                    Else
                        ' Records with neither entry bit are wiped only when no order exists yet
                        ' or they lie after the last order's exit, so markers inside the latest
                        ' trade survive.
                        If nNumOrders <= 0 OrElse nSig > aoOrders(nNumOrders - 1).nExitRec Then
                            anSig(nSig) = 0
                        End If
                    End If
                Case enuSignalState.PendingLong
                    ' If CalcEntryOrder returns False the state stays PendingLong and the entry is
                    ' retried on the next record.
                    If CalcEntryOrder(True, oDP, afOptParams, afDynamicOptParams, nNumOptParams, anLongAdvisor, anSig,
                                        nSig, nSig, nEnd, nEnd, nNextEntryRec, nNextEntryRec,
                                        bMechanicalExits, enumEntryExecution, False, nSig, bLong, 0, aoOrders(nNumOrders)) Then
                        ' With a calculated period, an entry dated no later than the previous
                        ' order's exit overlaps it; the order is dropped without being counted and
                        ' its slot is reused.
                        If oDP.Period.Calculated AndAlso nNumOrders > 0 AndAlso aoOrders(nNumOrders).dEntryDate <= aoOrders(nNumOrders - 1).dExitDate Then
                            eSignalState = enuSignalState.None
                        Else
                            nNext = nSig
                            nNumOrders = nNumOrders + 1
                            ' bLong, as left by CalcEntryOrder, decides between holding the
                            ' position and closing it on this same record.
                            If bLong Then
                                eSignalState = enuSignalState.InLong
                                ' With entry execution 50331648 the record is handled again in the
                                ' InLong state so an exit can be found from it.
                                If aoOrders(nNumOrders - 1).nEntryExecution = 50331648 Then
                                    nSig = nSig - 1 'Need to reprocess this signal as entry so we can exit
                                End If
                            Else
                                ' Otherwise the order ends where it began: its exit fields point
                                ' at nSig, the record gets the 1048576 flag and scanning resumes
                                ' flat.
                                aoOrders(nNumOrders - 1).nExitRec = nSig
                                aoOrders(nNumOrders - 1).nSigExitRec = nSig
                                aoOrders(nNumOrders - 1).dSigExitDate = oDP.Date(nSig)
                                anSig(nSig) = anSig(nSig) Or 1048576
                                eSignalState = enuSignalState.None
                            End If
                        End If
                    End If
                Case enuSignalState.InLong
                    '---Find the exit for the trade
                    Call Cache_CalculateExit(nExit, ltPSTD, oDP, True, nNext, nEnd, aoOrders(nNumOrders - 1).fEntryValue, anLongAdvisor, anShortAdvisor)

                    '---Calculate the trade information
                    Call TradeCalculate(True, bUseRepeatingSignals, bAllTrades, _
                                  enumExitExecution,
                                         oDP, nEnd, nNext, nExitRec, ltPSTD, _
                                         fValue, sLabel, fAdvise, sLabel1, anSig, anExitSig, eSignalState, _
                                         aszActionHistory, afValueHistory, _
                                         abLongHistory)
                    ' Jumping to nExitRec - 1 makes the next pass run PendingExitLong on the exit
                    ' record found by TradeCalculate.
                    nSig = nExitRec - 1


                    ' When TradeCalculate leaves InShort in eSignalState, the exit reverses into a
                    ' short; this is kept in lNextSig as PendingShort so the ReEntry state can
                    ' start that entry after the exit order is placed.
                    lNextSig = DirectCast(IIf(eSignalState = enuSignalState.InShort, enuSignalState.PendingShort, enuSignalState.None), enuSignalState)
                    eSignalState = enuSignalState.PendingExitLong
                Case enuSignalState.PendingExitLong
                    ' The forced-exit argument is True when all bits of mask 496 are set on the
                    ' exit record. On a False result the state is kept and the exit is retried on
                    ' the next record.
                    If CalcExitOrder(True, enumExitExecution, oDP, anSig, nSig, nEnd, nExitRec, (anSig(nExitRec) And 496) = 496, fValue, sLabel, fAdvise, sLabel1,
                                        aszActionHistory, afValueHistory, abLongHistory, nNextExitRec, aoOrders(nNumOrders - 1)) Then
                        ' Scanning resumes on the record that CalcExitOrder returns in
                        ' nNextExitRec.
                        nSig = nNextExitRec - 1
                        ' With a calculated period, an order whose entry date falls after its exit
                        ' date is discarded by decrementing the count.
                        If oDP.Period.Calculated AndAlso nNumOrders > 0 AndAlso aoOrders(nNumOrders - 1).dEntryDate > aoOrders(nNumOrders - 1).dExitDate Then
                            nNumOrders = nNumOrders - 1
                        End If
                        eSignalState = enuSignalState.ReEntryLong
                        ' With bOneOrderOnly the scan stops after the first exit is placed.
                        If bOneOrderOnly Then Exit For
                    End If
                Case enuSignalState.ReEntryLong
                    ' The first ReEntry after a fresh entry anchors the chain at that entry
                    ' record; later rounds keep the anchor, so the window and loss limits span the
                    ' whole chain.
                    If nReEntryRec < 0 Then nReEntryRec = nNextEntryRec
                    ' On success nNextEntryRec becomes the current record; nSig is not stepped
                    ' back, and the new Pending state uses nNextEntryRec as the entry record.
                    If ApplyReEntryRules(anTBO, nNumBarsPerYear, afClose, oDP.ProfitData, True, anSig, nSig, nEnd, nReEntryRec, nNextEntryRec, nNumReEntry, bReEntryLong) Then
                        If bReEntryLong Then
                            eSignalState = enuSignalState.PendingLong
                        Else
                            eSignalState = enuSignalState.PendingShort
                        End If


                    Else
                        ' When a reversal is waiting, entry moves to the exit record and the loop
                        ' jumps there; otherwise the current record is redone in the lNextSig
                        ' state so its own signals are seen.
                        If lNextSig Then
                            '---Another pending history signal exists to reverse the entry
                            nNextEntryRec = nExitRec
                            nSig = nExitRec - 1
                        Else
                            nSig = nSig - 1
                        End If
                        eSignalState = lNextSig
                    End If
                    ' Either path into a Pending state needs a new order object in the next free
                    ' slot.
                    If eSignalState = enuSignalState.PendingShort OrElse eSignalState = enuSignalState.PendingLong Then
                        aoOrders(nNumOrders) = New CallaRo.COrderStrategy
                    End If

                Case enuSignalState.PendingShort
                    ' Short entry mirrors PendingLong with the short advisor; here too a True
                    ' bLong keeps the position open, as InShort.
                    If CalcEntryOrder(False, oDP, afOptParams, afDynamicOptParams, nNumOptParams, anShortAdvisor, anSig,
                                        nSig, nSig, nEnd, nEnd, nNextEntryRec, nNextEntryRec,
                                        bMechanicalExits, enumEntryExecution, False, nSig, bLong, 0, aoOrders(nNumOrders)) Then
                        If oDP.Period.Calculated AndAlso nNumOrders > 0 AndAlso aoOrders(nNumOrders).dEntryDate <= aoOrders(nNumOrders - 1).dExitDate Then
                            eSignalState = enuSignalState.None
                        Else
                            nNext = nSig
                            nNumOrders = nNumOrders + 1
                            If bLong Then
                                eSignalState = enuSignalState.InShort
                                If aoOrders(nNumOrders - 1).nEntryExecution = 50331648 Then
                                    nSig = nSig - 1 'Need to reprocess this signal as entry so we can exit
                                End If
                            Else
                                aoOrders(nNumOrders - 1).nExitRec = nSig
                                aoOrders(nNumOrders - 1).nSigExitRec = nSig
                                aoOrders(nNumOrders - 1).dSigExitDate = oDP.Date(nSig)
                                anSig(nSig) = anSig(nSig) Or 1048576
                                eSignalState = enuSignalState.None
                            End If
                        End If
                    End If
                ' Mirror of InLong for a short trade: a reversal into a long is kept in lNextSig
                ' as PendingLong.
                Case enuSignalState.InShort
                    Call Cache_CalculateExit(nExit, ltPSTD, oDP, False, nNext, nEnd, aoOrders(nNumOrders - 1).fEntryValue, anLongAdvisor, anShortAdvisor)
                    Call TradeCalculate(False, bUseRepeatingSignals, bAllTrades, _
                                    enumExitExecution,
                                 oDP, nEnd, nNext, nExitRec, ltPSTD, _
                                 fValue, sLabel, fAdvise, sLabel1, anSig, anExitSig, eSignalState, _
                                 aszActionHistory, afValueHistory, _
                                 abLongHistory)
                    nSig = nExitRec - 1
                    lNextSig = DirectCast(IIf(eSignalState = enuSignalState.InLong, enuSignalState.PendingLong, enuSignalState.None), enuSignalState)
                    eSignalState = enuSignalState.PendingExitShort
                Case enuSignalState.PendingExitShort
                    ' Mirror of PendingExitLong for a short position, leading to ReEntryShort.
                    If CalcExitOrder(False, enumExitExecution, oDP, anSig, nSig, nEnd, nExitRec, (anSig(nExitRec) And 496) = 496, fValue, sLabel, fAdvise, sLabel1, aszActionHistory, afValueHistory, abLongHistory, nNextExitRec, aoOrders(nNumOrders - 1)) Then
                        nSig = nNextExitRec - 1
                        If oDP.Period.Calculated AndAlso nNumOrders > 0 AndAlso aoOrders(nNumOrders - 1).dEntryDate > aoOrders(nNumOrders - 1).dExitDate Then
                            nNumOrders = nNumOrders - 1
                        End If
                        eSignalState = enuSignalState.ReEntryShort
                        If bOneOrderOnly Then Exit For
                    End If
                Case enuSignalState.ReEntryShort
                    If nReEntryRec < 0 Then nReEntryRec = nNextEntryRec
                    ' Mirror of ReEntryLong; with False, ApplyReEntryRules either re-enters short
                    ' or reverses to long.
                    If ApplyReEntryRules(anTBO, nNumBarsPerYear, afClose, oDP.ProfitData, False, anSig, nSig, nEnd, nReEntryRec, nNextEntryRec, nNumReEntry, bReEntryLong) Then
                        If bReEntryLong Then
                            eSignalState = enuSignalState.PendingLong
                        Else
                            eSignalState = enuSignalState.PendingShort
                        End If

                    Else
                        '---Obtain pending signal
                        If lNextSig Then
                            '---Pending Signal exists to reverse
                            nNextEntryRec = nExitRec
                            nSig = nExitRec - 1
                        Else
                            nSig = nSig - 1
                        End If

                        eSignalState = lNextSig
                    End If

                    If eSignalState = enuSignalState.PendingShort OrElse eSignalState = enuSignalState.PendingLong Then
                        aoOrders(nNumOrders) = New CallaRo.COrderStrategy
                    End If

            End Select
            ' Growth runs after every pass: with L orders filling L slots the array becomes 2L+1
            ' long, e.g. 4 orders in 4 slots grow to 9, so aoOrders(nNumOrders) always has a slot.
            If nNumOrders >= aoOrders.Length Then
                ReDim Preserve aoOrders(nNumOrders * 2)
            End If
        Next

        ' After the scan, a last trade that is still open or not yet placed is closed at nEnd,
        ' provided its entry lies within the range.
        If nNext <= nEnd And nNumOrders > 0 Then
            '---Force the end
            Select Case eSignalState
                Case enuSignalState.InLong
                    ' Only an order that has no exit execution yet is closed here.
                    If aoOrders(nNumOrders - 1).nExitExecution = 0 Then
                        ' For an entry execution other than 251658240 the exit is computed and
                        ' placed with the forced flag. For that value the order is simply closed
                        ' at nEnd and the record gets the 1048576 flag.
                        If aoOrders(nNumOrders - 1).nEntryExecution <> 251658240 Then
                            Call CalculateExit(nExit, ltPSTD, oDP, True, nNext, nEnd, aoOrders(nNumOrders - 1).fEntryValue, anLongAdvisor, anShortAdvisor)

                            '---Calculate the trade information
                            Call TradeCalculate(True, bUseRepeatingSignals, bAllTrades, _
                                          enumExitExecution,
                                         oDP, nEnd, nNext, nExitRec, ltPSTD, _
                                         fValue, sLabel, fAdvise, sLabel1, anSig, anExitSig, eSignalState, _
                                         aszActionHistory, afValueHistory, _
                                         abLongHistory)
                            ' nExitRec from TradeCalculate serves as both the start and the exit
                            ' record, and True forces the exit order.
                            Call CalcExitOrder(True, enumExitExecution, oDP, anSig, nExitRec, nEnd, nExitRec, True, _
                                                fValue, sLabel, fAdvise, sLabel1, aszActionHistory, afValueHistory, abLongHistory, nNextExitRec, _
                                                aoOrders(nNumOrders - 1))
                        Else
                            aoOrders(nNumOrders - 1).nExitRec = nEnd
                            aoOrders(nNumOrders - 1).nSigExitRec = nEnd
                            aoOrders(nNumOrders - 1).dSigExitDate = oDP.Date(nEnd)
                            anSig(nEnd) = anSig(nEnd) Or 1048576
                        End If
                    End If
                ' Same closing steps for a short position.
                Case enuSignalState.InShort
                    If aoOrders(nNumOrders - 1).nExitExecution = 0 Then
                        If aoOrders(nNumOrders - 1).nEntryExecution <> 251658240 Then
                            Call Cache_CalculateExit(nExit, ltPSTD, oDP, False, nNext, nEnd, aoOrders(nNumOrders - 1).fEntryValue, _
                                            anLongAdvisor, anShortAdvisor)
                            Call TradeCalculate(False, bUseRepeatingSignals, bAllTrades, _
                                          enumExitExecution,
                                         oDP, nEnd, nNext, nExitRec, ltPSTD, _
                                         fValue, sLabel, fAdvise, sLabel1, anSig, anExitSig, eSignalState, _
                                         aszActionHistory, afValueHistory, _
                                         abLongHistory)
                            Call CalcExitOrder(False, enumExitExecution, oDP, anSig, nExitRec, nEnd, nExitRec, True, _
                                                fValue, sLabel, fAdvise, sLabel1, aszActionHistory, afValueHistory, abLongHistory, nNextExitRec, _
                                                aoOrders(nNumOrders - 1))
                        Else
                            aoOrders(nNumOrders - 1).nExitRec = nEnd
                            aoOrders(nNumOrders - 1).nSigExitRec = nEnd
                            aoOrders(nNumOrders - 1).dSigExitDate = oDP.Date(nEnd)
                            anSig(nEnd) = anSig(nEnd) Or 1048576
                        End If
                    End If
                ' An exit already found but not yet placed is placed now with the forced flag.
                Case enuSignalState.PendingExitLong
                    Call CalcExitOrder(True, enumExitExecution, oDP, anSig, nExitRec, nEnd, nExitRec, True, _
                                       fValue, sLabel, fAdvise, sLabel1, aszActionHistory, afValueHistory, abLongHistory, nNextExitRec, _
                                       aoOrders(nNumOrders - 1))
                Case enuSignalState.PendingExitShort
                    Call CalcExitOrder(False, enumExitExecution, oDP, anSig, nExitRec, nEnd, nExitRec, True, _
                                      fValue, sLabel, fAdvise, sLabel1, aszActionHistory, afValueHistory, abLongHistory, nNextExitRec, aoOrders(nNumOrders - 1))
            End Select
        End If

        ' Trims the array to exactly nNumOrders entries; with no orders it becomes empty.
        If nNumOrders <> nNumSig Then
            ReDim Preserve aoOrders(nNumOrders - 1)
        End If

        If nNumOrders > 0 Then
            ' CreateOrders runs only once every entry and exit of the collected orders is known.
            Call CreateOrders(oDP, tCommissions, anTBO, nNumBarsPerYear, anSig, nNumOrders, aoOrders)

            ' Each trade plan item gets event None when its order's entry record has any bit of
            ' mask 14336 set, and Pending otherwise.
            If bCheckPendingSignals Then
                For nSig = 0 To nNumOrders - 1
                    For nPlan As Integer = 0 To aoOrders(nSig).aoOrderTradePlan.Length - 1
                        If (anSig(aoOrders(nSig).nSigEntryRec) And 14336) <> 0 Then
                            aoOrders(nSig).aoOrderTradePlan(nPlan).nOrderEvent = CallaRo.IOrder.enuOrderEvent.None
                        Else
                            aoOrders(nSig).aoOrderTradePlan(nPlan).nOrderEvent = CallaRo.IOrder.enuOrderEvent.Pending
                        End If
                    Next
                Next
            End If
        End If

        ApplyStops = nNumOrders
    End Function

    ''' <summary>
    ''' Simpler pass that only rewrites anSig: values of exactly 1 or 2 start a long or short trade,
    ''' and anything else met while flat is zeroed. Each trade's exit record gets a direction flag,
    ''' plus the opposite entry flag when TradeCalculate reverses the position. Returns True if any
    ''' entry was found. No orders are built and no re-entry rules apply.
    ''' </summary>
    Friend Function ApplyStops(ByVal oDP As CallaRo.CNSDPBase, ByRef anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short,
                                ByVal nNumSig As Integer, ByVal nBeg As Integer, ByVal nEnd As Integer, ByVal bUseRepeatingSignals As Boolean, ByVal bAllTrades As Boolean) _
                                            As Boolean
        Dim nSig As Integer
        Dim nSig1 As Integer
        Dim bFuture As Boolean
        Dim eSignalState As enuSignalState
        Dim nNextAdvisor As Integer,
            bFound As Boolean
        Dim ltPSTD As tPSTD
        Dim nNext As Integer
        Dim enumEntryExecution As CBlockStops.enumEntryExecution
        Dim enumExitExecution As CBlockStops.enumExitExecution


        enumEntryExecution = mtEntryExecution.mnExecution
        enumExitExecution = mtExitExecution.mnExecution

        bFuture = (oDP.SymbolType = CallaRo.enuSymbolType.Future)
        ' nNextAdvisor holds the cached exit handle that each exit calculation below receives.
        nNextAdvisor = GetCachedExits(oDP, nEnd)

        eSignalState = enuSignalState.None
        For nSig = nBeg To nEnd
            If eSignalState = enuSignalState.None Then
                '---Find the next entry point
                If anSig(nSig) = 1 Then
                    nNext = nSig
                    eSignalState = enuSignalState.InLong
                    ' 65537 is bit 1 plus the 65536 flag, and 131074 below is bit 2 plus the
                    ' 131072 flag.
                    anSig(nSig) = 65537
                    bFound = True
                ElseIf anSig(nSig) = 2 Then
                    nNext = nSig
                    eSignalState = enuSignalState.InShort
                    anSig(nSig) = 131074
                    bFound = True
                Else
                    anSig(nSig) = 0
                End If
            ElseIf eSignalState = enuSignalState.InLong Then
                '---Find the exit for the trade
                Call Cache_CalculateExit(nNextAdvisor, ltPSTD, oDP, True, nNext, nEnd, oDP.Close(nNext), anLongScore, anShortScore)
                '---Calculate the trade information
                Call TradeCalculate(True, bUseRepeatingSignals, bAllTrades, _
                                  enumExitExecution,
                                        oDP, nEnd, nNext, nSig1, ltPSTD, _
                                         , , , , anSig, Nothing, _
                                          eSignalState)
                '---Record the exit
                nSig = nSig1
                ' The loop continues after the exit record nSig1. That record gets the 262144
                ' flag, plus the 131072 short entry flag when TradeCalculate switched to InShort.
                anSig(nSig) = anSig(nSig) Or 262144
                If eSignalState = enuSignalState.InShort Then
                    anSig(nSig) = anSig(nSig) Or 131072
                End If
            ElseIf eSignalState = enuSignalState.InShort Then
                '---Find the exit for the trade
                Call Cache_CalculateExit(nNextAdvisor, ltPSTD, oDP, False, nNext, nEnd, oDP.Close(nNext), anLongScore, anShortScore)
                '---Calculate the trade information
                Call TradeCalculate(False, bUseRepeatingSignals, bAllTrades, _
                                  enumExitExecution,
                                         oDP, nEnd, nNext, nSig1, ltPSTD, _
                                         , , , , anSig, Nothing, _
                                                eSignalState)
                '---Record the exit
                nSig = nSig1
                ' Short exits get the 524288 flag, plus 65536 when the trade reversed into a long.
                anSig(nSig) = anSig(nSig) Or 524288
                If eSignalState = enuSignalState.InLong Then
                    anSig(nSig) = anSig(nSig) Or 65536
                End If
            End If
        Next

        ' A trade still open at the end goes through the exit calculator once more from its entry
        ' record; no exit flag is written here.
        If eSignalState = enuSignalState.InLong And nNext <= nEnd Then
            '---Close on end of period
            Call Cache_CalculateExit(nNextAdvisor, ltPSTD, oDP, True, nNext, nEnd, oDP.Close(nNext), anLongScore, anShortScore)
        ElseIf eSignalState = enuSignalState.InShort And nNext <= nEnd Then
            '---Close on end of period
            Call Cache_CalculateExit(nNextAdvisor, ltPSTD, oDP, False, nNext, nEnd, oDP.Close(nNext), anLongScore, anShortScore)
        End If

        ' bFound stays at its default of False when no record held exactly 1 or 2.
        ApplyStops = bFound
    End Function

End Class
