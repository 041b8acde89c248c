Option Strict On
Option Explicit On
Imports CallaRo

''' <summary>
''' Commission and per-trade profit routines, plus TypeProfit for a single trade and TypeProfitStats
''' for the totals across trades.
''' </summary>
Public Module modProfit

    Public Function CalculateCommissions(tCommissions As TypeTradeCommissions, oProfitData As IProfitData, ByVal fEntryValue As Single, ByVal fExitValue As Single) As Double
        Dim fCommissions As Double
        Dim fSlippage As Double

        If oProfitData.SymbolType <> enuSymbolType.SymForex Then
            ' A calculation method other than the two handled leaves both amounts at 0, so the
            ' function returns 0.
            Select Case tCommissions.nCalculationMethod
                Case enuCalculationMethod.enuDollarsPerTrade
                    fCommissions = CDbl(tCommissions.fEntryCommission + tCommissions.fExitCommission)
                    fSlippage = CDbl(tCommissions.fSlippage)

                Case enuCalculationMethod.enuPctOfValue
                    ' 100% is the Integer literal 100, not a percent operator. With an entry
                    ' commission of 0.1 on a value of 50 and an exit commission of 0.1 on 55, the
                    ' result is 0.05 + 0.055 = 0.105.
                    fCommissions = CDbl(tCommissions.fEntryCommission / 100% * fEntryValue + tCommissions.fExitCommission / 100% * fExitValue)
                    ' Slippage is charged once, on the entry value only.
                    fSlippage = CDbl(tCommissions.fSlippage / 100% * fEntryValue)
            End Select

            Return fCommissions + fSlippage
        Else
            ' Forex ignores nCalculationMethod and the exit value. The cost depends only on the
            ' entry value.
            Return CalculateForexCommissions(oProfitData, fEntryValue)
        End If

    End Function

    Public Function CalcTradePlanCommissions(tCommissions As TypeTradeCommissions, oProfitData As IProfitData, ByVal fPrice As Single, ByVal fQuantity As Single, ByVal bEntry As Boolean) As Single
        ' fQuantity used only in case of forex to calculate number of lots

        Dim fCommissions As Single
        Dim fSlippage As Single
        Dim fTotalCommission As Double

        If oProfitData.SymbolType <> enuSymbolType.SymForex Then
            Select Case tCommissions.nCalculationMethod
                Case enuCalculationMethod.enuDollarsPerTrade
                    If bEntry Then
                        fCommissions = tCommissions.fEntryCommission
                        ' Slippage is only added on the entry side. Exits pay the commission
                        ' alone.
                        fSlippage = tCommissions.fSlippage
                    Else
                        fCommissions = tCommissions.fExitCommission
                    End If

                Case enuCalculationMethod.enuPctOfValue
                    If bEntry Then
                        fCommissions = tCommissions.fEntryCommission / 100% * fPrice
                        fSlippage = tCommissions.fSlippage / 100% * fPrice

                    Else
                        fCommissions = tCommissions.fExitCommission / 100% * fPrice
                    End If
            End Select

            ' The sum is formed in Single precision before it is widened.
            fTotalCommission = CDbl(fCommissions + fSlippage)
        Else
            If bEntry Then
                fTotalCommission = CalculateForexCommissions(oProfitData, fPrice)
            Else
                ' Forex exits carry no cost here. The whole forex charge is taken on entry.
                fTotalCommission = 0
            End If
        End If

        ' Every branch is scaled by the absolute quantity, not only the forex one, so a sign on
        ' fQuantity never changes the cost. For example, entry 5 plus slippage 1 at quantity -200
        ' gives 1200.
        CalcTradePlanCommissions = CSng(fTotalCommission) * Math.Abs(fQuantity)

    End Function

    Public Function CalculateForexCommissions(oProfitData As IProfitData, ByVal fEntryValue As Single) As Double
        Return modBrokerSDK.CalculateForexCommissions(oProfitData, fEntryValue)
    End Function

    ''' <summary>
    ''' The fixed Guid gives the structure a stable COM identity, so changing it breaks any binding
    ''' that relies on it.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("9A3F69F6-7992-4598-A9CB-F4934AF749AD")> _
    Public Structure TypeProfit
        Public fGross As Double                       'point gain or loss prior to commisions
        Public fNet As Double                         'Point gain or loss after commisions
        Public fPctGross As Single                  'Percent gain or loss prior to commissions
        Public fPctNet As Single                    'Percent gain or loss after commissions
        Public fAPRGross As Single                  'Annual Percent Return prior to commisions
        Public fAPRNet As Single                    ' APR after commissions

        Public Sub Clear()
            fGross = 0
            fNet = 0
            fPctGross = 0
            fPctNet = 0
            fAPRNet = 0
            fAPRGross = 0
        End Sub

        Public Sub Calculate(ByVal nBarsInTrade As Integer, _
                            ByVal nNumBarsPerYear As Integer, _
                            ByVal oProfitData As IProfitData, _
                            ByVal fCommissions As Double, _
                            ByVal nSigSign As modSignals.enuSigSign, _
                            ByVal nBarEntry As Integer, _
                            ByVal fPriceEntry As Single, _
                            ByVal nBarExit As Integer, _
                            ByVal fPriceExit As Single)

            Dim fDenominator As Double

            ' A failed SetMargin or SetExchangeRate zeroes all six results and returns. Every path
            ' through this method assigns all six fields, so a reused instance never keeps numbers
            ' from an earlier trade.
            If nBarEntry >= 0 Then
                If Not oProfitData.SetMargin(nBarEntry, fPriceEntry) Then
                    fGross = 0
                    fNet = 0
                    fAPRNet = 0
                    fAPRGross = 0
                    fPctGross = 0
                    fPctNet = 0
                    Return
                End If
            End If

            If nBarExit >= 0 Then
                ' ExchangeRate is only refreshed when nBarExit is not negative. Otherwise the
                ' enuAC2C/else branch below uses whatever rate oProfitData already holds.
                If Not oProfitData.SetExchangeRate(nBarExit, fPriceExit) Then
                    fGross = 0
                    fNet = 0
                    fAPRNet = 0
                    fAPRGross = 0
                    fPctGross = 0
                    fPctNet = 0
                    Return
                End If
            End If

            ' Futures return on price times PriceFactor, margin symbols return on Margin, and all
            ' others return on the entry price.
            If oProfitData.SymbolType = enuSymbolType.SymFuture Then
                fDenominator = fPriceEntry * oProfitData.PriceFactor
            ElseIf (oProfitData.UseMargin()) Then
                fDenominator = oProfitData.Margin
            Else
                fDenominator = fPriceEntry
            End If

            ' A zero denominator or no direction yields all zeros instead of a division.
            If fDenominator = 0 Or nSigSign = modSignals.enuSigSign.enuNone Then
                fGross = 0
                fNet = 0
                fAPRNet = 0
                fAPRGross = 0
                fPctGross = 0
                fPctNet = 0
            Else
                If oProfitData.SymbolType = enuSymbolType.SymForex Then
                    Dim fPipValueInUSD As Double
                    Dim fPipDifference As Double

                    If oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuAC2C Then
                        ' The pip value times the pip count gives the gross result. For example,
                        ' Pip 0.0001 and PriceFactor 100000 give a pip value of 10, and a 0.0050
                        ' move gives 50 pips and a gross of 500.
                        fPipValueInUSD = oProfitData.Pip * oProfitData.PriceFactor
                        fPipDifference = CDbl((fPriceExit - fPriceEntry) * CInt(nSigSign) / oProfitData.Pip)

                        fGross = fPipValueInUSD * fPipDifference
                    ElseIf oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuC2AC Then
                        ' This branch divides the pip value by the exit price.
                        fPipValueInUSD = oProfitData.Pip * oProfitData.PriceFactor / fPriceExit
                        fPipDifference = CDbl((fPriceExit - fPriceEntry) * CInt(nSigSign) / oProfitData.Pip)

                        fGross = fPipValueInUSD * fPipDifference

                    Else ' vbc2ac
                        ' This branch divides the pip value by the exchange rate loaded at the
                        ' exit bar.
                        fPipValueInUSD = oProfitData.Pip * oProfitData.PriceFactor / oProfitData.ExchangeRate
                        fPipDifference = CDbl((fPriceExit - fPriceEntry) * CInt(nSigSign) / oProfitData.Pip)

                        fGross = fPipValueInUSD * fPipDifference
                    End If
                Else
                    ' Gross is the price move multiplied by the integer value of nSigSign and by
                    ' PriceFactor. For example, 100 to 103 with PriceFactor 50 gives 150 times
                    ' that value.
                    fGross = (fPriceExit - fPriceEntry) * CInt(nSigSign) * oProfitData.PriceFactor
                End If

                ' Percentages are rounded to 2 decimals here, and the APR below is built from the
                ' rounded figures.
                fPctGross = CSng(Math.Round(fGross / fDenominator * 100.0#, 2))

                ' fCommissions must already be in the same units as fGross. The signal-based
                ' callers pass 0.
                fNet = fGross - fCommissions
                fPctNet = CSng(Math.Round(fNet / fDenominator * 100.0#, 2))

                If nBarsInTrade > 0 Then
                    fAPRNet = CSng(Math.Round(CDbl(fPctNet * nNumBarsPerYear / CSng(nBarsInTrade)), 2))
                    fAPRGross = CSng(Math.Round(CDbl(fPctGross * nNumBarsPerYear / CSng(nBarsInTrade)), 2))
                ElseIf nBarsInTrade = 0 Then
                    fAPRNet = CSng(Math.Round(CDbl(fPctNet * nNumBarsPerYear / CSng(1)), 2))
                    fAPRGross = CSng(Math.Round(CDbl(fPctGross * nNumBarsPerYear / CSng(1)), 2))
                Else
                    fAPRNet = 0
                    fAPRGross = 0
                End If
            End If

        End Sub

        Public Sub Calculate(ByVal alTBO() As Integer, _
                             ByVal nNumBarsPerYear As Integer, _
                             ByVal oProfitData As IProfitData, _
                             ByVal fCommissions As Double, _
                             ByVal nSigSign As modSignals.enuSigSign, _
                             ByVal nBarEntry As Integer, _
                             ByVal fPriceEntry As Single, _
                             ByVal nBarExit As Integer, _
                             ByVal fPriceExit As Single)

            ' overload which does the TBO calculation
            Calculate(alTBO(nBarExit) - alTBO(nBarEntry), nNumBarsPerYear, oProfitData, fCommissions, nSigSign, nBarEntry, fPriceEntry, nBarExit, fPriceExit)

        End Sub


        ' THIS IS THE calculate specific to the order structure used by the strategy object
        Public Sub Calculate(ByVal alTBO() As Integer, _
                            ByVal nNumBarsPerYear As Integer, _
                            ByVal oProfitData As IProfitData, _
                            tCommissions As TypeTradeCommissions, _
                            ByRef oOrder As COrderStrategy)


            ' calculate commissions and call the lower level calculate
            If oOrder.fEntryValue = 0 Or oOrder.fExitValue = 0 Then
                oOrder.fProfitPctGross = 0
                oOrder.fProfitPctNet = 0
                oOrder.fAPR = 0
            Else
                ' The order's stored margin and exit exchange rate are loaded before the
                ' commission and profit are computed.
                oProfitData.SetCalculatedFields(oOrder.fMargin, oOrder.fExitExchangeRate)
                Dim dblCommissions As Double = CalculateCommissions(tCommissions, oProfitData, oOrder.fEntryValue, oOrder.fExitValue)
                Calculate(alTBO, nNumBarsPerYear, oProfitData, dblCommissions, oOrder)
            End If

        End Sub


        ' this overload does the intermediate calculations specific to our order structure
        Public Sub Calculate(ByVal alTBO() As Integer, _
                            ByVal nNumBarsPerYear As Integer, _
                            ByVal oProfitData As IProfitData, _
                            ByVal fCommissions As Double, _
                            ByRef oOrder As COrderStrategy)

            Dim nSigSign As modSignals.enuSigSign

            ' bLong maps only to long or short, so this path never passes enuNone.
            nSigSign = CType(IIf(oOrder.bLong = True, modSignals.enuSigSign.enuLong, modSignals.enuSigSign.enuShort), modSignals.enuSigSign)

            Calculate(alTBO, nNumBarsPerYear, oProfitData, fCommissions, nSigSign, oOrder.nEntryRec, oOrder.fEntryValue, oOrder.nExitRec, oOrder.fExitValue)

            oOrder.fProfitPctGross = fPctGross
            oOrder.fProfitPctNet = fPctNet
            ' The order's fAPR receives the net APR. The gross APR is not stored on the order.
            oOrder.fAPR = fAPRNet

        End Sub

    End Structure


    <System.Runtime.InteropServices.Guid("A951E522-C31A-4F2D-A7F2-7CC66E4097CC")> _
    Public Structure TypeProfitStats
        Public nNumLongs As Integer                  ' The total number of long trades executed.
        Public nNumProfLongs As Integer              ' The number of profitable long trades
        Public fLongAPRNet As Single                 ' The total Annualized Net ROI (% return on investment) for long trades
        Public nNumShorts As Integer                 ' The total number of short trades
        Public nNumProfShorts As Integer             ' The total number of profitable short trades
        Public fShortAPRNet As Single                ' the total annualized net return for short trades
        Public fTotalAPRNet As Single                ' the total annualized net return for all trades
        ''' <summary>
        ''' Accumulate adds per-trade net percentages here, not point amounts.
        ''' </summary>
        Public fTotalNet As Single                  ' the total net in points achieved by all trades.
        ''' <summary>
        ''' Holds the sum of the spans passed to Accumulate, which are record differences.
        ''' </summary>
        Public nDaysInTrade As Integer               ' The total number of bars that we were in trades.  Note that for non-daily strategies, the number in days is derived as NumTradeBars * (1440/strategy.intradayInterval)...so if 10 bars are used in a 5 minute interface, then in days it's (10*(1440/5))1440
        Public fAPR As Single                       ' the Annualized percentage return 
        Public fAvgPerTrade As Single               ' average amount gained in points per trade
        Public fSignificanceRating As Single        ' The statistical significance of the strategy, rating the validity of the strategy (range 0-99)
        ''' <summary>
        ''' Rounded half to even. It is 0 when there are no trades.
        ''' </summary>
        Public nHitRate As Integer                  ' the percentage of winning trades

        Public Sub Clear()

            nNumLongs = 0
            nNumProfLongs = 0
            fLongAPRNet = 0
            nNumShorts = 0
            nNumProfShorts = 0
            fShortAPRNet = 0
            fTotalAPRNet = 0
            fTotalNet = 0
            nDaysInTrade = 0
            fAPR = 0
            fAvgPerTrade = 0
            fSignificanceRating = 0
            nHitRate = 0

        End Sub


        ''' <summary>
        ''' This method changes only the orders passed in. The results are written back into each
        ''' array element, and no TypeProfitStats totals are altered.
        ''' </summary>
        Public Shared Sub CalculateOrders(ByVal alTBO() As Integer, _
                                            ByVal nNumBarsPerYear As Integer, _
                                            ByVal oProfitData As IProfitData, _
                                            tCommisions As TypeTradeCommissions, _
                                            ByVal aoOrders() As COrderStrategy, _
                                            ByVal nNumOrders As Integer)
            ' ----------------------------------------------------------------------------
            ' Description   : re-calculates profits on an array of orders...typically does this
            '                 because the commission data has changed.
            ' Parameters    : alTBO - the tradingbardate offset array
            '                 oProfitData - the profit calc object
            '                 tCommissions - the commission structure to use
            '                 aoOrders - the order array to re-calc
            '                 nNumOrders - the number of orders in the array
            ' Returns       : n/a
            ' Comments      : reset and re-calc the profitstats in the order array
            ' Revision history:
            '   07/20/2006 fix the logic for EOD orders which were both signaled and executed on the same bar
            '   09/19/2007 Fixed check to prevent calculating orders when both entry signal and either entry
            '              execution variable or exit execution variable is zero.
            ' ----------------------------------------------------------------------------
            ' oCommissions must be initialized outside of this sub if any of the trades to be processed are EOD trades

            Dim nOrder As Integer
            ' One TypeProfit is reused for every order. Each Calculate call overwrites the fields
            ' it needs.
            Dim oProfit As TypeProfit

            For nOrder = 0 To nNumOrders - 1
                ' An order needs a nonzero exit record, both execution fields, and both values
                ' before it is recalculated. Any other order keeps its previous figures.
                If aoOrders(nOrder).nExitRec <> 0 Then
                    'if the order had both an entry and exit signal on the same record, the Entry executed == exit executed
                    If aoOrders(nOrder).nEntryExecution <> 0 And aoOrders(nOrder).nExitExecution <> 0 And _
                        aoOrders(nOrder).fEntryValue <> 0 And aoOrders(nOrder).fExitValue <> 0 Then
                        oProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, tCommisions, aoOrders(nOrder))
                    End If
                End If
            Next nOrder

        End Sub


        Public Sub Calculate(ByVal anSig() As Integer, _
                            ByVal anRec() As Integer, _
                            ByVal nNumSignals As Integer, _
                            ByVal afClose() As Single, _
                            ByVal alTBO() As Integer, _
                            ByVal nNumBarsPerYear As Integer, _
                            ByVal oProfitData As IProfitData, _
                            nRecStart As Integer, _
                            nNumRec As Integer)
            ' ----------------------------------------------------------------------------
            ' Description   : summarizes info. from a sig. struc. into the summary record
            ' Parameters    : aSig() - the signal array
            '                 alTBO - the tradingbar offset array
            '                 nNumSignals - the number of filled signal array elements
            '                 vSummary - the summary record
            ' Returns       : n/a
            ' Comments      : 
            ' Revision history:
            ' 10/23/2006 Created
            ' ----------------------------------------------------------------------------
            ' info. of interest calculated include: total #trades, net pts., net roi
            ' num. long trades, num. prof. long trades, net roi of long trades,
            ' num short trades, num prof short trades, net roi of short trades,
            ' avg net roi by trade, avg over/under performance vs. buyhold
            ' calculates the long and short proceeds.  If current position is flat
            ' at the end of the simulation, then this means an investment of 1 point
            ' on the first long, and when exited, will be multiplied by the proceeds ratio
            '
            'nXX - is the signal array number to be considered
            'nYY - is the record which corresponds to the signal array's record
            'nEnt - is the record where a trade is entered
            'nExt - is the record where a trade is exited
            ' entry or exit will mark the other as 0 when they occur simultaneously
            ' nExt must be different than the currently held nEntry record in order for processing
            '   that is, MUST specify a difft. record for exit and entry.
            ' futures:  fPoints = fExit - fEntry, fROI = 100 * fPoints/(fEntry)
            ' stock:    fPoints = 100 + 100 * (fChg-1)
            ' forex:    fPoints = like futures, except considering # digits rep. a point
            ' currently:   percent variance: 100 * (fClose - fBuyHold)/abs fBuyHold
            ' ROI * 252/(Ext-nEntry) because 252 equals the trading days per yr.
            ' short ROI is: proceeds*252/(Ext-Ent)
            ' account for possibility that signal is issued but balance is zero, all cash is
            ' used up.
            ' if user lives with a position through a split, it gets reflected in the prices
            ' at exit price...which means there could be 1:1,000,000,000 splits (does not cause overflow)
            '
            ' If nExt = -1 --> current pos. is flat
            ' The summary record accumulations resume where they left off, that is continuously
            '       adding to existing data in the summary record.  When a position turns flat,
            '       then the rest of the cells in the structure are recalculated with statistics.
            ' nSig meaning and sign BEFORE and sign AFTER 
            '1   0-0  Long a long position (just a buy or sell)
            '2   1-0  Long from Short
            '3   2-0  Long to Flat
            '4   0-1  Short from a short (sell short more)
            '5   1-1  Short a short position
            '6   2-1  Short to a Flat
            '7   0-2  Flat to long
            '8   1-2  Flat to short
            '9  NA    Reverse long-short
            '10 NA    Reverse short to long
            '11-20    Short and long limit orders are also in
            '

            ' regarding annualized tracking with intraday
            ' nNumBarsPerYear = 252 for daily
            ' number of bars per year means the total number of bars that the strategy should raise, so for
            ' 30 minute bars, nNumBarsPerYear = 252 * 13 = 3276
            ' nNumBars = number of bars held in trade  <--- pls. reconnect this note.
            '           nNumBars = nExt - nEnt            in daily
            '           nNumDays = 1440/cPriceData.nTimeInterval * (nExt - nEnt)    ''''MADE from nNumBarsInTrade
            '           nFrac = 1440/(nEnt - nExt) 
            '       while in daily...approximated by the integer division

            Dim nRec As Integer
            Dim nEntry As Integer, nExit As Integer, nSigSign As modSignals.enuSigSign
            Dim nExtSign As modSignals.enuSigSign
            Dim oProfit As TypeProfit

            ' Only a non-positive range clears the record. Otherwise the totals are added on top
            ' of whatever the structure already holds, so the caller must Clear first to get
            ' figures for one run only.
            If nNumRec <= 0 Then
                Clear()
                Exit Sub
            End If

            For nRec = 0 To nNumSignals - 1
                ' quit after we get to nRangeEnd - 1
                If anRec(nRec) >= nRecStart + nNumRec Then Exit For
                If anRec(nRec) < nRecStart Then Continue For


                ' Process a signal from this bar
                If anSig(nRec) <> 0 And (anSig(nRec) And &H200000) = 0 Then
                    ' Process an exit if it is an exit and we are in a trade
                    If ((anSig(nRec) And &HC0000) <> 0) And (nSigSign <> modSignals.enuSigSign.enuNone) Then
                        ' recorded a double exit...calculate the profit for previous entry, exit
                        nExit = anRec(nRec)

                        ' Profit is taken from closing prices with zero commissions, so net and
                        ' gross are equal in these statistics.
                        Call oProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, nSigSign, nEntry, afClose(nEntry), nExit, afClose(nExit))
                        ' The day count passed here is the record difference. The APR inside
                        ' oProfit uses the alTBO difference instead, so the two can differ.
                        Call Accumulate(nSigSign, nExit - nEntry, oProfit)
                        ' flat it to show it's an exit only signal.
                        nSigSign = modSignals.enuSigSign.enuNone
                    End If
                    ' Process an entry if it is an entry
                    If (anSig(nRec) And &H100000) = 0 Then
                        nExtSign = OrderSign(anSig(nRec))
                        ' A signal whose OrderSign is none leaves the current direction and entry
                        ' record unchanged. An entry while already in a trade moves nEntry to this
                        ' record without accumulating the earlier span.
                        If nExtSign <> modSignals.enuSigSign.enuNone Then
                            nSigSign = nExtSign
                            nEntry = anRec(nRec)
                        End If
                    End If
                End If
            Next nRec

            ' process an outstanding trade
            If nSigSign <> modSignals.enuSigSign.enuNone Then
                nExit = nRecStart + nNumRec - 1
                ' An open trade is closed at the last record of the range. A trade entered on that
                ' last record has no span and is dropped.
                If nExit > nEntry Then      'need to allow for this, for limit entries on the last bar.
                    Call oProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, nSigSign, nEntry, afClose(nEntry), nExit, afClose(nExit))
                    Call Accumulate(nSigSign, nExit - nEntry, oProfit)
                End If
            End If

            ' calculate derived stats
            Call CalculateDerivedStats(nNumBarsPerYear)

        End Sub

        ' Browse through array of signals and accumulate all trades into this summary object.
        Public Sub Calculate(ByVal anSig() As Integer, _
                            ByVal afClose() As Single, _
                            ByVal alTBO() As Integer, _
                            ByVal nNumBarsPerYear As Integer, _
                            ByVal oProfitData As IProfitData, _
                            nRecStart As Integer, _
                            nNumRec As Integer)
            ' ----------------------------------------------------------------------------
            ' Description   : summarizes info. from a sig. struc. into the summary record
            ' Parameters    : aSig() - the signal array
            '                 alTBO - the tradingbar offset array
            '                 nNumSignals - the number of filled signal array elements
            '                 vSummary - the summary record
            ' Returns       : n/a
            ' Comments      : 
            ' Revision history:
            ' 10/23/2006 Created
            ' ----------------------------------------------------------------------------
            ' info. of interest calculated include: total #trades, net pts., net roi
            ' num. long trades, num. prof. long trades, net roi of long trades,
            ' num short trades, num prof short trades, net roi of short trades,
            ' avg net roi by trade, avg over/under performance vs. buyhold
            ' calculates the long and short proceeds.  If current position is flat
            ' at the end of the simulation, then this means an investment of 1 point
            ' on the first long, and when exited, will be multiplied by the proceeds ratio
            '
            'nXX - is the signal array number to be considered
            'nYY - is the record which corresponds to the signal array's record
            'nEnt - is the record where a trade is entered
            'nExt - is the record where a trade is exited
            ' entry or exit will mark the other as 0 when they occur simultaneously
            ' nExt must be different than the currently held nEntry record in order for processing
            '   that is, MUST specify a difft. record for exit and entry.
            ' futures:  fPoints = fExit - fEntry, fROI = 100 * fPoints/(fEntry)
            ' stock:    fPoints = 100 + 100 * (fChg-1)
            ' forex:    fPoints = like futures, except considering # digits rep. a point
            ' currently:   percent variance: 100 * (fClose - fBuyHold)/abs fBuyHold
            ' ROI * 252/(Ext-nEntry) because 252 equals the trading days per yr.
            ' short ROI is: proceeds*252/(Ext-Ent)
            ' account for possibility that signal is issued but balance is zero, all cash is
            ' used up.
            ' if user lives with a position through a split, it gets reflected in the prices
            ' at exit price...which means there could be 1:1,000,000,000 splits (does not cause overflow)
            '
            ' If nExt = -1 --> current pos. is flat
            ' The summary record accumulations resume where they left off, that is continuously
            '       adding to existing data in the summary record.  When a position turns flat,
            '       then the rest of the cells in the structure are recalculated with statistics.
            ' nSig meaning and sign BEFORE and sign AFTER 
            '1   0-0  Long a long position (just a buy or sell)
            '2   1-0  Long from Short
            '3   2-0  Long to Flat
            '4   0-1  Short from a short (sell short more)
            '5   1-1  Short a short position
            '6   2-1  Short to a Flat
            '7   0-2  Flat to long
            '8   1-2  Flat to short
            '9  NA    Reverse long-short
            '10 NA    Reverse short to long
            '11-20    Short and long limit orders are also in
            '

            ' regarding annualized tracking with intraday
            ' nNumBarsPerYear = 252 for daily
            ' number of bars per year means the total number of bars that the strategy should raise, so for
            ' 30 minute bars, nNumBarsPerYear = 252 * 13 = 3276
            ' nNumBars = number of bars held in trade  <--- pls. reconnect this note.
            '           nNumBars = nExt - nEnt            in daily
            '           nNumDays = 1440/cPriceData.nTimeInterval * (nExt - nEnt)    ''''MADE from nNumBarsInTrade
            '           nFrac = 1440/(nEnt - nExt) 
            '       while in daily...approximated by the integer division

            Dim nRec As Integer
            Dim nEntry As Integer, nExit As Integer, nSigSign As modSignals.enuSigSign
            Dim nExtSign As modSignals.enuSigSign
            Dim oProfit As TypeProfit

            If nNumRec <= 0 Then
                Clear()
                Exit Sub
            End If

            For nRec = nRecStart To anSig.Length - 1
                ' quit after we get to nRangeEnd - 1
                If nRec >= nRecStart + nNumRec Then Exit For

                ' Process a signal from this bar
                If anSig(nRec) <> 0 And (anSig(nRec) And &H200000) = 0 Then
                    ' Process an exit if it is an exit and we are in a trade
                    If ((anSig(nRec) And &HC0000) <> 0) And (nSigSign <> modSignals.enuSigSign.enuNone) Then
                        ' recorded a double exit...calculate the profit for previous entry, exit
                        nExit = nRec


                        oProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, nSigSign, nEntry, afClose(nEntry), nExit, afClose(nExit))
                        Call Accumulate(nSigSign, nExit - nEntry, oProfit)
                        ' flat it to show it's an exit only signal.
                        nSigSign = modSignals.enuSigSign.enuNone

                    End If

                    ' Process an entry if it is an entry
                    If (anSig(nRec) And &H100000) = 0 Then
                        nExtSign = OrderSign(anSig(nRec))
                        If nExtSign <> modSignals.enuSigSign.enuNone Then
                            nSigSign = nExtSign
                            nEntry = nRec
                        End If
                    End If
                End If

            Next nRec

            ' process an outstanding trade
            If nSigSign <> modSignals.enuSigSign.enuNone Then
                'changed this to allow for fixed date at end of analysis
                nExit = nRecStart + nNumRec - 1

                ' This is the same rule as the other overload: an entry on the final record of the
                ' range is not counted.
                If nExit > nEntry Then      'need to allow for this, for limit entries on the last bar.
                    oProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, nSigSign, nEntry, afClose(nEntry), nExit, afClose(nExit))
                    Call Accumulate(nSigSign, nExit - nEntry, oProfit)
                End If
            End If

            ' calculate derived stats
            Call CalculateDerivedStats(nNumBarsPerYear)

        End Sub

        Public Function Calculate(ByVal alTBO() As Integer, _
                             ByVal afClose() As Single, _
                             ByVal nNumBarsPerYear As Integer, _
                             ByVal oProfitData As IProfitData, _
                             aoOrders() As COrderStrategy, _
                             ByVal nNumOrders As Integer, _
                             ByVal nStartRec As Integer, _
                             ByVal nNumRec As Integer) As Boolean
            ' ----------------------------------------------------------------------------
            ' Description   : summarizes info. from an order structure into the summary record
            ' Parameters    : alTBO - the tradingbar offset array
            '                 nNumBarsPerYear - number of bars per year, for year stats
            '                 aoOrders() - the signal array
            '                 nNumOrders - the number of filled signal array elements
            '                 nStartRec - the first bar included in the stats
            '                 nNumRec - the number of records
            ' Returns       : n/a
            ' Comments      : orders should be presorted by entry date, which is special 
            '               : for limit entry orders...
            ' Revision history:
            '               : copied from calculate summary record, which is used to run standalone
            '               : test system and which uses signals and GetPts, this one uses order structure
            '               : which is used by strategy.  Both have same caluclation though.  Orders must
            '               : make it easier to update the order struc. with pts info.
            ' ----------------------------------------------------------------------------
            ' info. of interest calculated include: total #trades, net pts., net roi
            ' num. long trades, num. prof. long trades, net roi of long trades,
            ' num short trades, num prof short trades, net roi of short trades,
            ' avg net roi by trade, avg over/under performance vs. buyhold
            ' calculates the long and short proceeds.  If current position is flat
            ' at the end of the simulation, then this means an investment of 1 point
            ' on the first long, and when exited, will be multiplied by the proceeds ratio
            '
            'nXX - is the signal array number to be considered
            'nYY - is the record which corresponds to the signal array's record
            'nEnt - is the record where a trade is entered
            'nExt - is the record where a trade is exited
            ' entry or exit will mark the other as 0 when they occur simultaneously
            ' nExt must be different than the currently held nEntry record in order for processing
            '   that is, MUST specify a difft. record for exit and entry.
            ' futures:  fPoints = fExit - fEntry, fROI = 100 * fPoints/(fEntry)
            ' stock:    fPoints = 100 + 100 * (fChg-1)
            ' forex:    fPoints = like futures, except considering # digits rep. a point
            ' currently:   percent variance: 100 * (fClose - fBuyHold)/abs fBuyHold
            ' ROI * 252/(Ext-nEntry) because 252 equals the trading days per yr.
            ' short ROI is: proceeds*252/(Ext-Ent)
            ' account for possibility that signal is issued but balance is zero, all cash is
            ' used up.
            ' if user lives with a position through a split, it gets reflected in the prices
            ' at exit price...which means there could be 1:1,000,000,000 splits (does not cause overflow)
            '
            ' If nExt = -1 --> current pos. is flat
            ' The summary record accumulations resume where they left off, that is continuously
            '       adding to existing data in the summary record.  When a position turns flat,
            '       then the rest of the cells in the structure are recalculated with statistics.
            ' nSig meaning and sign BEFORE and sign AFTER 
            '1   0-0  Long a long position (just a buy or sell)
            '2   1-0  Long from Short
            '3   2-0  Long to Flat
            '4   0-1  Short from a short (sell short more)
            '5   1-1  Short a short position
            '6   2-1  Short to a Flat
            '7   0-2  Flat to long
            '8   1-2  Flat to short
            '9  NA    Reverse long-short
            '10 NA    Reverse short to long
            '11-20    Short and long limit orders are also in
            '

            ' regarding annualized tracking with intraday
            ' nNumBarsPerYear = 252 for daily
            ' number of bars per year means the total number of bars that the strategy should raise, so for
            ' 30 minute bars, nNumBarsPerYear = 252 * 13 = 3276
            ' nNumBars = number of bars held in trade  <--- pls. reconnect this note.
            '           nNumBars = nExt - nEnt            in daily
            '           nNumDays = 1440/cPriceData.nTimeInterval * (nExt - nEnt)    ''''MADE from nNumBarsInTrade
            '           nFrac = 1440/(nEnt - nExt) 
            '       while in daily...approximated by the integer division

            Dim nOrder As Integer
            Dim nSigSign As modSignals.enuSigSign
            Dim nEntry As Integer, nExit As Integer
            Dim oProfit As TypeProfit
            Dim bCalcProfit As Boolean

            If nNumRec <= 0 Then
                Clear()
                Return False
            End If

            For nOrder = 0 To nNumOrders - 1
                ' quit after we get to nRangeEnd - 1
                If aoOrders(nOrder).nEntryRec >= nStartRec + nNumRec - 1 Then Exit For

                ' criteria to consider the order for profit analysis
                '       order must have an entry execution and a manual or other type of exit
                '       or an automatic exit at end of the PS period
                '       therefore cannot have an order with an entry execution and no exit (entry still open)
                '       for now, shoud branch down into GetOrderPts for the specific case of entry with end of PS
                '           and if not do the old fashioned stuff
                ' criteria for order to be included in the profit analysis:
                If aoOrders(nOrder).nEntryRec >= nStartRec Then
                    ' open position gets reflected in the last traded price of the high and low trigger variables acc.

                    ' calculate points!
                    ' always assumes the profit calc object is set for the preceding time period of the prices
                    If aoOrders(nOrder).nEntryExecution <> 0 And aoOrders(nOrder).nExitExecution <> 0 Then
                        If aoOrders(nOrder).bLong = True Then
                            nSigSign = modSignals.enuSigSign.enuLong
                        Else
                            nSigSign = modSignals.enuSigSign.enuShort
                        End If
                        ' we already have the order's profit #s, so just forward to Accumulate
                        oProfit.fPctGross = aoOrders(nOrder).fProfitPctGross
                        oProfit.fPctNet = aoOrders(nOrder).fProfitPctNet
                        oProfit.fAPRNet = aoOrders(nOrder).fAPR
                        nExit = aoOrders(nOrder).nExitRec
                        Call Accumulate(nSigSign, nExit - aoOrders(nOrder).nEntryRec, oProfit)
                        bCalcProfit = True
                    End If
                End If
            Next nOrder

            ' calculate derived stats
            Call CalculateDerivedStats(nNumBarsPerYear)
            ' Returns True only if at least one order was accumulated. The derived stats are
            ' recomputed either way.
            Return bCalcProfit

        End Function

        Private Sub Accumulate(ByVal nSigSign As modSignals.enuSigSign, _
                              ByVal nNumDaysInTrade As Integer, _
                              ByVal tProfit As TypeProfit)

            ' increment the stats in the summary record
            ' note - caller ensure that the nSig is not 0, which just tells us something happened
            '   but it really doesn't count as a trade.
            ' nSigSign determines whether the long or short record is accumulated
            ' nSigSign and nNumDaysInTrade allows accumulating i.e. long, 10 days, performance

            ' make sure no overflow in the data
            '   we should dimension as double for the result and days since numbers can grow large fast
            Dim fPctNet As Single = tProfit.fPctNet
            Dim fAPRNet As Single = tProfit.fAPRNet

            ' check for "no signal"
            If nSigSign = modSignals.enuSigSign.enuNone Then Exit Sub
            ' check for error in days data
            If nNumDaysInTrade < 0 Then Exit Sub

            ' catch that CStr(...)= overflow
            fTotalAPRNet += fAPRNet
            ' fTotalNet sums each trade's net percent, so it is a sum of percentages.
            fTotalNet += fPctNet
            ' The spans added here are the record differences supplied by the caller.
            nDaysInTrade += CInt((nNumDaysInTrade))

            ' total proceeds
            ' note:  array filled w/ 1 for % chg = 0
            If nSigSign = modSignals.enuSigSign.enuLong Then
                nNumLongs += 1
                'otherwise funny if you exit and enter long w/same price im click
                '   any profit (premium) should be counted.
                nNumProfLongs += CShort(IIf(fAPRNet > 0, 1, 0))
                fLongAPRNet += (fAPRNet)
            Else
                ' Any direction other than long is counted as short. enuNone never gets here
                ' because it was filtered out above.
                nNumShorts += 1
                nNumProfShorts += CShort(IIf(fAPRNet > 0, 1, 0))
                fShortAPRNet += (fAPRNet)
            End If

        End Sub

        Private Sub CalculateDerivedStats(ByVal nNumBarsPerYear As Integer)

            If nDaysInTrade > 0 Then
                ' For example, a total of 12 percent over 120 bars in trade with 252 bars per year
                ' gives 25.2.
                fAPR = CSng(Math.Round(CDbl(fTotalNet * nNumBarsPerYear / nDaysInTrade), 2))
            Else
                fAPR = 0
            End If

            If nNumLongs + nNumShorts > 0 Then
                nHitRate = HitRate((nNumLongs + nNumShorts), nNumProfLongs + nNumProfShorts)
                ' This is the mean net percent per trade, rounded to 2 decimals.
                fAvgPerTrade = CSng(Math.Round(CDbl(fTotalNet / (nNumLongs + nNumShorts)), 2))
                fSignificanceRating = CSng(SignificanceRating((nNumLongs + nNumShorts), nNumProfLongs + nNumProfShorts))
            Else
                nHitRate = 0
                fAvgPerTrade = 0
                fSignificanceRating = 0
            End If

        End Sub

        Private Shared Function HitRate(ByVal nTotalTrades As Integer, ByVal nProfitTrades As Integer) As Integer

            If (nTotalTrades = 0) Then
                HitRate = 0
            Else
                ' Math.Round rounds halves to even, so 5 winners of 8 (62.5) gives 62.
                HitRate = CInt(Math.Round(nProfitTrades / nTotalTrades * 100))
            End If

        End Function

        Public Shared Function SignificanceRating(ByVal nTotalTrades As Integer, ByVal nProfitTrades As Integer) As Double

            'This function is used to calculate the statistical significance of a strategy.

            ' -----------When you design a strategy for your trading softwareyou want to know its signficance.
            ' -----------What is statistical significance? Statistical significance represents the probability that
            ' -----------a relationship between two or more variables is caused by something other than random 
            ' -----------chance. Statistical significance is determined by means of statistical tests. In other words,
            ' -----------statistical signifigance is a probability function. It gives you a probability.
            ' -----------Obviously, we do not want an insignificant result in our trading strategies. The higher the 
            ' -----------probability that a relationship between two or more variables will be caused by something 
            ' -----------other than random chance, the better our strategy is.
            ' -----------We use the Master's formula where

            ' x = ( n k ) p k q n-k + ( n k+1 ) p k+1 q n-1-k....+p n

            ' where:
            '          x = Statistical significance
            '         n = Number of trades
            '         k = (number of trades)Hb
            '         Hb= Its rate of winning trades
            '          p = Hb = 1-q
            '          q = 1-Hb =1-p


            ' first determine which is larger, number of profit trades or losing trades
            ' determines the direction from which we will enumerate the probabilities.
            ' note, how does the hitrate fit into it then?
            ' -----------The statistical significance formula above enumerates sums from 0 up to n
            Dim k As Integer
            Dim l As Integer
            Dim nbtm As Integer
            Dim dblProbability As Double
            Dim dblChooseFactor As Double
            Dim dblBinomialDist As Double
            Dim dblExpected As Double
            Dim dblDenominator As Double
            Dim localSigRat As Double

            dblProbability = 1D
            dblDenominator = 1D

            ' The larger of winners and losers becomes nbtm, so the sums below always run from the
            ' majority count up to nTotalTrades, whichever side holds the majority.
            If (nProfitTrades < nTotalTrades - nProfitTrades) Then
                nbtm = nTotalTrades - nProfitTrades
            Else
                nbtm = nProfitTrades
            End If

            ' The product runs from nTotalTrades down to nbtm + 1. It is then divided by
            ' Factorial(nTotalTrades - nbtm) and by 2 to the power nTotalTrades to give the first
            ' term.
            For k = nTotalTrades To nbtm + 1 Step -1
                dblDenominator = dblDenominator * k
            Next k
            dblExpected = modMathUtils.Factorial((nTotalTrades - nbtm))
            dblChooseFactor = dblDenominator / dblExpected
            dblBinomialDist = System.Math.Pow(2, nTotalTrades)
            dblProbability = dblChooseFactor / dblBinomialDist
            ' Each further term multiplies the running factor by (nTotalTrades - l + 1) / l and
            ' adds it over the same power of two.
            For l = nbtm + 1 To nTotalTrades
                dblChooseFactor *= (nTotalTrades - (l - 1)) / l
                dblProbability = dblProbability + dblChooseFactor / dblBinomialDist
            Next l

            Dim frac As Double = nProfitTrades / nTotalTrades
            ' When losers are the majority, the result is raised to at least the win fraction.
            ' Otherwise, including a tie, the complement is taken and capped at the win fraction.
            ' For example, 7 wins of 10 can never rate above 70.
            If (nProfitTrades < nbtm) Then
                If (dblProbability < frac) Then dblProbability = frac
            Else
                dblProbability = 1D - dblProbability
                If (dblProbability > frac) Then dblProbability = frac
            End If
            dblProbability = 100D * dblProbability
            localSigRat = Math.Round(dblProbability, 2)

            ' A rating that rounds to exactly 0 is reported as 50, so 0 never comes out of this
            ' function.
            If (localSigRat = 0) Then localSigRat = 50

            SignificanceRating = localSigRat

        End Function

    End Structure


End Module
