' Turns the orders produced by voting signals into signal arrays, advice text, plots and stop
' queries, and manages the set of enabled timeframes kept in mcolPeriods. CopyOrder packs one
' order's entry and exit records into compacted destination arrays, and AdjustOrder pulls an
' order's entry forward to a current record and reprices it. DoAdvisor reads the orders and voted
' signals for one timeframe, finds orders opening or closing at a given record, and writes label
' and value text that can be shown in a dialog. The plotting and stop routines pass each order on
' to the strategy named by its sSource. The period members read and update mcolPeriods, which is
' keyed by CPeriod objects.
Imports CallaRo
Imports PelviLix
Imports PelviLix.modNSConst
Imports PelviLix.CUtility
Imports PelviLix.CStringUtility
Imports PelviLix.modDate
Imports PelviLix.modStrategyConst
Imports System.Collections
Imports PelviLix.modSignals
Imports System.Runtime.InteropServices
Imports EvmeRen.CReportingBase
Imports System.Windows.Forms
Imports CALMEVIA
Imports NSVotingEngine.modCType
Imports System.Math
Imports EvmeRen
Imports System.Globalization
Imports System.Xml
Imports PelviLix.CErrorUtils
Imports System.Runtime.Remoting.Messaging
Imports BraveLor
Imports BraveLor.CSystem

Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements IStrategyManager
#Region "Private Members"
    'Private variables
    '----------------------------- --------
#End Region
#Region "Orders"
    ''' <summary>
    ''' Appends one order to compacted destination arrays. anDstSig, anDstRec and anDstStrategy are
    ''' indexed by destination slot (0 to nNumDstRec-1), while both score arrays are indexed by
    ''' source record, so the score arrays must be at least as long as the source. A new slot opens
    ''' only when a record is later than the last one written. Steps of this or an earlier order
    ''' that land on the same record therefore share one slot and combine their bits. Callers must
    ''' pass orders in ascending record order. On return, nRec holds the last record written.
    ''' </summary>
    Private Sub CopyOrder(sStrategy As String, ByVal oOrder As COrderStrategy, ByVal anSrcSig() As Integer, anLongSrcScore() As Short, anShortSrcScore() As Short, ByRef nRec As Integer, ByRef anDstSig() As Integer, ByRef anDstRec() As Integer, ByRef anLongDstScore() As Short, ByRef anShortDstScore() As Short, ByRef anDstStrategy() As String, ByRef nNumDstRec As Integer)

        'Copy an order from the original to a new signals array
        Dim i As Integer, nLastDstRec As Integer

        ' An empty destination gives -1, so any record 0 or above opens a slot. Example:
        ' nNumDstRec=0 and nSigEntryRec=5 gives slot 0 with anDstRec(0)=5.
        If nNumDstRec > 0 Then nLastDstRec = anDstRec(nNumDstRec - 1) Else nLastDstRec = -1

        With oOrder
            'Add an entry record
            If .nSigEntryRec > nLastDstRec Then
                nNumDstRec += 1
                nLastDstRec = .nSigEntryRec
            End If
            'Set sign
            If .bLong Then
                ' On a shared slot, bits left by an earlier record are kept, except that a long
                ' clears only the lowest bit and a short clears only the second bit. The source's
                ' low three bits are then Or-ed in.
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) And -2
            Else
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) And -3
            End If

            anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nSigEntryRec) And 7)
            'Add score for entry record
            anLongDstScore(.nSigEntryRec) = anLongSrcScore(.nSigEntryRec)
            anShortDstScore(.nSigEntryRec) = anShortSrcScore(.nSigEntryRec)
            'Set record
            anDstRec(nNumDstRec - 1) = .nSigEntryRec
            anDstStrategy(nNumDstRec - 1) = sStrategy
            'Set current record
            nRec = .nSigEntryRec

            ' A fill later than the signal gets its own slot. When the two records are equal, the
            ' entry deal bits go into the signal slot.
            If .nEntryRec > .nSigEntryRec Then
                'Add entry record
                If .nEntryRec > nLastDstRec Then
                    nNumDstRec += 1
                    nLastDstRec = .nEntryRec
                End If
                'Add score for entry record
                anLongDstScore(.nEntryRec) = anLongSrcScore(.nEntryRec)
                anShortDstScore(.nEntryRec) = anShortSrcScore(.nEntryRec)
                'Set record
                anDstRec(nNumDstRec - 1) = .nEntryRec
                anDstStrategy(nNumDstRec - 1) = sStrategy
                'Set current record
                nRec = .nEntryRec
            End If

            'Add actual entry deal data 
            anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nEntryRec) And 252917760)

            ' Scans only the bars after the entry up to the signal exit. Only bars with a bit of
            ' 1536 set are copied, and this line assigns rather than Or-s, so earlier bits in a
            ' shared slot are replaced.
            For i = .nEntryRec + 1 To .nSigExitRec
                'Add an exit record
                If (anSrcSig(i) And 1536) <> 0 Then
                    If i > nLastDstRec Then
                        nNumDstRec += 1
                        nLastDstRec = i
                    End If
                    anDstSig(nNumDstRec - 1) = anSrcSig(i) And 1536
                    'Add score for exit record
                    anLongDstScore(i) = anLongSrcScore(i)
                    anShortDstScore(i) = anShortSrcScore(i)
                    'Set record
                    anDstRec(nNumDstRec - 1) = i
                    anDstStrategy(nNumDstRec - 1) = sStrategy
                    'Set current record
                    nRec = i
                End If
            Next i
            ' With nExitExecution at zero, no exit slots are written and the order ends at its
            ' last entry or intermediate record.
            If .nExitExecution <> 0 Then
                If .nSigExitRec > nLastDstRec Then
                    nNumDstRec += 1
                    nLastDstRec = .nSigExitRec
                End If
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nSigExitRec) And 2032)
                'Set record
                anDstRec(nNumDstRec - 1) = .nSigExitRec
                anDstStrategy(nNumDstRec - 1) = sStrategy
                'Set current record
                nRec = .nSigExitRec

                ' A fill after the exit signal gets its own slot. Otherwise the exit deal bits on
                ' the next line go into the signal-exit slot.
                If .nExitRec > .nSigExitRec Then
                    'Add an exit record
                    If .nExitRec > nLastDstRec Then
                        nNumDstRec += 1
                        nLastDstRec = .nExitRec
                    End If
                    'Set record
                    anDstRec(nNumDstRec - 1) = .nExitRec
                    anDstStrategy(nNumDstRec - 1) = sStrategy
                    'Set current record
                    nRec = .nExitRec
                End If
                ' The exit deal bits are read from the actual exit record and Or-ed into whichever
                ' slot was written last.
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nExitRec) And 252444672)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns False without changes when the order's entry is at or before nLastExitRec. Returns
    ''' True without changes when the signal entry is already at or after nCrtRec. Otherwise it
    ''' moves the signal bits, and any earlier fill, to nCrtRec and then reports whether the order
    ''' still spans any records. Example: nSigEntryRec=3, nEntryRec=4, nCrtRec=7. Record 3's bits
    ''' move to 7 and record 3 is zeroed. Record 4's bits are Or-ed into 7 and record 4 is zeroed.
    ''' The entry is then repriced at the close of bar 7.
    ''' </summary>
    Private Function AdjustOrder(ByRef oOrder As COrderStrategy, oDP As CNSDPBase, anSig() As Integer, nCrtRec As Integer, oProfitData As IProfitData, tCommissions As TypeTradeCommissions, nLastExitRec As Integer) As Boolean
        Dim tProfit As modProfit.TypeProfit, i As Integer, nTmp As Integer
        Dim nFirstEntry As Integer, nLastExit As Integer

        'Make sure this order is not yet closed
        If oOrder.nEntryRec <= nLastExitRec Then Return False

        'Check if we already are past the signal entry record - leave this order as is
        If oOrder.nSigEntryRec >= nCrtRec Then Return True

        'Shift signal and actual entry records for this order
        'NOTE: THIS WILL NEED TO BE RESEARCHED IN THE MULTIMARKET WHEN FOREIGN SYMBOLS ARE TRADING
        'PATTERNS OPSO THEY DON'T GET HERE
        nTmp = anSig(nCrtRec)

        ' The earlier content of anSig(nCrtRec) survives in nTmp, but it is restored only when the
        ' fill is exactly at nCrtRec. In the other branches it is overwritten.
        anSig(nCrtRec) = anSig(oOrder.nSigEntryRec)
        anSig(oOrder.nSigEntryRec) = 0

        oOrder.nSigEntryRec = nCrtRec
        oOrder.dSigEntryDate = oDP.[Date](nCrtRec)

        If oOrder.nEntryRec < nCrtRec Then
            '15.625 WARNING: CHECK ALL CALLERS - THIS IS PAIR TRADER AWARE ALREADY
            'THE CUMULATED VS START VALUE IS ALREADY SET IN oProfitData and passed in
            anSig(nCrtRec) = anSig(nCrtRec) Or anSig(oOrder.nEntryRec)
            anSig(oOrder.nEntryRec) = 0
            oOrder.nEntryRec = nCrtRec
            oOrder.fEntryValue = oDP.Close(oOrder.nEntryRec)
            ' Passes the same record and value as both arguments, then reads ExchangeRate and
            ' Margin from oProfitData. These reads depend on this call having just run.
            oProfitData.Calculate(oOrder.nEntryRec, oOrder.fEntryValue, oOrder.nEntryRec, oOrder.fEntryValue)
            oOrder.fEntryExchangeRate = oProfitData.ExchangeRate
            oOrder.fMargin = oProfitData.Margin
            With CType(oDP, IOTDP)
                ' Profit is recalculated only when both entry and exit values are non-zero, so an
                ' order without an exit value keeps its old profit fields.
                If oOrder.fEntryValue <> 0 And oOrder.fExitValue <> 0 Then tProfit.Calculate(.ArrTBO, .TradePeriodPC.NumBarsPerYear, oProfitData, tCommissions, oOrder)
                If Not oOrder.aoOrderTradePlan Is Nothing Then
                    For i = 0 To oOrder.aoOrderTradePlan.Length - 1
                        ' Plan legs timed before the new entry bar are moved to that bar's TBO,
                        ' date and close price. Legs already at or after it are left unchanged.
                        If oOrder.aoOrderTradePlan(i).nTBO < .TBO(nCrtRec) Then
                            oOrder.aoOrderTradePlan(i).nTBO = .TBO(nCrtRec)
                            oOrder.aoOrderTradePlan(i).dDate = .[Date](nCrtRec)
                            oOrder.aoOrderTradePlan(i).fPrice = .Close(nCrtRec)
                        End If
                    Next i
                End If
            End With
        ElseIf oOrder.nEntryRec = nCrtRec Then
            ' The fill is already at nCrtRec, so the bits saved before the move are merged back
            ' rather than lost.
            anSig(nCrtRec) = anSig(nCrtRec) Or nTmp
        End If

        ' Takes the earliest entry and the latest exit across the signal and fill records.
        ' Example: nEntryRec=7 with nExitRec and nSigExitRec both 0 returns False.
        nFirstEntry = Min(oOrder.nEntryRec, oOrder.nSigEntryRec)
        nLastExit = Max(oOrder.nExitRec, oOrder.nSigExitRec)
        'Order is active
        Return nLastExit >= nFirstEntry
    End Function

    ''' <summary>
    ''' Builds advice for record lRec from the orders and voted signals of one timeframe. It returns
    ''' the nADV of the last order whose range covers lRec, or 0 when there are no orders or no
    ''' order covers it. The opening part describes an order that signals or fills at lRec. The
    ''' closing part describes an order that signals or fills its exit at lRec and has a voted
    ''' signal on that record. The dialog is shown only when bShowForm is set and at least one part
    ''' exists.
    ''' </summary>
    Public Shared Function DoAdvisor(oDP As CNSDPBase, oSignals As INSVotingSignals, oSymbol As LandeBex, nPeriodicity As enuPeriodicity, nCompression As Short, lRec As Integer, bShowForm As Boolean) As Integer
        Dim anSignals() As Integer, anSignaledRec() As Integer, apEntry() As Short
        Dim i As Integer, j As Integer, k As Integer
        Dim frmAdvisor As frmVotingAdvisor
        Dim strSignal As String = Nothing
        Dim apoOrderFinal() As COrderStrategy, apoOrders() As COrderStrategy
        Dim oOrder As COrderStrategy, oOrderFinal As COrderStrategy, oLastFilledOrder As COrderStrategy
        Dim strCloseSignal As String = Nothing
        Dim nADV As Short
        Dim bIsOptionOrderLong As Boolean, bIsStrategyOrder As Boolean, bUseEntryExpression As Boolean
        Dim tSig As enuSigSign, strDateFormat As String = "ddd MMM d, yyyy"
        Dim strSigTypes() As String
        Dim nNumSources As Integer
        Dim lAdvSignal As Long
        Dim strOpen As String = ""
        Dim strClose As String = ""
        Dim nNumSigsY As Integer, nNumVotedY As Integer
        Dim strCurrencySymbol As String
        Dim strAdvise As String = Nothing
        Dim strCloseAdvise As String = Nothing
        Dim strLabels As String = Nothing
        Dim strValues As String = Nothing

        ' strSigTypes is filled in step with the voted signals. A count of 0 means the signal
        ' set's own UniqueId is used as the strategy name.
        nNumSources = oSignals.VotedSignalsSource(nPeriodicity, nCompression, strSigTypes)

        nADV = 0
        nNumSigsY = oSignals.GetOrders(nPeriodicity, nCompression, apoOrders)
        Dim strCaption As String
        Dim sngTemp As Single
        Dim bNotFilled As Boolean
        Dim tStats As TSTATS
        ' Returns before any voted-signal lookup when there are no orders.
        If nNumSigsY <= 0 Then Return 0
        nNumVotedY = oSignals.VotedSignals(nPeriodicity, nCompression, anSignals, anSignaledRec, Nothing, apEntry, apEntry)

        ' Copies the array of order references, so the loop works on the same order objects that
        ' GetOrders returned.
        ReDim apoOrderFinal(apoOrders.GetLength(0) - 1)
        apoOrders.CopyTo(apoOrderFinal, 0)

        ' Only stocks and forex get the culture's currency symbol in front of prices. Other symbol
        ' types show bare numbers.
        If oSignals.SymbolType = enuSymbolType.eStock Or oSignals.SymbolType = enuSymbolType.eForex Then
            strCurrencySymbol = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
        Else
            strCurrencySymbol = ""
        End If

        For i = 0 To nNumSigsY - 1
            oOrder = apoOrderFinal(i)
            'Calculate current advisor if current bar is in trade range
            If oOrder.nSigEntryRec <= lRec And (lRec <= oOrder.nExitRec Or oOrder.nExitRec = 0) Then nADV = oOrder.nADV

            'Get trade info for opening transaction at date lRec
            If oOrder.nSigEntryRec = lRec Or oOrder.nEntryRec = lRec Then
                oOrderFinal = oOrder
                If nNumSources = 0 Then
                    strOpen = oSignals.UniqueId
                Else
                    For j = 0 To nNumVotedY - 1
                        If CType(anSignaledRec.GetValue(j), Integer) = lRec Then
                            strOpen = CType(strSigTypes.GetValue(j), String)
                            Exit For
                        End If
                    Next j
                End If
            End If
            'Get trade info for closing transaction at date lRec
            If (oOrder.nSigExitRec = lRec Or oOrder.nExitRec = lRec) AndAlso Not oOrder.aoOrderTradePlan Is Nothing AndAlso oOrder.aoOrderTradePlan.Length > 0 AndAlso (oOrder.nExitMask And 4194304) = 0 Then
                ' Only reached for orders with a non-empty trade plan and bit 4194304 of nExitMask
                ' clear. Only the first voted signal on lRec is used, then the loop exits.
                For j = 0 To nNumVotedY - 1
                    If CType(anSignaledRec.GetValue(j), Integer) = lRec Then
                        If nNumSources = 0 Then
                            strClose = oSignals.UniqueId
                        Else
                            strClose = CType(strSigTypes.GetValue(j), String)
                        End If
                        oLastFilledOrder = oOrder

                        lAdvSignal = 0
                        k = j
                        ' Walks backwards from the matched signal to the first one with any bit of
                        ' 496 set. Example: with j=2, if signals 2 and 1 have none of those bits
                        ' and signal 0 has one, lAdvSignal becomes signal 0. If none match, it
                        ' stays 0.
                        Do
                            'Only submit orders that have a signal and open (not closed) and that have a signal sign
                            If (CLng(anSignals.GetValue(k)) And 496) <> 0 Then lAdvSignal = CLng(anSignals.GetValue(k))
                            k -= 1
                        Loop While k >= 0 And lAdvSignal = 0

                        Exit For
                    End If
                Next j
            End If
        Next i
        ' Intraday base periods add the time of day to every date printed below and to the
        ' caption.
        If CPeriod.IsIntradayPeriodicity(oDP.Period.BasePeriodicity) Then strDateFormat &= " h:mm tt"

        ' strOpen is non-empty only in the branch that also set oOrderFinal, so oOrderFinal is not
        ' Nothing inside this block.
        If strOpen <> "" Then
            bIsOptionOrderLong = False : bUseEntryExpression = False
            bIsStrategyOrder = oOrderFinal.aoOrderTradePlan IsNot Nothing AndAlso oOrderFinal.aoOrderTradePlan.Length > 0
            If bIsStrategyOrder Then
                'Is this a synthetic long?
                For j = 0 To oOrderFinal.aoOrderTradePlan.Length - 1
                    ' Becomes True as soon as any leg trades an option symbol. The flag then
                    ' switches the display from a price to a value.
                    bIsOptionOrderLong = oOrderFinal.aoOrderTradePlan(j).oTradeOnSymbolX IsNot Nothing AndAlso oOrderFinal.aoOrderTradePlan(j).oTradeOnSymbolX.nSymbolType = enuSymbolType.eOption
                    If bIsOptionOrderLong Then Exit For
                Next j

                ' The first leg's condition is searched case-insensitively for the OCO order-type
                ' text. Either that match or an nEntryExecution of exactly 50331648 makes the
                ' signal entry date the one shown.
                bUseEntryExpression = oOrderFinal.nEntryExecution = 50331648 OrElse InStr(oOrderFinal.aoOrderTradePlan(0).sCondition, COrderUtils.OrderTypeToString(IOrder.enuOrderType.eOco), CompareMethod.Text) > 0
            End If

            If oOrderFinal.bLong Then
                tSig = enuSigSign.eSigEntry
                strSignal = "LONG SIGNAL: " & vbCrLf
                strAdvise = oDP.Symbol & vbCrLf
            Else
                ' Shorts pass the negated entry sign, which reaches the form through CShort.
                tSig = CType(-enuSigSign.eSigEntry, enuSigSign)
                strSignal = "SHORT SIGNAL: " & vbCrLf
                strAdvise = oDP.Symbol & vbCrLf
            End If
            strSignal &= "Strategy:" & vbCrLf
            strAdvise &= strOpen & vbCrLf
            ' A signaled date is listed separately only when the fill happened on a different
            ' record.
            If oOrderFinal.nSigEntryRec <> oOrderFinal.nEntryRec Then
                strSignal &= "Signaled Entry Date:" & vbCrLf
                strAdvise &= Format(oDP.[Date](oOrderFinal.nSigEntryRec), strDateFormat) & vbCrLf
            End If

            ' The entry lines are added only when nExitRec is at or after nEntryRec.
            If oOrderFinal.nExitRec >= oOrderFinal.nEntryRec Then
                If bIsStrategyOrder Then
                    strSignal &= "Entry Date:" & vbCrLf
                Else
                    strSignal &= "Signal Date:" & vbCrLf
                End If
                If bUseEntryExpression Then
                    strAdvise &= Format(oDP.[Date](oOrderFinal.nSigEntryRec), strDateFormat) & vbCrLf
                Else
                    If oOrderFinal.aoOrderTradePlan IsNot Nothing AndAlso oOrderFinal.aoOrderTradePlan.Length > 0 Then
                        ' Shows Not Filled when the first leg's date is Date.MinValue, when bit
                        ' 4096 of nEntryExecution is set, or when bit 8192 is set. Otherwise the
                        ' first leg's date is shown.
                        If Not (oOrderFinal.aoOrderTradePlan(0).dDate <> Date.MinValue AndAlso (oOrderFinal.nEntryExecution And 4096) <> 4096) OrElse (oOrderFinal.nEntryExecution And 8192) = 8192 Then
                            'If we are dealing with a daily entry strategy and it was not filled yesterday then do not display today
                            strAdvise &= "Not Filled" & vbCrLf
                            bNotFilled = True
                        Else
                            strAdvise &= Format(oOrderFinal.aoOrderTradePlan(0).dDate, strDateFormat) & vbCrLf
                        End If
                    Else
                        ' Without a trade plan, an entry record of 0 or less counts as not filled.
                        ' Otherwise the bar date at the entry record is shown.
                        If oOrderFinal.nEntryRec <= 0 Then
                            strAdvise &= "Not Filled" & vbCrLf
                            bNotFilled = True
                        Else
                            strAdvise &= Format(oDP.[Date](oOrderFinal.nEntryRec), strDateFormat) & vbCrLf
                        End If
                    End If
                End If
                If Not bNotFilled Then
                    ' Option orders show the order's fEntryValue instead of a leg price.
                    If bIsStrategyOrder AndAlso bIsOptionOrderLong Then
                        strSignal &= "Entry Value:" & vbCrLf
                        strAdvise &= strCurrencySymbol & oOrderFinal.fEntryValue & vbCrLf
                    Else
                        If bIsStrategyOrder Then
                            strSignal &= "Entry Price:" & vbCrLf
                            strAdvise &= strCurrencySymbol
                            If oOrderFinal.aoOrderTradePlan IsNot Nothing AndAlso oOrderFinal.aoOrderTradePlan.Length > 0 Then
                                If oDP.IsPairTrader Then
                                    ' Pair traders show the spread of the first two legs, using
                                    ' the pair weights at the signal entry record, so the plan
                                    ' needs at least two legs here.
                                    strAdvise &= CalculateSpreadValue(oOrderFinal.aoOrderTradePlan(0).fPrice, oOrderFinal.aoOrderTradePlan(1).fPrice, oDP.PairWeight1(oOrderFinal.nSigEntryRec), oDP.PairWeight2(oOrderFinal.nSigEntryRec), oDP.SpreadOperation, oOrderFinal.aoOrderTradePlan(0).dPriceFactor, oOrderFinal.aoOrderTradePlan(1).dPriceFactor, oDP.IsPairTrader).ToString
                                Else
                                    strAdvise &= oOrderFinal.aoOrderTradePlan(0).fPrice.ToString
                                End If
                            Else
                                strAdvise &= "0"
                            End If
                            strAdvise &= vbCrLf
                        End If
                    End If
                End If 'If Not bNotFilled Then
            End If
        End If 'If strOpen <>
        ' tStats.bMechanical, filled here, decides whether the closing part gets its exit, margin
        ' and profit lines.
        oSignals.VotedStatistics(nPeriodicity, nCompression, tStats)


        ' bNotFilled from the opening block is still set here, so a not-filled opening at lRec
        ' hides the closing block only when that same order is the one closing.
        If (Not bNotFilled OrElse oLastFilledOrder IsNot oOrderFinal) AndAlso strClose <> "" AndAlso Not oLastFilledOrder.aoOrderTradePlan Is Nothing AndAlso oLastFilledOrder.aoOrderTradePlan.Length > 0 Then
            ' The option and entry-expression flags are worked out again for the closing order,
            ' because it can differ from the opening one.
            bIsOptionOrderLong = False : bUseEntryExpression = False
            'Is this a synthetic long?
            For j = 0 To oLastFilledOrder.aoOrderTradePlan.Length - 1
                bIsOptionOrderLong = oLastFilledOrder.aoOrderTradePlan(j).oTradeOnSymbolX IsNot Nothing AndAlso oLastFilledOrder.aoOrderTradePlan(j).oTradeOnSymbolX.nSymbolType = enuSymbolType.eOption
                If bIsOptionOrderLong Then Exit For
            Next j
            bUseEntryExpression = oLastFilledOrder.nEntryExecution = 50331648 OrElse InStr(oLastFilledOrder.aoOrderTradePlan(0).sCondition, COrderUtils.OrderTypeToString(IOrder.enuOrderType.eOco), CompareMethod.Text) > 0

            If oLastFilledOrder.bLong Then
                strCloseSignal = "LONG SIGNAL: " & vbCrLf
                strCloseAdvise = oDP.Symbol & vbCrLf
            Else
                strCloseSignal = "SHORT SIGNAL: " & vbCrLf
                strCloseAdvise = oDP.Symbol & vbCrLf
            End If
            strCloseSignal &= "Strategy:" & vbCrLf
            strCloseAdvise &= strClose & vbCrLf
            If oLastFilledOrder.nSigEntryRec <> oLastFilledOrder.nEntryRec Then
                strCloseSignal &= "Signal Date:" & vbCrLf
                strCloseAdvise &= Format(oDP.[Date](oLastFilledOrder.nSigEntryRec), strDateFormat) & vbCrLf
            End If
            strCloseSignal &= "Entry Date:" & vbCrLf
            ' The closing order's fill state is judged on its own from this point.
            bNotFilled = False
            If bUseEntryExpression Then
                strCloseAdvise &= Format(oDP.[Date](oLastFilledOrder.nSigEntryRec), strDateFormat) & vbCrLf
            Else
                If oLastFilledOrder.aoOrderTradePlan IsNot Nothing AndAlso oLastFilledOrder.aoOrderTradePlan.Length > 0 Then
                    If Not (oLastFilledOrder.aoOrderTradePlan(0).dDate <> Date.MinValue AndAlso (oLastFilledOrder.nEntryExecution And 4096) <> 4096) OrElse (oLastFilledOrder.nEntryExecution And 8192) = 8192 Then
                        'If we are dealing with a daily entry strategy and it was not filled yesterday then do not display today
                        strCloseAdvise &= "Not Filled" & vbCrLf
                        bNotFilled = True
                    Else
                        strCloseAdvise &= Format(oLastFilledOrder.aoOrderTradePlan(0).dDate, strDateFormat) & vbCrLf
                    End If
                Else
                    If oLastFilledOrder.nEntryRec <= 0 Then
                        strCloseAdvise &= "Not Filled" & vbCrLf
                        bNotFilled = True
                    Else
                        strCloseAdvise &= Format(oDP.[Date](oLastFilledOrder.nEntryRec), strDateFormat) & vbCrLf
                    End If
                End If
            End If

            If Not bNotFilled Then
                ' The enclosing condition guarantees a non-empty plan, so the option flag alone
                ' picks value or price here.
                If bIsOptionOrderLong Then
                    strCloseSignal &= "Entry Value:" & vbCrLf
                    strCloseAdvise &= strCurrencySymbol & oLastFilledOrder.fEntryValue & vbCrLf
                Else
                    strCloseSignal &= "Entry Price:" & vbCrLf
                    strCloseAdvise &= strCurrencySymbol
                    If oLastFilledOrder.aoOrderTradePlan IsNot Nothing AndAlso oLastFilledOrder.aoOrderTradePlan.Length > 0 Then
                        If oDP.IsPairTrader Then
                            strCloseAdvise &= CalculateSpreadValue(oLastFilledOrder.aoOrderTradePlan(0).fPrice, oLastFilledOrder.aoOrderTradePlan(1).fPrice, oDP.PairWeight1(oLastFilledOrder.nSigEntryRec), oDP.PairWeight2(oLastFilledOrder.nSigEntryRec), oDP.SpreadOperation, oLastFilledOrder.aoOrderTradePlan(0).dPriceFactor, oLastFilledOrder.aoOrderTradePlan(1).dPriceFactor, oDP.IsPairTrader).ToString
                        Else
                            strCloseAdvise &= oLastFilledOrder.aoOrderTradePlan(0).fPrice.ToString
                        End If
                    Else
                        strCloseAdvise &= "0"
                    End If
                    strCloseAdvise &= vbCrLf
                End If
            End If

            If tStats.bMechanical Then
                'Fill advisor variables
                'Code to fill the default advisor
                If (lAdvSignal And 496) = 496 Then
                    ' When every bit of 496 is set in the signal found by the backward walk, the
                    ' order is reported as still trading and no exit date, price or stop name is
                    ' added.
                    strCloseSignal &= "Status:" & vbCrLf
                    strCloseAdvise &= "Currently trading." & vbCrLf
                Else
                    strCloseSignal &= "Exit Date:" & vbCrLf
                    'Stock Advisor
                    If oLastFilledOrder.aoOrderTradePlan IsNot Nothing AndAlso oLastFilledOrder.aoOrderTradePlan.Length > 0 Then
                        ' The exit date comes from the last plan leg, not from nExitRec.
                        strCloseAdvise &= Format(oLastFilledOrder.aoOrderTradePlan(oLastFilledOrder.aoOrderTradePlan.Length - 1).dDate, strDateFormat) & vbCrLf
                    Else
                        strCloseAdvise &= Format(oDP.[Date](oLastFilledOrder.nExitRec), strDateFormat) & vbCrLf
                    End If
                    If bIsOptionOrderLong Then
                        strCloseSignal &= "Exit Value:" & vbCrLf
                        strCloseAdvise &= strCurrencySymbol & oLastFilledOrder.fExitValue & vbCrLf
                    Else
                        strCloseSignal &= "Exit Price:" & vbCrLf
                        strCloseAdvise &= strCurrencySymbol
                        If oLastFilledOrder.aoOrderTradePlan IsNot Nothing AndAlso oLastFilledOrder.aoOrderTradePlan.Length > 0 Then
                            If oDP.IsPairTrader Then
                                ' The exit spread uses the last two legs but the pair weights at
                                ' the signal entry record, not at the exit.
                                strCloseAdvise &= CalculateSpreadValue(oLastFilledOrder.aoOrderTradePlan(oLastFilledOrder.aoOrderTradePlan.Length - 2).fPrice, oLastFilledOrder.aoOrderTradePlan(oLastFilledOrder.aoOrderTradePlan.Length - 1).fPrice, oDP.PairWeight1(oLastFilledOrder.nSigEntryRec), oDP.PairWeight2(oLastFilledOrder.nSigEntryRec), oDP.SpreadOperation, oLastFilledOrder.aoOrderTradePlan(oLastFilledOrder.aoOrderTradePlan.Length - 2).dPriceFactor, oLastFilledOrder.aoOrderTradePlan(oLastFilledOrder.aoOrderTradePlan.Length - 1).dPriceFactor, oDP.IsPairTrader).ToString
                            Else
                                strCloseAdvise &= oLastFilledOrder.aoOrderTradePlan(oLastFilledOrder.aoOrderTradePlan.Length - 1).fPrice.ToString
                            End If
                        Else
                            strCloseAdvise &= "0"
                        End If
                        strCloseAdvise &= vbCrLf
                    End If
                    'Display the exit stop name
                    strCloseSignal &= "Stop Name:" & vbCrLf
                    ' The stop name is derived from the same backward-walk signal that chose this
                    ' branch. When that walk found nothing, it is derived from 0.
                    strCloseAdvise &= Trim(SigExitName(lAdvSignal)) & " Stop" & vbCrLf
                End If

                ' Prefixes the next label, Margin or Gain/Loss, with Current while the order is
                ' still trading.
                If (lAdvSignal And 496) = 496 Then
                    strCloseSignal &= "Current "
                End If

                'Margin
                If bIsOptionOrderLong Then
                    strCloseSignal &= "Margin:" & vbCrLf
                    ' Margin is shown only for option orders and is computed from the whole trade
                    ' plan with a quantity argument of 1.
                    strCloseAdvise &= strCurrencySymbol & CSng(CTradeStats.Margin(oLastFilledOrder.aoOrderTradePlan, 1, oDP.Symbol, oDP.Country, oDP.Exchange)) & vbCrLf
                End If
                'Gross Profit Percent
                sngTemp = COrders.CalculateProfitPercentUnWeighted(oLastFilledOrder, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, oLastFilledOrder.fMargin, False)
                ' The label follows the sign of the gross unweighted result and shows its absolute
                ' value. The net figure in brackets keeps its sign. Example: gross -0.0123 gives
                ' Loss: 1.23%.
                strCloseSignal &= CStr(IIf(sngTemp >= 0, "Gain:", "Loss:")) & vbCrLf
                strCloseAdvise &= Format(Math.Abs(sngTemp), "0.00%") & " ("
                'Net Profit Percent
                sngTemp = COrders.CalculateProfitPercentUnWeighted(oLastFilledOrder, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, oLastFilledOrder.fMargin, True)
                strCloseAdvise &= Format(sngTemp, "0.00%") & " with commission and slippage)" & vbCrLf
                'Display weighted only if symbol loop period is not the same as the trade execution period
                If COrders.LargestInvestment(oLastFilledOrder.aoOrderTradePlan, True) <> COrders.LargestInvestment(oLastFilledOrder.aoOrderTradePlan, False) Then
                    'Gross Profit Percent
                    sngTemp = COrders.CalculateProfitPercent(oLastFilledOrder, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, oLastFilledOrder.fMargin, False)
                    ' Weighted results are added only when the two LargestInvestment modes differ,
                    ' and they are appended without a trailing line break.
                    strCloseSignal &= CStr(IIf(sngTemp >= 0, "Gain (weighted):", "Loss (weighted):"))
                    strCloseAdvise &= Format(Math.Abs(sngTemp), "0.00%") & " ("
                    'Net Profit Percent
                    sngTemp = COrders.CalculateProfitPercent(oLastFilledOrder, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, oLastFilledOrder.fMargin, True)
                    strCloseAdvise &= Format(sngTemp, "0.00%") & " with commission and slippage)"
                End If
            End If
        End If

        ' The return value does not depend on whether the dialog is shown.
        If (strOpen <> "" Or strClose <> "") And bShowForm Then
            If strOpen <> "" And strClose <> "" Then
                ' The opening and closing parts are joined with three extra line breaks, applied
                ' equally to labels and values so their rows stay aligned.
                strLabels = strSignal & vbCrLf & vbCrLf & vbCrLf & strCloseSignal
                strValues = strAdvise & vbCrLf & vbCrLf & vbCrLf & strCloseAdvise
            ElseIf strOpen <> "" And strClose = "" Then
                strLabels = strSignal
                strValues = strAdvise
            ElseIf strOpen = "" And strClose <> "" Then
                strLabels = strCloseSignal
                strValues = strCloseAdvise
            End If

            strCaption = "Advisor for " & Format(oDP.[Date](lRec), strDateFormat)
            ' Either order argument can be Nothing when only one part was built.
            frmAdvisor = New frmVotingAdvisor(strCaption, strLabels, strValues, CShort(tSig), nADV, oOrderFinal, oLastFilledOrder, oDP, strCurrencySymbol)
            frmAdvisor.ShowDialog()
        End If
        Return nADV
    End Function

#End Region
#Region "Plots"
    ''' <summary>
    ''' Delegates each order to the strategy named by its sSource. The plotted range runs from the
    ''' signal entry to the actual exit, inclusive. Example: nSigEntryRec=10 and nExitRec=14 plot 5
    ''' records starting at 10. Orders whose source is not found are skipped.
    ''' </summary>
    Private Sub PlotOrders(sUniqueID As String, sName As String, oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, nStartRec As Integer, nNumRec As Integer, oSymbol As LandeBex, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, oPlot As CSystemPlotExBase, oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim i As Integer, nNumOrders As Integer, cStrOrder As CStrategyBlockBase
        Dim apoOrderStrategy() As COrderStrategy
        'Get the orders/strategies
        nNumOrders = oSignals.GetOrders(nPeriodicity, nCompression, apoOrderStrategy)
        If nNumOrders = 0 Then Exit Sub

        For i = 0 To nNumOrders - 1
            cStrOrder = GetStrategyByUniqueId(apoOrderStrategy(i).sSource)
            If cStrOrder Is Nothing Then
                'Strategy does not have sub strategies
            Else
                cStrOrder.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, apoOrderStrategy(i).nSigEntryRec, apoOrderStrategy(i).nExitRec - apoOrderStrategy(i).nSigEntryRec + 1, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Looks only at the last order, and only when it exits on the final data record. Example: with
    ''' NumRec=500, nExitRec must be 499. The stops are then asked of that order's source strategy,
    ''' using its own child signals.
    ''' </summary>
    Private Sub GetActiveStops(sUniqueID As String, oDP As CNSDPBase, oSignals As CVotingSignalsBase, oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, oStopInfo As CStopInfoBase)
        Dim cStrOrder As CStrategyBlockBase, nNumOrders As Integer
        Dim apoOrderStrategy() As COrderStrategy, oOrderStrategy As COrderStrategy
        'Get the orders/strategies
        nNumOrders = oSignals.GetOrders(oDP.Periodicity, oDP.Compression, apoOrderStrategy)
        If nNumOrders = 0 Then Exit Sub

        oOrderStrategy = apoOrderStrategy(apoOrderStrategy.Length - 1)
        If oOrderStrategy.nExitRec <> oDP.NumRec - 1 Then Exit Sub

        Dim cSignals As CVotingSignalsBase
        cStrOrder = GetStrategyByUniqueId(oOrderStrategy.sSource)
        If cStrOrder Is Nothing Then
            'Strategy does not have sub strategies
        Else
            cSignals = oSignals.GetSignals(cStrOrder.UniqueID)
            cStrOrder.GetCurrentStops(sUniqueID, oDP, cSignals, oResult, tSettings, oStopInfo)
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Returns the chart template of the order's source strategy when the signals have children and
    ''' that strategy is loaded. Otherwise it uses the strategy named by the signals' own UniqueID,
    ''' and returns an empty string when that ID is empty.
    ''' </summary>
    Private Function StrategyTemplate(ByVal oSignals As CVotingSignalsBase, ByVal oOrder As COrderStrategy) As String
        If oSignals.NumChildSignals > 0 AndAlso StrategyLoaded(oOrder.sSource) Then
            Return Strategy(oOrder.sSource).ChartTemplate
        ElseIf oSignals.UniqueID.Length > 0 Then
            Return Strategy(oSignals.UniqueID).ChartTemplate
        Else
            Return ""
        End If
    End Function
#Region "CStrategy Autogenerated"
    Public ReadOnly Property Period(ByVal nIndex As Integer) As CPeriod Implements IStrategyManager.Period
        Get
            ' Indexes by position in mcolPeriods, not by periodicity.
            Return CType(mcolPeriods.GetByIndex(nIndex), CPeriod)
        End Get
    End Property
    Public ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod Implements IStrategyManager.Period
        Get
            ' Builds a temporary CPeriod as the lookup key, so matching depends on how CPeriod
            ' compares equal, not on object identity. A missing timeframe returns Nothing.
            Dim oKey As New CPeriod(nPeriodicity, nCompression)
            If mcolPeriods.ContainsKey(oKey) Then
                Return CType(mcolPeriods.Item(oKey), CPeriod)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property IsTimeframeEnabled(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
        Get
            ' Uses the same key lookup as Period but returns only whether the timeframe exists.
            Return mcolPeriods.ContainsKey(New CPeriod(nPeriodicity, nCompression))
        End Get
    End Property
    ''' <summary>
    ''' Returns arrays of periodicities and compressions
    ''' </summary>
    Public Sub PCArrays(ByRef anPeriods() As enuPeriodicity, ByRef anCompressions() As Short)
        ' Grows both arrays by one entry per period, in the collection's enumeration order. With
        ' no periods, the arrays passed in are returned untouched rather than emptied.
        Dim nIndex As Integer

        For Each oPeriod As CPeriod In mcolPeriods.Values
            ReDim Preserve anPeriods(nIndex), anCompressions(nIndex)
            anPeriods(nIndex) = oPeriod.Periodicity
            anCompressions(nIndex) = oPeriod.Compression
            nIndex += 1
        Next
    End Sub
    Public Function NumAnalyzedPeriods() As Integer Implements IStrategyManager.NumAnalyzedPeriods
        Dim oPeriod As CPeriod, nNumEnabled As Integer

        ' Counts only periods flagged for analysis, so the result can be smaller than the number
        ' of entries in mcolPeriods.
        For Each oPeriod In mcolPeriods.Values
            If oPeriod.Analyze Then nNumEnabled += 1
        Next oPeriod

        Return nNumEnabled
    End Function
    Public Sub ClearPeriods() Implements IStrategyManager.ClearPeriods
        mcolPeriods.Clear()
    End Sub
    Public Sub AddPeriod(ByVal oPeriod As CPeriod) Implements IStrategyManager.AddPeriod
        ' Each period is stored as both key and value, which is what lets Period and
        ' IsTimeframeEnabled find it with a new CPeriod of the same periodicity and compression.
        mcolPeriods.Add(oPeriod, oPeriod)
    End Sub
#End Region
End Class
