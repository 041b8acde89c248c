' Turns a strategy block's entry and exit signals into filled orders on a COrderStrategy, and
' tunes the re-entry parameters. Both CalcEntryOrder and CalcExitOrder handle a calculated period
' the same way: each record is mapped by close date onto the base-periodicity series from GetDP,
' and prices come from that series; otherwise oDP itself is used. Both call themselves with a
' Nothing argument to fill only the price fields for the configured mode. They then record the
' result as bit flags in anSig, which is how later calls see earlier ones; for example, range
' entries are skipped when CalcExitOrder's exit bits are present. IsValidEntry filters entries by
' direction and by intraday time window. PrepareReEntryExecution loads or optimizes re-entry
' parameters through OptimizeReEntry, which hands ReEntryOptimizator to an exhaustive optimizer as
' the callback that installs each candidate set.
Option Strict Off
Option Explicit On

Imports CallaRo.CDPUtils
Imports CallaRo.modMain
Imports PrilaVikStoreAPI.CDataStore
Imports PrilaVikStoreAPI.CDataStore.enuStopAttributes
Imports PelviLix.CStrategyBlockUtils

Partial Public Class CBlockStops
    Inherits CallaRo.CStrategyBlockBase

    ''' <summary>
    ''' Works out where and at what price an entry fills after a signal at nSigRec, for the mode in
    ''' nEntryExecution. It writes prices and dates into oOrder, and the chosen record and
    ''' order-type code into the ByRef arguments. It returns True when the entry executed, or when
    ''' it was forced through because the time limit or the data ran out; in both cases it also
    ''' clears the intervening signals and flags anSig at nEntryRec. afHighHigh and afLowLow are
    ''' read at nOrigSigRec, and the exit-bit test reads anSig at nOrigRec; everything else uses
    ''' nRec and nSigRec.
    ''' </summary>
    Private Function CalcEntryOrder(ByVal bLong As Boolean, _
                         ByVal oDP As CallaRo.CNSDPBase, _
                         ByVal afHighHigh() As Single, _
                         ByVal afLowLow() As Single, _
                         ByVal nTimeLimit As Integer, _
                         ByVal anScore() As Short, _
                         ByVal anSig() As Integer, _
                         ByVal nRec As Integer, _
                         ByVal nOrigRec As Integer, _
                         ByVal nEnd As Integer, _
                         ByVal nOrigEnd As Integer, _
                         ByVal nSigRec As Integer, _
                         ByVal nOrigSigRec As Integer, _
                         ByVal bMechanicalExits As Boolean, _
                         ByVal nEntryExecution As enumEntryExecution, _
                         ByVal bSetEntryPriceOnly As Boolean, _
                         ByRef nEntryRec As Integer, _
                         ByRef bExecuted As Boolean, _
                         ByRef nOrderType As Integer, _
                         ByRef oOrder As CallaRo.COrderStrategy) As Boolean


        ' Series that supplies prices: the base-periodicity series for a calculated period,
        ' otherwise oDP itself.
        Dim oDaily As CallaRo.CNSDPBase
        Dim oSource20xDP As CallaRo.COTDPBase
        Dim nDailyRec, X As Integer
        Dim fStopValue, fStopLevel As Single
        Dim nDailyTime, nDailyEnd, nDailyEntryRec, _
        nDailySigDateRec As Integer
        Dim dSigDate, dSrcDate As Date
        ' One-element argument array passed to GetDPCalculation in the enuSWLevel case.
        Dim fReverseValue(0) As Single
        Dim oSWLevel As CallaRo.CCalculationsBase
        Dim anSWLevelLong() As Integer
        Dim anSWLevelShort() As Integer
        Dim afSWLevelLongPrice() As Single
        Dim afSWLevelShortPrice() As Single
        Dim eEntryExecution1 As enumEntryExecution

        ' Set when the order cannot fill normally and has to be entered and closed at the end; it
        ' still counts as success in the return value.
        Dim bTimeLimitExpired As Boolean = False

        bExecuted = False

        ' On a calculated period every record used here is translated to the base series by close
        ' date, and any failed lookup abandons the order with False.
        If oDP.Period.Calculated Then
            oSource20xDP = oDP
            ' Acts only when nRec is not before the record MoveRecordToLastOfSameDate returns for
            ' it; otherwise nothing is done for this record.
            nDailyRec = MoveRecordToLastOfSameDate(oSource20xDP, nRec)
            If nRec < nDailyRec Then Return False

            oDaily = oDP.GetDP(CallaRo.enuDPConfirmation.None, _
                            oDP.Period.BasePeriodicity, _
                            oDP.Period.BaseCompression)
            If oDaily Is Nothing Then Return False

            ' The signal record is mapped the same way, so dSigDate is the close date of that
            ' record and nDailySigDateRec is its place in the base series.
            nDailyRec = MoveRecordToLastOfSameDate(oSource20xDP, nSigRec)
            If nDailyRec < 0 Then Return False

            dSigDate = oDP.CloseDate(nDailyRec)
            nDailySigDateRec = oDaily.FindRecordByDate(dSigDate)
            If nDailySigDateRec < 0 Then Return False
            If nDailySigDateRec > oDaily.NumRec - 1 Then Return False

            dSrcDate = oDP.CloseDate(nRec)
            nDailyTime = oDaily.FindRecordByDate(dSrcDate)
            If nDailyTime < 0 Then
                ' Should never happen, but does on Aug 12, 2004 for
                ' stocks only having intra-day stop data
                Return False
            End If

            ' nDailyEnd bounds every later base-series index derived from nEnd.
            nDailyEnd = oDaily.FindRecordByDate(oDP.CloseDate(nEnd))
            If nDailyEnd < 0 Then Return False


            ' The recursive call below passes anScore as Nothing so that it runs the configured
            ' mode. With a score array, a calculated period always goes through the
            ' enuMarketOnOpen case, which then dispatches on nEntryExecution itself.
            If anScore Is Nothing Then
                eEntryExecution1 = nEntryExecution
            Else
                eEntryExecution1 = enumEntryExecution.enuMarketOnOpen
            End If
        Else
            ' Without a calculated period the record numbers already index oDP, so they serve
            ' directly as base-series indexes.
            oDaily = oDP
            nDailyTime = nRec
            nDailySigDateRec = nSigRec
            eEntryExecution1 = nEntryExecution
            nDailyEnd = nEnd
        End If


        Select Case eEntryExecution1

            Case enumEntryExecution.enuMarketOnClose

                ' Example: nSigRec 10 with nEnd 10 gives 11 > 10, so the trade is entered and
                ' closed at nEnd; with nEnd 20 it enters at record 11. The second test catches a
                ' signal on the last base-series record, where there is no next day for the entry
                ' date.
                If nSigRec + 1 > nEnd OrElse nDailySigDateRec >= oDaily.NumRec - 1 Then
                    ' signal received in last bar or day only, cannot enter trades anymore starting today
                    ' (mechanical exit will be set below anyway)

                    nEntryRec = nEnd

                    ' Entry and exit dates both land on the last base record, and the exit price
                    ' is that record's close.
                    oOrder.dEntryDate = oDaily.Date(nDailyEnd)
                    oOrder.dExitDate = oDaily.Date(nDailyEnd)
                    oOrder.fExitValue = oDaily.Close(nDailyEnd)

                    nOrderType = &HF000000
                    bTimeLimitExpired = True

                Else
                    ' signal received in first or intermediate bar
                    nEntryRec = nSigRec + 1
                    ' The entry date is the next base record, while the price set below stays the
                    ' signal day's close.
                    oOrder.dEntryDate = oDaily.Date(nDailySigDateRec + 1)

                    nOrderType = &H3000000
                    bExecuted = True
                End If

                ' Both branches price the entry at the signal day's close, with the pair prices
                ' taken at that same close and date.
                oOrder.fEntryValue = oDaily.Close(nDailySigDateRec)
                oOrder.fEntryPairPrice1 = oDaily.PairPrice1(CallaRo.enuPrice.lClose, oDaily.Date(nDailySigDateRec))
                oOrder.fEntryPairPrice2 = oDaily.PairPrice2(CallaRo.enuPrice.lClose, oDaily.Date(nDailySigDateRec))

            Case enumEntryExecution.enuMarketOnOpen

                ' Enters on the bar after nRec; if nRec is already nEnd there is no next bar, so
                ' the trade is forced through at nEnd.
                If nRec + 1 > nEnd Then
                    nEntryRec = nEnd
                    nOrderType = &HF000000
                    bTimeLimitExpired = True
                Else
                    nEntryRec = nRec + 1
                    nOrderType = &H4000000
                    bExecuted = True
                End If


                ' For other modes on a calculated period, the recursive call in the Else branch
                ' does the pricing. With anScore Nothing and bSetEntryPriceOnly True, it runs that
                ' mode's case, fills only oOrder's entry fields and returns before anSig is
                ' touched. Its ByRef results go to throwaway literals, so nEntryRec, nOrderType
                ' and bExecuted keep the values set just above.
                If oDP.Period.Calculated Then
                    ' For on-open and on-close settings the fill is the base record after the
                    ' signal day, taken at its open or its close.
                    If nEntryExecution = enumEntryExecution.enuMarketOnOpen OrElse _
                            nEntryExecution = enumEntryExecution.enuMarketOnClose Then

                        nDailyEntryRec = nDailySigDateRec + 1

                        ' An index past nDailyEnd means the next day lies outside the range. The
                        ' entry is then clamped to the last day, marked as expired and closed at
                        ' that day's close.
                        If nDailyEntryRec < 0 Then
                            Return False
                        ElseIf nDailyEntryRec > nDailyEnd Then
                            nDailyEntryRec = nDailyEnd
                            bExecuted = False
                            bTimeLimitExpired = True
                        End If

                        If nEntryExecution = enumEntryExecution.enuMarketOnOpen Then
                            oOrder.fEntryValue = oDaily.Open(nDailyEntryRec)
                        Else
                            oOrder.fEntryValue = oDaily.Close(nDailyEntryRec)
                        End If
                        oOrder.dEntryDate = oDaily.Date(nDailyEntryRec)

                        If bTimeLimitExpired Then
                            oOrder.dExitDate = oDaily.Date(nDailyEnd)
                            oOrder.fExitValue = oDaily.Close(nDailyEnd)
                        End If
                        ' Pair prices are read at the same price field and date as the entry
                        ' value.
                        oOrder.fEntryPairPrice1 = oDaily.PairPrice1(If(nEntryExecution = enumEntryExecution.enuMarketOnOpen, CallaRo.enuPrice.lOpen, CallaRo.enuPrice.lClose), oDaily.Date(nDailyEntryRec))
                        oOrder.fEntryPairPrice2 = oDaily.PairPrice2(If(nEntryExecution = enumEntryExecution.enuMarketOnOpen, CallaRo.enuPrice.lOpen, CallaRo.enuPrice.lClose), oDaily.Date(nDailyEntryRec))
                    Else

                        ' reverse always in first bar
                        CalcEntryOrder(bLong, _
                                oDP, _
                                afHighHigh, _
                                afLowLow, _
                                nTimeLimit, _
                                Nothing, _
                                anSig, _
                                nRec, _
                                nOrigRec, _
                                nEnd, _
                                nOrigEnd, _
                                nSigRec, _
                                nOrigSigRec, _
                                bMechanicalExits, _
                                nEntryExecution, _
                                True, _
                                0, False, 0, oOrder)
                    End If

                Else

                    ' Without a calculated period, nEntryRec is nRec + 1 and indexes oDaily
                    ' directly.
                    nDailyEntryRec = nEntryRec
                    oOrder.fEntryValue = oDaily.Open(nDailyEntryRec)
                    oOrder.dEntryDate = oDaily.Date(nDailyEntryRec)

                    If bTimeLimitExpired Then
                        oOrder.dExitDate = oDaily.Date(nDailyEnd)
                        oOrder.fExitValue = oDaily.Close(nDailyEnd)
                    End If
                    oOrder.fEntryPairPrice1 = oDaily.PairPrice1(CallaRo.enuPrice.lOpen, oDaily.Date(nDailyEntryRec))
                    oOrder.fEntryPairPrice2 = oDaily.PairPrice2(CallaRo.enuPrice.lOpen, oDaily.Date(nDailyEntryRec))
                End If


            Case enumEntryExecution.enuMarketRange

                ' On the last bar no later bar can fill the stop, so the trade is forced through
                ' at nEnd. Otherwise the stop is tried only while anSig at nOrigRec has neither
                ' &H40000 nor &H80000 set; these are the bits CalcExitOrder ORs in for long and
                ' short exits.
                If nRec + 1 > nEnd Then
                    nEntryRec = nEnd
                    nOrderType = &HF000000
                    bTimeLimitExpired = True

                Else
                    ' signal received in bar and - mechanical exit - daily stop hit only
                    ' or both within same bar
                    If (anSig(nOrigRec) And &HC0000) = &H0 Then

                        ' The stop is tested on the bar after nRec, with nDailyTime capped at
                        ' nDailyEnd so the base index stays in range. nRec is a ByVal copy, so the
                        ' increment affects only this call, including the time-limit and end
                        ' checks below.
                        nRec = nRec + 1
                        nDailyTime = nDailyTime + 1
                        If nDailyTime > nDailyEnd Then nDailyTime = nDailyEnd

                        ' A long buys on a stop at the afHighHigh value of the original signal
                        ' record; a short sells at the afLowLow value.
                        If bLong Then
                            fStopLevel = afHighHigh(nOrigSigRec)
                        Else
                            fStopLevel = afLowLow(nOrigSigRec)
                        End If

                        ' CheckStopMarketOrder decides from the bar's open, high and low whether
                        ' the level was reached, and returns the fill price in fStopValue.
                        bExecuted = CheckStopMarketOrder(bLong, _
                                                         fStopLevel, _
                                                         oDaily.Open(nDailyTime), _
                                                         oDaily.High(nDailyTime), _
                                                         oDaily.Low(nDailyTime), _
                                                         fStopValue)
                        If bExecuted Then

                            nEntryRec = nRec
                            nOrderType = &H5000000

                            ' On a calculated period the fill is the open of the base record after
                            ' the tested one, and the order is rejected if that record does not
                            ' exist. Otherwise the fill is fStopValue on nEntryRec.
                            If oDP.Period.Calculated Then

                                nDailyEntryRec = nDailyTime + 1
                                If nDailyEntryRec < 0 OrElse _
                                        nDailyEntryRec >= oDaily.NumRec Then Return False

                                oOrder.fEntryValue = oDaily.Open(nDailyEntryRec)
                                oOrder.dEntryDate = oDaily.Date(nDailyEntryRec)
                            Else
                                oOrder.fEntryValue = fStopValue
                                oOrder.dEntryDate = oDaily.Date(nEntryRec)
                            End If

                        ElseIf nRec >= nEnd Or (nRec - nSigRec) >= nTimeLimit Then
                            ' Unfilled: once nRec reaches nEnd, or nTimeLimit bars have passed
                            ' since the signal, the order expires at nRec. Example: nSigRec 10,
                            ' nTimeLimit 3 and nRec 13 after the increment give 3 >= 3. Otherwise
                            ' both flags stay False.
                            nEntryRec = nRec
                            bTimeLimitExpired = True
                        End If
                    Else
                        ' An exit already flagged at nOrigRec blocks the entry.
                        bExecuted = False
                    End If
                End If

            Case enumEntryExecution.enuLimitRange

                ' Mirrors enuMarketRange with a limit order: a long buys at the afLowLow value, a
                ' short sells at the afHighHigh value, and a fill gets code &H6000000. Here nRec
                ' is advanced before the exit-bit test, so the end check after the Select also
                ' sees the advanced value when the entry is blocked.
                If nRec + 1 > nEnd Then
                    nEntryRec = nEnd
                    nOrderType = &HF000000
                    bTimeLimitExpired = True

                Else
                    nRec = nRec + 1
                    nDailyTime = nDailyTime + 1

                    If nDailyTime > nDailyEnd Then nDailyTime = nDailyEnd

                    If (anSig(nOrigRec) And &HC0000) = &H0 Then

                        If bLong Then
                            fStopLevel = afLowLow(nOrigSigRec)
                        Else
                            fStopLevel = afHighHigh(nOrigSigRec)
                        End If

                        ' CheckLimitOrder reports whether the limit level traded within the bar,
                        ' and returns the fill price in fStopValue.
                        bExecuted = CheckLimitOrder(bLong, _
                                                    fStopLevel, _
                                                    oDaily.Open(nDailyTime), _
                                                    oDaily.High(nDailyTime), _
                                                    oDaily.Low(nDailyTime), _
                                                    fStopValue)
                        If bExecuted Then

                            nEntryRec = nRec
                            nOrderType = &H6000000

                            If oDP.Period.Calculated Then

                                nDailyEntryRec = nDailyTime + 1
                                If nDailyEntryRec < 0 OrElse _
                                        nDailyEntryRec >= oDaily.NumRec Then Return False

                                oOrder.fEntryValue = oDaily.Open(nDailyEntryRec)
                                oOrder.dEntryDate = oDaily.Date(nDailyEntryRec)
                            Else
                                oOrder.fEntryValue = fStopValue
                                oOrder.dEntryDate = oDaily.Date(nEntryRec)
                            End If

                        ElseIf nRec >= nEnd Or _
                                (nRec - nSigRec) >= nTimeLimit Then
                            ' Same expiry rule as the stop entry: either the end of the range, or
                            ' nTimeLimit bars after nSigRec.
                            nEntryRec = nRec
                            bTimeLimitExpired = True
                        End If
                    Else
                        bExecuted = False
                    End If
                End If

            Case enumEntryExecution.enuSWLevel

                ' The level data comes from a DT calculation on the base series. Integer items 0
                ' and 2 are compared with 1 as per-record flags for longs and shorts; single items
                ' 1 and 3 hold the matching prices.
                oSWLevel = DirectCast(oDaily, CallaRo.COTDPBase).GetDPCalculation( _
                                CallaRo.enuDPCalculationType.enuDTCalc, _
                                CallaRo.enuTerm.Daily, _
                                fReverseValue)
                anSWLevelLong = oSWLevel.ArrayIntegerData(0)
                afSWLevelLongPrice = oSWLevel.ArraySingleData(1)
                anSWLevelShort = oSWLevel.ArrayIntegerData(2)
                afSWLevelShortPrice = oSWLevel.ArraySingleData(3)

                ' A level flagged 1 at nSigRec whose price lies inside the signal day's low-high
                ' range fills at that price, or at the next base open on a calculated period.
                ' Otherwise the entry falls back to the signal day's close. Example: a level of
                ' 50.0 against a range of 49.2 to 51.0 fills at 50.0, while a level of 52.0 falls
                ' back to the close.
                If bLong Then
                    If anSWLevelLong(nSigRec) = 1 And _
                            afSWLevelLongPrice(nSigRec) <= oDaily.High(nDailySigDateRec) And _
                            afSWLevelLongPrice(nSigRec) >= oDaily.Low(nDailySigDateRec) Then

                        If oDP.Period.Calculated Then
                            nDailyEntryRec = nDailyTime + 1
                            If nDailyEntryRec < 0 OrElse _
                                    nDailyEntryRec >= oDaily.NumRec Then Return False
                            oOrder.fEntryValue = oDaily.Open(nDailyEntryRec)
                            oOrder.dEntryDate = oDaily.Date(nDailyEntryRec)
                        Else
                            ' Without a calculated period, nSigRec and nDailySigDateRec are the
                            ' same index, so the level arrays and oDaily line up.
                            oOrder.fEntryValue = afSWLevelLongPrice(nSigRec)
                            oOrder.dEntryDate = oDaily.Date(nSigRec)
                        End If
                    Else
                        oOrder.fEntryValue = oDaily.Close(nDailySigDateRec)
                        oOrder.dEntryDate = oDaily.Date(nDailySigDateRec)
                    End If

                Else
                    If anSWLevelShort(nSigRec) = 1 And _
                            afSWLevelShortPrice(nSigRec) <= oDaily.High(nDailySigDateRec) And _
                            afSWLevelShortPrice(nSigRec) >= oDaily.Low(nDailySigDateRec) Then

                        If oDP.Period.Calculated Then
                            nDailyEntryRec = nDailyTime + 1
                            If nDailyEntryRec < 0 OrElse _
                                    nDailyEntryRec >= oDaily.NumRec Then Return False
                            oOrder.fEntryValue = oDaily.Open(nDailyEntryRec)
                            oOrder.dEntryDate = oDaily.Date(nDailyEntryRec)
                        Else
                            oOrder.fEntryValue = afSWLevelShortPrice(nSigRec)
                            oOrder.dEntryDate = oDaily.Date(nSigRec)
                        End If
                    Else
                        oOrder.fEntryValue = oDaily.Close(nDailySigDateRec)
                        oOrder.dEntryDate = oDaily.Date(nDailySigDateRec)
                    End If
                End If

                ' This mode always executes on the signal record itself, so the clearing loop
                ' below runs over no records and only the flag test at nEntryRec applies.
                nOrderType = &H3000000
                nEntryRec = nSigRec
                bExecuted = True

            Case Else
                ' no mechanical stop or set stops exit first day does not make any sense
                Return False
        End Select

        ' The recursive price-only call returns here, leaving anSig, nEntryRec and the order's
        ' bookkeeping fields unchanged.
        If bSetEntryPriceOnly Then
            Return bExecuted
        End If

        ' An unfilled entry that has reached nEnd is priced at nDailyTime's close and given code
        ' &HF000000. This alone does not make the function return True.
        If bExecuted = False And nRec >= nEnd Then
            ' daily trades not yet closed, this is the last bar for the daily trade. On
            ' this bar, daily trades are mechanically exited
            nEntryRec = nEnd
            nOrderType = &HF000000

            oOrder.fEntryValue = oDaily.Close(nDailyTime)
            oOrder.dEntryDate = oDaily.Date(nDailyTime)
            oOrder.fEntryPairPrice1 = oDaily.PairPrice1(CallaRo.enuPrice.lClose, oDaily.Date(nDailyTime))
            oOrder.fEntryPairPrice2 = oDaily.PairPrice2(CallaRo.enuPrice.lClose, oDaily.Date(nDailyTime))

        End If

        ' Executed and expired entries are recorded the same way. Example: nSigRec 10 with
        ' nEntryRec 13 zeroes records 11 to 13; when nEntryRec equals nSigRec the loop runs over
        ' no records.
        If bExecuted Or bTimeLimitExpired Then
            ' clear all signals in bars between the signal and the execution bar
            For X = nSigRec + 1 To nEntryRec
                anSig(X) = 0
            Next X

            ' After the loop the entry record is zero unless it is the signal record, so this test
            ' only matters when nEntryRec equals nSigRec: any existing bit of &HF0000 there is
            ' kept and no entry bits are added. Longs get &H10000 and shorts &H20000, combined
            ' with the order-type code.
            If (anSig(nEntryRec) And &HF0000) = &H0 Then
                If bLong Then
                    anSig(nEntryRec) = anSig(nEntryRec) Or &H10000 Or nOrderType
                Else
                    anSig(nEntryRec) = anSig(nEntryRec) Or &H20000 Or nOrderType
                End If
            End If


            If Not anScore Is Nothing Then
                ' The score is copied only when nSigRec lies inside the array.
                If anScore.Length > nSigRec Then oOrder.nADV = anScore(nSigRec)
            End If

            oOrder.sSource = Me.msUniqueID
            oOrder.bLong = bLong
            ' This is not the signal that was generated by the daily chart but the last time
            ' the charts were in sync at the EOD bar
            oOrder.nSigEntryRec = nSigRec
            ' The signal date comes from oDP, not from the base series.
            oOrder.dSigEntryDate = oDP.Date(nSigRec)
            oOrder.nSigEntryMask = anSig(nSigRec)
            oOrder.nEntryRec = nEntryRec

            ' Close executions always report &H3000000, even when the trade expired with &HF000000
            ' written into anSig.
            If eEntryExecution1 = enumEntryExecution.enuMarketOnClose Then
                oOrder.nEntryExecution = &H3000000
            Else
                oOrder.nEntryExecution = nOrderType
            End If

            ' set mechanical sell on same bar
            If bTimeLimitExpired Then
                ' With Option Strict Off the masked value converts to Boolean, so either &H10000
                ' or &H20000 at nEntryRec passes the test. An expired entry then also gets &H1000
                ' or &H2000, by direction, plus &H100000.
                If (anSig(nEntryRec) And &H30000) Then
                    If bLong Then
                        anSig(nEntryRec) = anSig(nEntryRec) Or &H1000
                    Else
                        anSig(nEntryRec) = anSig(nEntryRec) Or &H2000
                    End If
                    anSig(nEntryRec) = anSig(nEntryRec) Or &H100000
                End If
            End If
            ' nEntryMask is read after all the bit changes, so it matches anSig.
            oOrder.nEntryMask = anSig(nEntryRec)

            ' Pair-trader series skip margin and exchange-rate data. The entry record and price
            ' are passed as both the entry and the exit arguments of ProfitData.Calculate, and its
            ' Margin and ExchangeRate are then copied. On a calculated period the signal day's
            ' base record is used.
            If oDaily.IsPairTrader = False Then
                If oDP.Period.Calculated Then
                    nDailyEntryRec = nDailySigDateRec
                    If nDailyEntryRec < 0 Then Return False
                Else
                    nDailyEntryRec = nEntryRec
                End If
                oDaily.ProfitData.Calculate(nDailyEntryRec, oOrder.fEntryValue, _
                                            nDailyEntryRec, oOrder.fEntryValue)

                oOrder.fMargin = oDaily.ProfitData.Margin
                oOrder.fEntryExchangeRate = oDaily.ProfitData.ExchangeRate
            End If
        End If

        ' Set on every path that reaches here, including entries that neither executed nor
        ' expired.
        oOrder.bMechanical = MechanicalExits()

        Return (bExecuted Or bTimeLimitExpired)

    End Function

    ''' <summary>
    ''' Decides whether an entry at nEntryRec is allowed. With mbUseEntries False everything passes.
    ''' Otherwise the direction must be one that mnEnterTrades permits, and on intraday data the bar
    ''' time must lie at least nMinsAfterOpen after the session open and at least nMinsBeforeClose
    ''' before the close. A zero offset leaves that side open. The ByRef arguments are only read.
    ''' </summary>
    Private Function IsValidEntry(ByVal bLong As Boolean, _
                                  ByVal nEntryRec As Integer, _
                                  ByVal oDP As CallaRo.CNSDPBase, _
                                  ByRef adDate() As Date, _
                                  ByRef oTP As CallaRo.INSTradePeriodPC, _
                                  ByRef nMinsAfterOpen As Integer, _
                                  ByRef nMinsBeforeClose As Integer) As Boolean
        ' Nothing gives Date.MinValue here, so an unset start never rejects a bar.
        Dim dValidStart As Date = Nothing
        Dim dValidEnd As Date = Date.MaxValue
        Dim bLongOK As Boolean

        If Not mbUseEntries Then Return True

        ' True when the direction matches: longs need enuBoth or enuLongs, shorts need enuBoth or
        ' enuShorts.
        bLongOK = (bLong AndAlso (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth _
                                    Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuLongs)) _
                            Or (Not bLong AndAlso (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth _
                                    Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuShorts))
        If Not bLongOK Then Return False


        ' The time window applies only to intraday series.
        If oDP.Periodicity <> CallaRo.enuPeriodicity.lIntraday Then Return True
        If nMinsAfterOpen = 0 And nMinsBeforeClose = 0 Then Return True

        If nMinsAfterOpen <> 0 Then
            ' Example: if MakeOpenDate gives 09:30 and nMinsAfterOpen is 15, bars before 09:45 are
            ' rejected; a close of 16:00 with nMinsBeforeClose 10 rejects bars after 15:50.
            dValidStart = oTP.MakeOpenDate(adDate(nEntryRec))
            dValidStart = dValidStart.AddMinutes(nMinsAfterOpen)
        End If
        If nMinsBeforeClose <> 0 Then
            dValidEnd = oTP.MakeCloseDate(adDate(nEntryRec))
            dValidEnd = dValidEnd.AddMinutes(0 - nMinsBeforeClose)
        End If

        ' Both bounds are inclusive.
        Return (adDate(nEntryRec) >= dValidStart _
                    And adDate(nEntryRec) <= dValidEnd)

    End Function

    ''' <summary>
    ''' Decides whether and where the open position exits for the mode in nExecution, writing the
    ''' exit price, date and pair prices into oOrder and the exit record into nExitRec. With
    ''' bEndOfData the mode is skipped and the position is closed at the last record's close. Unless
    ''' anSig is Nothing, the exit is then recorded in anSig and oOrder, including the exchange
    ''' rate. Returns True only when the mode created an exit order; an end-of-data close alone
    ''' returns False.
    ''' </summary>
    Private Function CalcExitOrder(ByVal bLong As Boolean, _
                                   ByVal nExecution As enumExitExecution, _
                                   ByVal oDP As CallaRo.CNSDPBase, _
                                   ByVal anSig() As Integer, _
                                   ByVal nRec As Integer, _
                                   ByVal nEnd As Integer, _
                                   ByVal nSigRec As Integer, _
                                   ByVal bEndOfData As Boolean, _
                                   ByRef fLossLevel As Single, _
                                   ByRef sLossStop As String, _
                                   ByRef fProfitLevel As Single, _
                                   ByRef sProfitStop As String, _
                                   ByVal asStops() As String, _
                                   ByVal afStopLevels() As Single, _
                                   ByVal abStopActive() As Boolean, _
                                   ByRef nExitRec As Integer, _
                                   ByRef oOrder As CallaRo.COrderStrategy) As Boolean

        Dim oDaily As CallaRo.CNSDPBase
        Dim oSource20xDP As CallaRo.COTDPBase
        Dim dSrcSigDate, dSrcDate, dEndDate As Date
        Dim nDailyRec, nDailySigRec, nDailyEnd, nDailyExitRec, _
        nDailySigDateRec As Integer
        Dim nOrderType As Integer
        Dim X As Integer
        Dim nReversalExitRec As Integer
        Dim fStopValue As Single
        Dim bExitOrderCreated As Boolean
        Dim nExitExecution1 As enumExitExecution

        ' A calculated period maps records by close date to the base series, as CalcEntryOrder
        ' does. The first test uses nDailySigDateRec for nRec: unless at end of data, nothing is
        ' done when nRec is before the record MoveRecordToLastOfSameDate returns, or when that
        ' record is nEnd.
        If oDP.Period.Calculated Then
            oSource20xDP = oDP
            nDailySigDateRec = MoveRecordToLastOfSameDate(oSource20xDP, nRec)
            If (nRec < nDailySigDateRec OrElse nDailySigDateRec = nEnd) _
                                                        AndAlso bEndOfData = False Then
                Return False
            End If

            oDaily = oDP.GetDP(CallaRo.enuDPConfirmation.None, _
                            oDP.Period.BasePeriodicity, _
                            oDP.Period.BaseCompression)

            If oDaily Is Nothing Then Return False

            ' From here on nDailySigDateRec refers to the signal, and nDailySigRec is its position
            ' in the base series.
            nDailySigDateRec = MoveRecordToLastOfSameDate(oSource20xDP, nSigRec)
            If nDailySigDateRec < 0 Then Return False

            dSrcSigDate = oDP.CloseDate(nDailySigDateRec)
            nDailySigRec = oDaily.FindRecordByDate(dSrcSigDate)
            If nDailySigRec < 0 Then Return False
            If nDailySigRec > oDaily.NumRec - 1 Then Return False


            dSrcDate = oDP.CloseDate(nRec)
            nDailyRec = oDaily.FindRecordByDate(dSrcDate)

            dEndDate = oDP.CloseDate(nEnd)
            nDailyEnd = oDaily.FindRecordByDate(dEndDate)

            If nDailyRec < 0 Then Return False
            If nDailySigRec < 0 Then Return False
            If nDailyEnd < 0 Then Return False

            ' A call with a signal array always uses enuMarketOnOpen on a calculated period; the
            ' recursive call passes anSig as Nothing so that it runs the configured mode.
            If anSig Is Nothing Then
                nExitExecution1 = nExecution
            Else
                nExitExecution1 = enumExitExecution.enuMarketOnOpen
            End If

        Else
            ' Record numbers index oDP directly.
            oDaily = oDP
            nDailyRec = nRec
            nDailyEnd = nEnd
            nDailySigRec = nSigRec
            nExitExecution1 = nExecution
        End If

        ' At end of data no mode is evaluated; only the close at the last record, further down,
        ' applies.
        If bEndOfData = False Then
            Select Case nExitExecution1
                Case enumExitExecution.enuMarketOnClose

                    ' Exits at the signal day's close, on the signal record itself.
                    oOrder.fExitValue = oDaily.Close(nDailySigRec)
                    oOrder.dExitDate = oDaily.Date(nDailySigRec)
                    oOrder.fExitPairPrice1 = oDaily.PairPrice1(CallaRo.enuPrice.lClose, oDaily.Date(nDailySigRec))
                    oOrder.fExitPairPrice2 = oDaily.PairPrice2(CallaRo.enuPrice.lClose, oDaily.Date(nDailySigRec))

                    nOrderType = &H3000000
                    nExitRec = nSigRec
                    bExitOrderCreated = True


                Case enumExitExecution.enuMarketReversal

                    ' Priced exactly like enuMarketOnClose.
                    oOrder.fExitValue = oDaily.Close(nDailySigRec)
                    oOrder.dExitDate = oDaily.Date(nDailySigRec)
                    oOrder.fExitPairPrice1 = oDaily.PairPrice1(CallaRo.enuPrice.lClose, oDaily.Date(nDailySigRec))
                    oOrder.fExitPairPrice2 = oDaily.PairPrice2(CallaRo.enuPrice.lClose, oDaily.Date(nDailySigRec))

                    nOrderType = &H3000000
                    nExitRec = nSigRec

                    bExitOrderCreated = True

                Case enumExitExecution.enuMarketOnCloseThruStop
                    ' Needs a bar after nRec; without one no order is created.
                    If nRec + 1 > nEnd Then Exit Select


                    ' The exit record is the next bar, yet the price and date are the signal day's
                    ' close. On a calculated period nDailyExitRec only serves to reject the order
                    ' when the next base record does not exist.
                    nExitRec = nRec + 1
                    nOrderType = &H3000000
                    If oDP.Period.Calculated Then
                        nDailyExitRec = nDailySigRec + 1
                        If nDailyExitRec < 0 OrElse _
                                nDailyExitRec >= oDaily.NumRec Then Return False
                    Else
                        nDailyExitRec = nExitRec
                    End If

                    oOrder.fExitValue = oDaily.Close(nDailySigRec)
                    oOrder.dExitDate = oDaily.Date(nDailySigRec)
                    oOrder.fExitPairPrice1 = oDaily.PairPrice1(CallaRo.enuPrice.lClose, oDaily.Date(nDailySigRec))
                    oOrder.fExitPairPrice2 = oDaily.PairPrice2(CallaRo.enuPrice.lClose, oDaily.Date(nDailySigRec))
                    bExitOrderCreated = True

                Case enumExitExecution.enuMarketOnOpen

                    ' No next bar means no order.
                    If nRec + 1 > nEnd Then Exit Select

                    nExitRec = nRec + 1

                    nOrderType = &H4000000

                    If oDP.Period.Calculated Then

                        ' For an on-open setting the exit is the open of the base record after the
                        ' signal day.
                        If nExecution = enumExitExecution.enuMarketOnOpen Then

                            nDailyExitRec = nDailySigRec + 1
                            If nDailyExitRec < 0 OrElse _
                                    nDailyExitRec >= oDaily.NumRec Then Return False

                            oOrder.fExitValue = oDaily.Open(nDailyExitRec)
                            oOrder.dExitDate = oDaily.Date(nDailyExitRec)
                            oOrder.fExitPairPrice1 = oDaily.PairPrice1(CallaRo.enuPrice.lOpen, oDaily.Date(nDailyExitRec))
                            oOrder.fExitPairPrice2 = oDaily.PairPrice2(CallaRo.enuPrice.lOpen, oDaily.Date(nDailyExitRec))
                        Else
                            ' reverse always in first bar

                            If CalcExitOrder(bLong, _
                                                nExecution, _
                                                oDP, _
                                                Nothing, _
                                                nRec, _
                                                nEnd, _
                                                nSigRec, _
                                                bEndOfData, _
                                                fLossLevel, sLossStop, fProfitLevel, sProfitStop, _
                                                asStops, afStopLevels, abStopActive, nReversalExitRec, oOrder) = False Then Return False
                            ' The recursive call above, with anSig Nothing, runs the configured
                            ' mode, fills oOrder's exit prices and returns at the Nothing check
                            ' below without touching signals. Its exit record replaces nExitRec
                            ' only for the reversal and on-close modes.
                            If nExecution = enumExitExecution.enuMarketReversal OrElse _
                                        nExecution = enumExitExecution.enuMarketOnClose Then
                                nExitRec = nReversalExitRec
                            End If
                        End If
                    Else
                        nDailyExitRec = nExitRec

                        oOrder.fExitValue = oDaily.Open(nDailyExitRec)
                        oOrder.dExitDate = oDaily.Date(nDailyExitRec)
                        oOrder.fExitPairPrice1 = oDaily.PairPrice1(CallaRo.enuPrice.lOpen, oDaily.Date(nDailyExitRec))
                        oOrder.fExitPairPrice2 = oDaily.PairPrice2(CallaRo.enuPrice.lOpen, oDaily.Date(nDailyExitRec))
                    End If

                    bExitOrderCreated = True

                Case enumExitExecution.enuStopMarket

                    ' Runs only when at least one stop name is given. The protective stop is
                    ' checked first, and the profit stop only if the protective stop created no
                    ' order. Both are tested on oDP's bar nRec with the direction flipped, so a
                    ' long exits through a sell order.
                    If sLossStop.Length <> 0 Or sProfitStop.Length <> 0 Then
                        If sLossStop.Length > 0 Then
                            ' Protective Stop

                            If fLossLevel > 0 Then
                                ' A positive level is a price stop; a fill gets code &H1000000.
                                bExitOrderCreated = CheckStopMarketOrder(Not bLong, fLossLevel, _
                                                       oDP.Open(nRec), oDP.High(nRec), _
                                                       oDP.Low(nRec), fStopValue)
                                If bExitOrderCreated Then
                                    nOrderType = &H1000000

                                    ' On a calculated period the exit is the open of the base
                                    ' record after nDailyRec; otherwise it is the stop fill price
                                    ' on nRec itself.
                                    If oDP.Period.Calculated Then
                                        nDailyExitRec = nDailyRec + 1
                                        If nDailyExitRec < 0 Then Return False
                                        If nDailyExitRec >= oDaily.NumRec Then Return False

                                        oOrder.fExitValue = oDaily.Open(nDailyExitRec)
                                        oOrder.dExitDate = oDaily.Date(nDailyExitRec)
                                    Else
                                        nExitRec = nRec
                                        oOrder.fExitValue = fStopValue
                                        oOrder.dExitDate = oDaily.Date(nExitRec)
                                    End If
                                End If
                            Else
                                ' A level of zero or below exits at the next bar's open instead,
                                ' with code &H4000000.
                                If nRec + 1 > nEnd Then
                                    ' no stop exit price or exit order if right on the last bar
                                    ' Reason: it might not be possible to enter the trade at all
                                Else
                                    nExitRec = nRec + 1
                                    nOrderType = &H4000000

                                    If oDP.Period.Calculated Then
                                        nDailyExitRec = nDailyRec + 1
                                        If nDailyExitRec < 0 OrElse _
                                                nDailyExitRec >= oDaily.NumRec Then Return False
                                    Else
                                        nDailyExitRec = nExitRec
                                    End If

                                    oOrder.fExitValue = oDaily.Open(nDailyExitRec)
                                    oOrder.dExitDate = oDaily.Date(nDailyExitRec)
                                    oOrder.fExitPairPrice1 = oDaily.PairPrice1(CallaRo.enuPrice.lOpen, oDaily.Date(nDailyExitRec))
                                    oOrder.fExitPairPrice2 = oDaily.PairPrice2(CallaRo.enuPrice.lOpen, oDaily.Date(nDailyExitRec))
                                    bExitOrderCreated = True

                                End If
                            End If
                        End If

                        ' Checked only when the protective stop created nothing.
                        If sProfitStop.Length > 0 And bExitOrderCreated = False Then
                            ' Profit Taking Stop 
                            If fProfitLevel > 0 Then
                                ' A positive profit level is a limit order tested on bar nRec; a
                                ' fill gets code &H1000000.
                                bExitOrderCreated = CheckLimitOrder(Not bLong, fProfitLevel, _
                                                          oDP.Open(nRec), oDP.High(nRec), _
                                                          oDP.Low(nRec), fStopValue)
                                If bExitOrderCreated Then
                                    nOrderType = &H1000000
                                    If oDP.Period.Calculated Then
                                        nDailyExitRec = nDailyRec + 1
                                        If nDailyExitRec < 0 Then Return False
                                        oOrder.fExitValue = oDaily.Open(nDailyExitRec)
                                        oOrder.dExitDate = oDaily.Date(nDailyExitRec)
                                    Else
                                        nExitRec = nRec
                                        oOrder.fExitValue = fStopValue
                                        oOrder.dExitDate = oDaily.Date(nExitRec)
                                    End If
                                End If

                            Else
                                If nRec + 1 > nEnd Then
                                    ' no stop exit price or exit order if right on the last bar
                                    ' Reason: caller tries to exit this position on the last bar
                                    ' as it is no longer in the portfolio
                                Else
                                    ' A profit level of zero or below exits at the next bar's
                                    ' open, with code &H4000000.
                                    nExitRec = nRec + 1
                                    nOrderType = &H4000000

                                    If oDP.Period.Calculated Then
                                        nDailyExitRec = nDailyRec + 1
                                        If nDailyExitRec < 0 OrElse _
                                                nDailyExitRec >= oDaily.NumRec Then Return False
                                    Else
                                        nDailyExitRec = nExitRec
                                    End If

                                    oOrder.fExitValue = oDaily.Open(nDailyExitRec)
                                    oOrder.dExitDate = oDaily.Date(nDailyExitRec)
                                    oOrder.fExitPairPrice1 = oDaily.PairPrice1(CallaRo.enuPrice.lOpen, oDaily.Date(nDailyExitRec))
                                    oOrder.fExitPairPrice2 = oDaily.PairPrice2(CallaRo.enuPrice.lOpen, oDaily.Date(nDailyExitRec))
                                    bExitOrderCreated = True
                                End If
                            End If
                        End If
                    End If

                Case Else
                    ' Mechanical execution not OK for earnings avoidance exit
                    Return False
            End Select


        End If

        ' The recursive price-only call ends here, with only oOrder's exit fields set.
        If anSig Is Nothing Then Return bExitOrderCreated
        ' On the last bar, when nothing exited or the data has ended, a non-empty stop set is
        ' copied onto the order so it stays attached to it.
        If (bExitOrderCreated = False OrElse bEndOfData) _
                AndAlso nRec >= nEnd Then
            ' last day - cannot possibly be stopped in the market
            If Not asStops Is Nothing Then
                If asStops.Length > 0 Then
                    oOrder.asStops = asStops
                    oOrder.afStopLevels = afStopLevels
                    oOrder.abStopActive = abStopActive
                End If
            End If

        End If

        ' End of data overrides any exit record or code set above: the exit is the close of the
        ' last base record, with code &HF000000.
        If bEndOfData Then
            ' last daily bar
            nExitRec = nEnd
            nOrderType = &HF000000

            oOrder.fExitValue = oDaily.Close(nDailyEnd)
            oOrder.dExitDate = oDaily.Date(nDailyEnd)
            oOrder.fExitPairPrice1 = oDaily.PairPrice1(CallaRo.enuPrice.lClose, oDaily.Date(nDailyEnd))
            oOrder.fExitPairPrice2 = oDaily.PairPrice2(CallaRo.enuPrice.lClose, oDaily.Date(nDailyEnd))

        End If

        ' MARKET on Open is delayed to the next time step and
        ' Market On Close is always mechanical

        If (anSig(nEnd) And &H1F0) = &H1F0 Then
            ' mechanical and market on open and market on close only for daily trades,
            ' entry was in same bar as exit, i.e. now
            ' or signal and entry in same bar (only for trades where
            ' StopMarket execution is allowed
            nOrderType = nOrderType Or &H1F0
            ' When all bits of &H1F0 are set at nEnd, the order code also gets &H1F0, and bit &H1
            ' is moved to &H200, or else bit &H2 to &H400. Example: &H1F1 becomes &H3F0.
            If (anSig(nEnd) And &H1) Then
                anSig(nEnd) = anSig(nEnd) And Not &H1
                anSig(nEnd) = anSig(nEnd) Or &H200
            ElseIf (anSig(nEnd) And &H2) Then
                anSig(nEnd) = anSig(nEnd) And Not &H2
                anSig(nEnd) = anSig(nEnd) Or &H400
            End If
        ElseIf bExitOrderCreated = False And bEndOfData Then
            ' Exit below stop
            If (anSig(nEnd) And &H1) Then
                ' At end of data without an exit order, bit &H1 or &H2 at nEnd is cleared without
                ' any replacement.
                anSig(nEnd) = anSig(nEnd) And Not &H1
            ElseIf (anSig(nEnd) And &H2) Then
                anSig(nEnd) = anSig(nEnd) And Not &H2
            End If
        End If

        If bExitOrderCreated Or bEndOfData Then

            ' Example of the mask below: &H4101F3 becomes &H101F0, so only the bits in &HF0000 and
            ' &H1F0 survive, from nSigRec up to the record before nExitRec.
            If oOrder.nSigEntryRec <> nSigRec Then
                ' only reset earlier signals if they were not at the time when the entry
                ' was signaled, i.e. not when setting stop at same time as entering
                ' (mechanical entry with non-market execution)
                For X = nSigRec To nExitRec - 1 '   setting mechanical exit tomorrow or signaled exit
                    anSig(X) = anSig(X) And &HF01F0
                Next X
            End If
            ' The signal mask is read after the masking above.
            oOrder.nSigExitRec = nSigRec
            oOrder.dSigExitDate = oDP.Date(nSigRec)
            oOrder.nSigExitMask = anSig(nSigRec)
            oOrder.nExitRec = nExitRec
            oOrder.nExitExecution = nOrderType
            If bLong Then
                ' Longs get &H40000 and shorts &H80000, together with the order code;
                ' CalcEntryOrder's range entries test these bits through &HC0000.
                anSig(nExitRec) = anSig(nExitRec) Or _
                      &H40000 Or nOrderType
            Else
                anSig(nExitRec) = anSig(nExitRec) Or _
                      &H80000 Or nOrderType
            End If
            oOrder.nExitMask = anSig(nExitRec)
            ' On a calculated period the base record is looked up again from the exit date, since
            ' nExitRec indexes oDP.
            If oDP.Period.Calculated Then
                nDailyExitRec = oDaily.FindRecordByDate(oOrder.dExitDate)
            Else
                nDailyExitRec = nExitRec
            End If
            ' The exchange rate is set for the exit record and price, then copied to the order.
            oDaily.ProfitData.SetExchangeRate(nDailyExitRec, oOrder.fExitValue)
            oOrder.fExitExchangeRate = oDaily.ProfitData.ExchangeRate
        End If

        Return bExitOrderCreated

    End Function


    ''' <summary>
    ''' Prepares the re-entry parameters; with enuNone it returns False and changes nothing. When
    ''' re-entry optimization is enabled, stored results are loaded. If bOptimize is set or loading
    ''' fails, the parameters are optimized over the back-test window and saved, or reset to the
    ''' defaults when that window is empty. Without optimization the defaults are copied into
    ''' afOptParam. Returns bOptimize, which OptimizeReEntry may have raised.
    ''' </summary>
    Private Function PrepareReEntryExecution(ByVal oDP As CallaRo.CNSDPBase, _
                                    ByVal oSymbol As CallaRo.LandeBex, _
                                    ByVal oResult As CallaRo.CVotingResultBase, _
                                    ByVal tSettings As CallaRo.TypeAnalyzeSettings, _
                                    ByVal oProfitData As CallaRo.IProfitData, _
                                    ByVal bOptimize As Boolean, _
                                    ByVal nPass As CallaRo.enuNeuralNetworkPass, _
                                    ByVal anSig() As Integer, _
                                    ByVal anLongScore() As Short, _
                                    ByVal anShortScore() As Short, _
                                    ByVal nNumSig As Integer, _
                                    ByVal nBegBT As Integer, _
                                    ByVal nLenBT As Integer, _
                                    ByVal nBegFT As Integer, _
                                    ByVal nLenFT As Integer, _
                                    ByVal oSignals As CallaRo.CVotingSignalsBase) As Boolean


        If mtReEntryExecution.mnExecution = enumReEntryExecution.enuNone Then

            Return False

        Else

            If mtReEntryExecution.bOptimize Then
                Dim sLastOptDate As String = oDP.Period.DescriptionTL
                ' VB Or evaluates both sides, so LoadResult runs even when bOptimize is already
                ' True.
                If bOptimize Or LoadResult(oResult, oDP.Periodicity, oDP.Compression, _
                                tSettings.dBTEndDate, "ReEntry", mtReEntryExecution.msName, _
                                tSettings, mtReEntryExecution.afOptParam) = False Then
                    If nLenBT > 0 Then

                        ' A nonzero nPass shows a sample-collection message; otherwise the message
                        ' names the symbol, strategy, ID and period description.
                        If nPass <> 0 Then
                            goProcess.ProcessMajor = String.Format("{0}: Collecting Samples...", oDP.Symbol)
                        Else
                            goProcess.ProcessMajor = String.Format("{0} {1}: Optimizing re-entry execution {2} {3}...", _
                                    oDP.Symbol, msStrategyDisplayName, msUniqueID, sLastOptDate)
                        End If

                        ' Or does not short-circuit here either, so OptimizeReEntry always runs.
                        bOptimize = bOptimize Or OptimizeReEntry(oDP, oSymbol, _
                                    anSig, anLongScore, anShortScore, nBegBT, nLenBT)

                        ' The result is saved under the same key used for loading, so a later call
                        ' can load it.
                        SaveResult(oResult, oDP.Periodicity, oDP.Compression, _
                                    tSettings.dBTEndDate, "ReEntry", mtReEntryExecution.msName, _
                                    tSettings, mtReEntryExecution.afOptParam)

                    Else
                        ' With no back-test bars, the defaults replace the optimized values.
                        mtReEntryExecution.afDefParam.CopyTo(mtReEntryExecution.afOptParam, 0)
                    End If
                End If
            Else
                ' Without re-entry optimization the defaults are always in force.
                mtReEntryExecution.afDefParam.CopyTo(mtReEntryExecution.afOptParam, 0)
            End If

            Return bOptimize
        End If


    End Function

    ''' <summary>
    ''' Searches the re-entry parameter space exhaustively over nNumRec records from nStartRec and
    ''' stores the chosen set in afOptParam. The search runs on a copy of oDP obtained through
    ''' CDP.Copy with nEndRec, and calls ReEntryOptimizator for each candidate. Returns the
    ''' optimizer's result.
    ''' </summary>
    Private Function OptimizeReEntry(ByVal oDP As CallaRo.CNSDPBase, _
                                     ByVal oSymbol As CallaRo.LandeBex, _
                                     ByVal anSig() As Integer, _
                                     ByVal anLongScore() As Short, _
                                     ByVal anShortScore() As Short, _
                                     ByVal nStartRec As Integer, _
                                     ByVal nNumRec As Integer) As Boolean

        Dim X As Integer
        Dim nEndRec As Integer
        Dim oSortResult As New SortedList
        Dim oOptDP As CallaRo.COTDPBase

        Try
            OptimizeReEntry = False

            ' Example: nStartRec 200 and nNumRec 500 give nEndRec 700.
            nEndRec = nStartRec + nNumRec
            oOptDP = DirectCast(DirectCast(oDP, CDP).Copy(nEndRec), CallaRo.COTDPBase)

            With mtReEntryExecution
                ' Receives the chosen parameters; it is sized to mnNumParam.
                Dim afOptParams(.mnNumParam - 1) As Single

                If gtsOptimize.TraceInfo Then
                    For X = 0 To .mnNumParam - 1
                    Next X
                End If

                ' The min, max, increment, default and enable arrays come from mtReEntryExecution
                ' and are indexed like afOptParam.
                OptimizeReEntry = COptimizator.OptimizeMultiParamsExhaustive(Me, _
                        True, oOptDP, oSymbol, anSig, anLongScore, anShortScore, _
                        nEndRec, True, nStartRec, nNumRec, _
                        .mnOptimizeBy, .abOptimize, _
                        .afMinParam, .afMaxParam, .afIncParam, .afDefParam, afOptParams, _
                        .mnNumParam, AddressOf ReEntryOptimizator, oSortResult)
                ' The chosen set replaces afOptParam element by element, so afOptParam must hold
                ' at least mnNumParam values.
                afOptParams.CopyTo(.afOptParam, 0)

                If gtsOptimize.TraceInfo Then
                    For X = 0 To .mnNumParam - 1
                    Next X
                End If
            End With

        Catch oExc As Exception
            Throw oExc
        End Try


    End Function

    ''' <summary>
    ''' Callback for the optimizer: it installs the candidate afParams into afOptParam, so the next
    ''' evaluation of the strategy uses them. The signal, record and list arguments are not read,
    ''' and it always returns True. afParams needs at least mnNumParam elements.
    ''' </summary>
    Private Function ReEntryOptimizator(ByRef anSig() As Integer, _
                                       ByRef nNumSig As Integer, _
                                       ByVal oDP As CallaRo.CNSDPBase, _
                                       ByVal nStartRec As Integer, _
                                       ByVal nNumRec As Integer, _
                                       ByVal oListArgs As SortedList, _
                                       ByVal afParams() As Single) As Boolean
        Dim X As Integer

        With mtReEntryExecution
            For X = 0 To .mnNumParam - 1
                .afOptParam(X) = afParams(X)
            Next X
        End With

        Return True

    End Function


End Class
