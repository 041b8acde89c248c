Option Explicit On
Option Strict On

Imports System.Math
Imports CallaRo
Imports CallaRo.HelperFunctions
Imports CallaRo.CSDBBasics
Imports PelviLix.modUtilityMain
Imports PelviLix.HelperFunctions
Imports PelviLix.modOptionsUtils
Imports PelviLix.HsgUtil
Imports NSVotingEngine.IAlgebra
Imports NSVotingEngine.COperationExporter
Imports System.IO
Imports EvmeRen
Imports PelviLix

Partial Public Class CEquity
	Implements IDisposable, IDPCache

    Private mcolDPs As SortedList(Of String, CNSDPBase)

    ''' <summary>
    ''' Option price history by option symbol, filled only by successful, non-empty downloads.
    ''' </summary>
    Private mcolOptionsHistory As Dictionary(Of String, CHistory)

    ''' <summary>
    ''' Picks the market states active on record nRec, meaning a value above zero in the first slot.
    ''' Concurrent states are always taken. Without AlwaysTradeCMS the first active non-concurrent
    ''' state ends the whole search, so later groups add nothing. With it, each group adds at most
    ''' one non-concurrent state. Returns an empty group when nothing is active.
    ''' </summary>
    Private Function GetMarketStatesGroupForDate(ByVal oParameters As CEquityParameters, ByVal oMethod As CITSMethod, _
                                                 ByVal arrMarketStateValues(,,) As Short, ByVal marketStatesGroupedBySymbol As List(Of CMarketStatesGroup), _
                                                 ByVal nRec As Integer, ByVal dDate As Date) As CMarketStatesGroup
        Dim result As New CMarketStatesGroup
        Dim groupsTaken As New HashSet(Of String)
        Dim bExitGroups As Boolean
        For Each oMarketStatesGroup In marketStatesGroupedBySymbol
            For Each oMarketState In oMarketStatesGroup.MarketStates
                If arrMarketStateValues(nRec, oMarketState.Index, 0) <= 0 Then Continue For

                If oMarketState.Concurrent Then
                    result.MarketStates.Add(oMarketState)
                Else

                    'This market state group hasn't been previously taken: add it and exit if we need to take only on market state in the group.
                    If Not groupsTaken.Contains(oMarketStatesGroup.GroupName) Then
                        result.MarketStates.Add(oMarketState)
                        If Not oMethod.AlwaysTradeCMS Then
                            bExitGroups = True
                            Exit For
                        Else
                            ' The group is marked only in this mode; otherwise the search stops at
                            ' once and no marking is needed.
                            groupsTaken.Add(oMarketStatesGroup.GroupName)
                        End If
                    End If
                End If
            Next

            If bExitGroups Then Exit For
        Next

        Return result
    End Function

    ''' <summary>
    ''' Checked and processes protection for the whole index 
    ''' </summary>
    Private Sub GetIndexProtectionOrders(ByVal oMethod As CITSMethod, ByVal oEquityRunDetails As CEquityRunDetails, _
        ByVal oParameters As CEquityParameters, ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails), _
        ByVal bHistoricalSimulation As Boolean, ByVal oLogFile As StreamWriter, ByVal oReportFile As StreamWriter, ByVal oTradesFile As StreamWriter, _
        ByRef listOpeningOrders As List(Of CEquityOrder), ByRef listClosingOrders As List(Of CEquityOrder))


        Dim oRolloverPositions As New SortedList(Of String, CEntryDetails) 'When contract is rolledover
        Dim fProtectionLevel As Single
        Dim nNumContracts As Integer
        Dim sOptionContract As String
        Dim oProtectionOrder As CEquityOrder
        Dim bRebalance As Boolean, bRollovered As Boolean = False    'If the protection level needs to be recalculated
        Static nUniqueTradeID As Integer = 999999999
        Dim oClosingOrders() As CEquityOrder = Nothing
        Dim oProtectionTradeOrders() As CEquityOrder
        Dim fProtectionSymbolPrice As Single
        Dim oSymbolInfo As tSymbol, oResolvedSymbol As tSymbol
        Dim bClosingSymbols As Boolean
        Dim sClosingComments As String = String.Empty
        Dim sAdjustmentCode As String
        Dim sAdjustComment As String = String.Empty
        Dim oClosePosition As CEntryDetails
        Dim oProtectionPositions As Dictionary(Of String, CEntryDetails)

        Dim oHashSymbolsToSkipInClosedPositions As New HashSet(Of String)

        listOpeningOrders = New List(Of CEquityOrder)
        listClosingOrders = New List(Of CEquityOrder)

        Dim oPutProtection As CITSPutProtection
        If oMethod.MethodPutProtection.Used Then
            oPutProtection = oMethod.MethodPutProtection
        Else
            'If there is no protection objects we store equity level in protection level - It is needed for later drawdown check in OnLine trading
            oEquityRunDetails.afOptionHedge(oEquityRunDetails.nRunDetailIndex) = oEquityRunDetails.afEquity(oEquityRunDetails.nRunDetailIndex)
            Exit Sub
        End If

        'Get protection positions and cost
        oProtectionPositions = GetProtectionPositions(colEntriesBySymbol)

        'Get exposure excluding protection - we need that 
        If oPutProtection.ProtectWholeAccount Then
            ' For the whole account, protection cost is taken out of equity. For example, equity
            ' 100000 with protection worth 2000 gives 98000.
            oEquityRunDetails.dInvestedExcludingProtection = Math.Abs(oEquityRunDetails.afEquity(oEquityRunDetails.nRunDetailIndex) - GetProtectionCost(oProtectionPositions))
        Else
            oEquityRunDetails.dInvestedExcludingProtection = oEquityRunDetails.dABSInvested - GetProtectionCost(oProtectionPositions)
        End If

        ' The hedge value is set before the date check below, so it has a value even when the
        ' method leaves early. A zero dLastProtectionExposure means no protection exposure has
        ' been recorded yet, so current exposure is shown instead.
        If oMethod.DisplayHedgeLevel Then
            If oEquityRunDetails.dLastProtectionExposure = 0 Then
                oEquityRunDetails.afOptionHedge(oEquityRunDetails.nRunDetailIndex) = CSng(oEquityRunDetails.dInvestedExcludingProtection)
            Else
                oEquityRunDetails.afOptionHedge(oEquityRunDetails.nRunDetailIndex) = CSng(oEquityRunDetails.dLastProtectionExposure)
            End If
        Else
            'We are displaying dollar at risk (abs invested) in Portfolio manager - so option hedge level must be the same
            oEquityRunDetails.afOptionHedge(oEquityRunDetails.nRunDetailIndex) = oEquityRunDetails.afEquity(oEquityRunDetails.nRunDetailIndex)
        End If
        'Exit if next udpate date hasn't been determined yet or if we haven't started simulation yet
        If oEquityRunDetails.dPreviousDate < #1/1/1900# Then Exit Sub

        'Resolve symbol through SC if necessary
        If oPutProtection.SymbolType = CType(-1, enuSymbolType) Then
            'Resolve in order to get type, exchange and country
            If Not goOTProcessCallback.ResolveSymbolEx(oPutProtection.Symbol, String.Empty, String.Empty, CType(-1, enuSymbolType), oSymbolInfo, oResolvedSymbol) Then
                'Symbol not resolved - log and exit
                If oLogFile IsNot Nothing Then
                    oLogFile.WriteLine(oMethod.Name & " - index put symbol " & oPutProtection.Symbol & " symbol can't be resolved. Check the symbols database!")
                End If
                Exit Sub
            End If
            oPutProtection.Country = oResolvedSymbol.sCountry
            oPutProtection.Exchange = oResolvedSymbol.sExchange
            oPutProtection.SymbolType = oResolvedSymbol.nSymbolType
        End If

        ' While the level is violated only the resume check runs and no orders are built, so both
        ' lists stay empty. Clearing the flag lets the next call go through normal processing.
        If oEquityRunDetails.bProtectionLevelViolated Then

            If oPutProtection.ResumeTrading AndAlso ProtectionLevelBackOnTrack(oEquityRunDetails.dCurrentDate, oMethod, oParameters, oPutProtection, oEquityRunDetails.fLastProtectionSymbolPrice, fProtectionSymbolPrice, bHistoricalSimulation, oLogFile) Then
                'Reuse comments in protection report to explain that trading resumed after protection level has been violated
                If oReportFile IsNot Nothing Then oReportFile.WriteLine("{0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11}", oEquityRunDetails.dCurrentDate.ToShortDateString, _
                    fProtectionSymbolPrice, oEquityRunDetails.fLastProtectionSymbolPrice, 0, String.Empty, _
                    0, 0, _
                    Round(oEquityRunDetails.dABSInvested, 2), 0, _
                    Round(CSng(oEquityRunDetails.afEquity(oEquityRunDetails.nRunDetailIndex)), 0), "B", "Trading resumed after protection level has been violated.")

                oEquityRunDetails.bProtectionLevelViolated = False
            End If
        Else
            'This option is set to close all positions when protection level is violated 
            'in this case we don't need to check any rolls or openings as trades won't be allowed any more.
            If oPutProtection.ClosePositionsWhenViolated AndAlso ProtectionLevelViolated(oEquityRunDetails.dCurrentDate, oMethod, oParameters, oPutProtection, oEquityRunDetails.fLastProtectionLevel, bHistoricalSimulation, oLogFile) Then

                ' The underlyer price at violation is kept so ProtectionLevelBackOnTrack can
                ' compare against it before trading resumes. Because the flag is now set, the
                ' adjustment block is skipped and the closing loop closes every protection
                ' position.
                oEquityRunDetails.fLastProtectionSymbolPrice = CSng(GetSymbolPrice(oPutProtection.Symbol, oPutProtection.Country, _
                    oPutProtection.Exchange, oPutProtection.SymbolType, oParameters.nBasePeriodicity, oParameters.nBaseCompression, oEquityRunDetails.dCurrentDate, bHistoricalSimulation))
                oEquityRunDetails.bProtectionLevelViolated = True
                bClosingSymbols = True
                sClosingComments = "Protection level violated|"
                sAdjustmentCode = "V"
            End If

            ' With no exposure and no protection there is nothing to hedge. The hedge value is
            ' reset, and WritePutProtectionReportEntry writes its No exposure line for this same
            ' condition.
            If oEquityRunDetails.dInvestedExcludingProtection = 0 AndAlso oProtectionPositions.Count = 0 Then
                'There's no exposure and no protection, so we should set protection level to zero since there's no protected exposure
                If oMethod.DisplayHedgeLevel Then
                    oEquityRunDetails.afOptionHedge(oEquityRunDetails.nRunDetailIndex) = 0
                Else
                    'We are displaying dollar at risk (abs invested) in Portfolio manager - so option hedge level must be the same
                    oEquityRunDetails.afOptionHedge(oEquityRunDetails.nRunDetailIndex) = oEquityRunDetails.afEquity(oEquityRunDetails.nRunDetailIndex)
                End If

                WritePutProtectionReportEntry(oReportFile, oEquityRunDetails, oParameters, oPutProtection, oProtectionPositions, bHistoricalSimulation, String.Empty, "No exposure")

                Exit Sub
            End If


            If Not oEquityRunDetails.bProtectionLevelViolated Then
                'Adjust protection - at the moment this is based on updated time in protection object but should be based on something else
                bRebalance = NeedsToAdjustProtection(oEquityRunDetails, oMethod, oPutProtection, bHistoricalSimulation, oParameters.nBasePeriodicity, oParameters.nBaseCompression, sAdjustComment, oLogFile)

                If bRebalance Then
                    If oMethod.DisplayHedgeLevel Then
                        oEquityRunDetails.afOptionHedge(oEquityRunDetails.nRunDetailIndex) = CSng(oEquityRunDetails.dInvestedExcludingProtection)
                    Else
                        'We are displaying dollar at risk (abs invested) in Portfolio manager - so option hedge level must be the same
                        oEquityRunDetails.afOptionHedge(oEquityRunDetails.nRunDetailIndex) = oEquityRunDetails.afEquity(oEquityRunDetails.nRunDetailIndex)
                    End If

                    oEquityRunDetails.dLastCheckedProtection = oEquityRunDetails.dCurrentDate
                End If

                If oProtectionPositions.Count <> 0 Then
                    'If there's any protection positions we should check for rollover
                    bRollovered = IsOptionContractRolloverTime(oEquityRunDetails.dCurrentDate, oProtectionPositions.Values(0).oTradeOnSymbolX.sSymbol, oPutProtection.RollDays)

                    If bRollovered Then
                        bClosingSymbols = True
                    ElseIf bRebalance Then
                        bClosingSymbols = True
                    End If
                Else
                    'No protection position at all - this is either first time we buy protection or protection has been closed by user
                    bRebalance = True
                    oEquityRunDetails.dLastCheckedProtection = oEquityRunDetails.dCurrentDate
                    oEquityRunDetails.dLastProtectionExposure = oEquityRunDetails.dInvestedExcludingProtection
                    'New market price

                    oEquityRunDetails.fLastProtectionSymbolPrice = CSng(GetSymbolPrice(oPutProtection.Symbol, oPutProtection.Country, _
                        oPutProtection.Exchange, oPutProtection.SymbolType, oParameters.nBasePeriodicity, oParameters.nBaseCompression, oEquityRunDetails.dCurrentDate, bHistoricalSimulation))
                    sAdjustComment = "Started protection."
                End If

                ' With nothing to adjust or roll, current positions are reported and both order
                ' lists stay empty.
                If Not bRebalance AndAlso Not bRollovered AndAlso Not bClosingSymbols Then
                    WritePutProtectionReportEntry(oReportFile, oEquityRunDetails, oParameters, oPutProtection, oProtectionPositions, bHistoricalSimulation, String.Empty, String.Empty)
                    Exit Sub
                End If

                'Buy new protection only if it's moth third saturday or we need to adjust protection
                If bRollovered OrElse bRebalance Then
                    Dim dProtectionExpirationDate As Date
                    Dim dTestProtectionLevel As Single

                    ' All contracts opened now share this expiry.
                    dProtectionExpirationDate = GetProtectionExpirationDate(oEquityRunDetails.dCurrentDate, oPutProtection.RollDays)

                    ' Starts at the extreme so the first used contract sets it. After that the
                    ' lowest strike is kept for a normal index and the highest for an inverse one,
                    ' and the result is stored as fLastProtectionLevel.
                    If oPutProtection.InverseSymbol Then
                        fProtectionLevel = Single.MinValue
                    Else
                        fProtectionLevel = Single.MaxValue
                    End If

                    For Each oPutProtectionOption As CITSProtectionOptionContract In oPutProtection.OptionContracts
                        If oPutProtectionOption.Use Then
                            'Protection level for puts always looks down so they should be sold at a strike price belloew the current price (negative %)
                            If bRollovered AndAlso Not oPutProtection.RecalcLevelAlways Then
                                'Use the same protection level (strike price) as the one before
                                fProtectionSymbolPrice = CSng(GetSymbolPrice(oPutProtection.Symbol, oPutProtection.Country, oPutProtection.Exchange, oPutProtection.SymbolType, oParameters.nBasePeriodicity, oParameters.nBaseCompression, oEquityRunDetails.dCurrentDate, bHistoricalSimulation))
                                ' On a roll without RecalcLevelAlways the strike comes from
                                ' fLastProtectionSymbolPrice, the price stored when protection
                                ' started or the level was violated, not from today's price.
                                ' Today's price is still fetched and used as the order's underlyer
                                ' price.
                                dTestProtectionLevel = CSng(GetIndexProtectionLevel(oPutProtectionOption.ProtectionPerc, (oPutProtectionOption.ProtectionAboveBellow > 0), oEquityRunDetails.fLastProtectionSymbolPrice))
                            Else
                                'Recalculate Strike Level
                                dTestProtectionLevel = CSng(GetIndexProtectionLevel(oEquityRunDetails.dCurrentDate, oMethod, oParameters, oPutProtection, oPutProtectionOption.ProtectionPerc, (oPutProtectionOption.ProtectionAboveBellow > 0), bHistoricalSimulation, fProtectionSymbolPrice, oLogFile))
                            End If

                            ' A zero strike aborts the whole run instead of building an order at a
                            ' strike of zero.
                            If dTestProtectionLevel = 0 Then
                                Throw New ApplicationException("Can't get a valid strike price for index protection.")
                            End If

                            If oPutProtection.InverseSymbol Then
                                If dTestProtectionLevel > fProtectionLevel Then
                                    fProtectionLevel = dTestProtectionLevel
                                End If
                            Else
                                If dTestProtectionLevel < fProtectionLevel Then
                                    fProtectionLevel = dTestProtectionLevel
                                End If
                            End If


                            ' The contract symbol and size use this contract's own strike, not the
                            ' combined level in fProtectionLevel.
                            sOptionContract = BuildOptionSymbolOSI(oPutProtectionOption.Call, oPutProtection.Symbol, dProtectionExpirationDate, CSng(dTestProtectionLevel))
                            ' Size is based on the stored protection exposure, not on
                            ' dInvestedExcludingProtection.
                            nNumContracts = GetIndexPutNumContracts(oEquityRunDetails.dLastProtectionExposure, CSng(dTestProtectionLevel))

                            If nNumContracts = 0 Then
                                'Probably not enough cash for once contract
                                WritePutProtectionReportComment(oReportFile, oEquityRunDetails, sOptionContract, "A", "Quantity less than 1 contract (100 shares)")
                                Continue For
                            End If

                            ' A negative Action sells the contract. The negative count carries
                            ' into fQuantity and makes bLong False below.
                            If oPutProtectionOption.Action < 0 Then nNumContracts *= -1

                            oProtectionOrder = New CEquityOrder
                            oProtectionOrder.dDate = oEquityRunDetails.dCurrentDate
                            oProtectionOrder.dPrevDate = oEquityRunDetails.dPreviousDate
                            oProtectionOrder.dPriceDate = oEquityRunDetails.dPreviousDate
                            oProtectionOrder.nOrderType = IOrder.enuOrderType.TT_Protection
                            oProtectionOrder.bUsedForProtection = True
                            oProtectionOrder.sSymbol = oPutProtection.Symbol
                            oProtectionOrder.sBaseSymbol = oProtectionOrder.sSymbol
                            oProtectionOrder.sExchange = oPutProtection.Exchange
                            oProtectionOrder.sCountry = oPutProtection.Country
                            oProtectionOrder.nSymbolType = oPutProtection.SymbolType
                            oProtectionOrder.nBaseSymbolType = oProtectionOrder.nSymbolType
                            oProtectionOrder.fUnderlyerPrice = fProtectionSymbolPrice
                            oProtectionOrder.sStrategy = "Option Hedging"
                            oProtectionOrder.dPriceFactor = 1.0#

                            oProtectionOrder.oTradeOnSymbolX = New CSymbolX
                            oProtectionOrder.oTradeOnSymbolX.sSymbol = sOptionContract
                            oProtectionOrder.oTradeOnSymbolX.nSymbolType = enuSymbolType.Option
                            oProtectionOrder.oTradeOnSymbolX.sExchange = oProtectionOrder.sExchange
                            oProtectionOrder.oTradeOnSymbolX.sCountry = oProtectionOrder.sCountry
                            oProtectionOrder.oTradeOnSymbolX.sUnderlyer = oPutProtection.Symbol
                            oProtectionOrder.oTradeOnSymbolX.dblPriceFactor = 1.0#
                            oProtectionOrder.oTradeOnSymbolX.fExchangeRate = 1!

                            ' This is the absolute target count, while fQuantity is the change
                            ' needed to reach it.
                            oProtectionOrder.fQuantityForProtection = Abs(nNumContracts)

                            'make sure that if protection level decreases (requires selling of contract) we actually do that and increase quantity if level moves up
                            If oProtectionPositions.TryGetValue(sOptionContract, oClosePosition) Then
                                If oClosePosition.Shares = nNumContracts Then
                                    'There's no need to close and to reopen, as share number is the same as needed. We don't need to add anything in protection action
                                    oHashSymbolsToSkipInClosedPositions.Add(sOptionContract)
                                    Continue For
                                Else
                                    ' The order carries only the change from the held quantity.
                                    ' Holding 5 and needing 8 orders 3; needing 3 orders -2.
                                    oProtectionOrder.fQuantity = nNumContracts - CSng(oClosePosition.Shares)
                                End If
                            Else
                                oProtectionOrder.fQuantity = nNumContracts
                                oProtectionOrder.bNewPosition = True
                            End If

                            ' IDs come from a Static counter starting at 999999999. It keeps
                            ' increasing across calls on this instance, so each order gets its own
                            ' ID.
                            oProtectionOrder.nTradeID = nUniqueTradeID
                            nUniqueTradeID += 1

                            ' Dictionary.Add throws on an existing key. So when this trade ID
                            ' already has orders, the array grows by one and the old entry is
                            ' removed before the Add below.
                            If Not oEquityRunDetails.colProtectionTradesByTradeId.TryGetValue(oProtectionOrder.nTradeID, oProtectionTradeOrders) Then
                                oProtectionTradeOrders = New CEquityOrder() {oProtectionOrder}
                            Else
                                ReDim Preserve oProtectionTradeOrders(oProtectionTradeOrders.Length)
                                oProtectionTradeOrders(oProtectionTradeOrders.Length - 1) = oProtectionOrder
                                oEquityRunDetails.colProtectionTradesByTradeId.Remove(oProtectionOrder.nTradeID)
                            End If

                            'Store information about this protection trade in the equity object - protection positions are not entered in the entry dictionary for entries
                            oEquityRunDetails.colProtectionTradesByTradeId.Add(oProtectionOrder.nTradeID, oProtectionTradeOrders)

                            oProtectionOrder.bLong = oProtectionOrder.fQuantity > 0
                            listOpeningOrders.Add(oProtectionOrder)
                            ' Only contracts that reach this point are kept out of the closing
                            ' loop below.
                            oHashSymbolsToSkipInClosedPositions.Add(sOptionContract)
                        End If

                    Next

                    'Store the protection level for index and the price of the underlyer for next portSim iteration
                    oEquityRunDetails.fLastProtectionLevel = fProtectionLevel
                End If
            End If

            'Close old contract and buy new one if roll days have passed
            For Each oCashByContract As CEntryDetails In oProtectionPositions.Values
                'Add all positions that won't be closed here, so we can add remaining
                'positions that won't be rolled as they don't need adjusting
                If oHashSymbolsToSkipInClosedPositions.Contains(oCashByContract.oTradeOnSymbolX.sSymbol) Then Continue For

                oRolloverPositions.Add(oCashByContract.oTradeOnSymbolX.sSymbol, oCashByContract)
            Next

            ' Recomputed here, so it only reflects whether any position is being closed, whatever
            ' was set above.
            bClosingSymbols = oRolloverPositions.Count > 0

            'Close positions that are being adjusted or rolled
            If oRolloverPositions.Count > 0 Then
                GetClosingOrdersForMarketState(oEquityRunDetails.dCurrentDate, oEquityRunDetails.dPreviousDate, oEquityRunDetails.dNextDate, String.Empty, oRolloverPositions, mcolDPs, oLogFile, False, False, oClosingOrders)

                For Each oClosingOrder As CEquityOrder In oClosingOrders
                    oClosingOrder.nLegID = 0
                    oClosingOrder.bUsedForProtection = True
                    listClosingOrders.Add(oClosingOrder)
                Next
            End If

            'Update the cost of contracts to be rolled over or bought
            Dim nOrderCount As Integer = listOpeningOrders.Count
            UpdatePutProtectionOrderPrices(listOpeningOrders, listClosingOrders, oProtectionPositions, oEquityRunDetails, oPutProtection, bHistoricalSimulation, oLogFile, oReportFile)

            If nOrderCount <> 0 AndAlso listOpeningOrders.Count = 0 Then
                'All new opening contracts have been removed because no price has been found, so there's nothing changed, so set all flags accordingly 
                'and remove closing contracts !!!
                bRebalance = False
                listClosingOrders.Clear()
                bClosingSymbols = False
                sAdjustmentCode = "E"
                sClosingComments = "Couldn't get option contract prices in order to adjust protection|"
            End If

            ' The code written to the report is the last one set: R overrides A, which overrides E
            ' or V. Rebalancing replaces any earlier comment text, while rollover and closing text
            ' are appended.
            If bRebalance Then
                sClosingComments = "Protection Adjusted due to: " & sAdjustComment
                sAdjustmentCode = "A"
            End If

            If bRollovered Then
                sClosingComments &= "Contract Rollover|"
                sAdjustmentCode = "R"
            End If

            If bClosingSymbols Then sClosingComments &= "Previous Protection Position Closed"

            'Write entry in report file
            WritePutProtectionReportEntry(oReportFile, oEquityRunDetails, oParameters, oPutProtection, oProtectionPositions, bHistoricalSimulation, sAdjustmentCode, sClosingComments)

            'Write entry in trades file, if required
            If listClosingOrders.Count > 0 Then WritePutProtectionTradeEntry(oTradesFile, oEquityRunDetails, oProtectionPositions, listClosingOrders, bHistoricalSimulation)

        End If

    End Sub

    ''' <summary>
    ''' Keyed by the traded option symbol, so Dictionary.Add throws if two protection positions
    ''' share one symbol.
    ''' </summary>
    Private Function GetProtectionPositions(ByVal colAllPositions As SortedList(Of String, CEntryDetails)) As Dictionary(Of String, CEntryDetails)
        Dim result As New Dictionary(Of String, CEntryDetails)

        Using itrProtections As IEnumerator(Of CEntryDetails) = colAllPositions.Values.GetEnumerator
            While itrProtections.MoveNext
                With itrProtections.Current
                    If .UsedForProtection Then result.Add(.oTradeOnSymbolX.sSymbol, itrProtections.Current)
                End With
            End While
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Sum of shares times last price, 0 when there are no positions. For example, 10 contracts at
    ''' 3.2 give 32.
    ''' </summary>
    Private Function GetProtectionCost(ByVal colProtectionPositions As Dictionary(Of String, CEntryDetails)) As Double
        Dim dProtectionCost As Double = 0
        With colProtectionPositions
            For Each oEntry As CEntryDetails In .Values
                dProtectionCost += oEntry.Shares * oEntry.LastPrice
            Next
        End With
        Return dProtectionCost
    End Function

    ''' <summary>
    ''' Uses the same twelve columns as WritePutProtectionReportEntry, with zeros where no position
    ''' data applies. Nothing is written when oReportFile is Nothing.
    ''' </summary>
    Private Sub WritePutProtectionReportComment(ByVal oReportFile As StreamWriter, ByVal oEquityRunDetails As CEquityRunDetails, _
                                                ByVal sOptionContract As String, ByVal sAdjustmentCode As String, ByVal sComments As String)

        If oReportFile Is Nothing Then Exit Sub
        oReportFile.WriteLine("{0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11}", oEquityRunDetails.dCurrentDate.ToShortDateString, _
                                          0, 0, 0, _
                                          OptionContractDescriptionShort(sOptionContract), _
                                          0, 0, _
                                          Round(oEquityRunDetails.dABSInvested, 2), 0, _
                                          Round(CSng(oEquityRunDetails.afEquity(oEquityRunDetails.nRunDetailIndex)), 0), sAdjustmentCode, sComments)
    End Sub

    ''' <summary>
    ''' Writes one line per protection position, so with exposure but no positions nothing is
    ''' written. Nothing is written when oReportFile is Nothing.
    ''' </summary>
    Private Sub WritePutProtectionReportEntry(ByVal oReportFile As StreamWriter, ByVal oEquityRunDetails As CEquityRunDetails, _
                                              ByVal oParameters As CEquityParameters, ByVal oPutProtectionSettings As CITSPutProtection, _
                                              ByVal colProtectionEntries As Dictionary(Of String, CEntryDetails), _
                                              ByVal bHistoricalSimulation As Boolean, ByVal sAdjustmentCode As String, ByVal sComments As String)
        Dim dProtectionCost As Double

        If oReportFile Is Nothing Then Exit Sub

        If oEquityRunDetails.dInvestedExcludingProtection = 0 AndAlso colProtectionEntries.Count = 0 Then
            'There's no exposure and no protection, so we should set protection level to zero since there's no protected exposure
            oReportFile.WriteLine("{0},0,0,0,N/A,0,0,0,0,0,,No exposure", oEquityRunDetails.dCurrentDate.ToShortDateString)
            Exit Sub
        End If

        With colProtectionEntries
            For Each oEntry As CEntryDetails In .Values
                ' This column is the absolute invested amount minus this position's value, floored
                ' at 0. For example, 50000 invested and 10 contracts at 3.2 give 49968.
                dProtectionCost = oEquityRunDetails.dABSInvested - If(oEntry Is Nothing, 0, oEntry.LastPrice * oEntry.Shares)
                If dProtectionCost < 0 Then dProtectionCost = 0
                Dim oProtectionSymbolDP As CNSDPBase = GetDP(oPutProtectionSettings.Symbol, oPutProtectionSettings.Country, oPutProtectionSettings.Exchange, oPutProtectionSettings.SymbolType, _
                                                            oPutProtectionSettings.Symbol, oPutProtectionSettings.SymbolType, Nothing, oParameters.nBasePeriodicity, oParameters.nBaseCompression)

                If oProtectionSymbolDP Is Nothing OrElse oProtectionSymbolDP.NumRec = 0 Then Continue For

                Dim nRec As Integer = oProtectionSymbolDP.FindRecordByDate(oEquityRunDetails.dCurrentDate)
                ' Historical simulation reports the underlyer close of the bar before the current
                ' date.
                If bHistoricalSimulation Then nRec -= 1
                ' A position is left out of the report when the bar index falls outside the data.
                If nRec < 0 OrElse nRec >= oProtectionSymbolDP.NumRec Then Continue For

                ' The columns are date, underlyer close, protection level, shares, contract, last
                ' price, position value, absolute invested, the value above, equity, adjustment
                ' code and comments. The other twelve-column report lines in this class follow the
                ' same order.
                oReportFile.WriteLine(oEquityRunDetails.dCurrentDate.ToShortDateString & "," & _
                    CStr(oProtectionSymbolDP.Close(nRec)) & "," & CStr(oEquityRunDetails.fLastProtectionLevel) & "," & CStr(oEntry.Shares) & "," & _
                    OptionContractDescriptionShort(oEntry.oTradeOnSymbolX.sSymbol) & "," & CStr(oEntry.LastPrice) & _
                    "," & CStr(Round(oEntry.LastPrice * oEntry.Shares, 2)) & "," & _
                    Round(oEquityRunDetails.dABSInvested, 2).ToString & "," & Round(dProtectionCost, 2).ToString & "," & _
                        Round(CSng(oEquityRunDetails.afEquity(oEquityRunDetails.nRunDetailIndex)), 0).ToString & "," & sAdjustmentCode & "," & sComments)

            Next
        End With
    End Sub

    ''' <summary>
    ''' Records only closing orders whose contract is an open protection position. P&amp;L is (close
    ''' price - entry price) * shares; 10 contracts bought at 4.0 and closed at 2.5 give -15.
    ''' </summary>
    Private Sub WritePutProtectionTradeEntry(ByVal oTradesFile As StreamWriter, ByVal oEquityRunDetails As CEquityRunDetails, _
                                             ByVal colProtectionEntries As Dictionary(Of String, CEntryDetails), _
                                             ByVal listClosingOrders As List(Of CEquityOrder), _
                                             ByVal bHistoricalSimulation As Boolean)
        If oTradesFile Is Nothing Then Exit Sub
        If colProtectionEntries.Count = 0 Then Exit Sub
        Dim oEntry As CEntryDetails
        For Each oClosingOrder As CEquityOrder In listClosingOrders
            If Not colProtectionEntries.TryGetValue(oClosingOrder.oTradeOnSymbolX.sSymbol, oEntry) Then Continue For

            oTradesFile.WriteLine("{0},{1},{2},{3},{4},{5},{6}", OptionContractDescriptionShort(oEntry.oTradeOnSymbolX.sSymbol), oEntry.Shares, oEntry.DisplayDate.ToShortDateString, _
                                 oEntry.TransPrice, oClosingOrder.dDate.ToShortDateString, oClosingOrder.fCurrentPrice, _
                                 Round((oClosingOrder.fCurrentPrice - oEntry.TransPrice) * oEntry.Shares, 2))
        Next
    End Sub

    ''' <summary>
    ''' Prices closing and opening protection orders together. Opening orders left without a price
    ''' are removed from listOpeningOrders; closing orders without one fall back to the entry price.
    ''' oLogFile and oReportFile are written only where the run has them (the optimization runs have
    ''' neither).
    ''' </summary>
    Private Sub UpdatePutProtectionOrderPrices(ByVal listOpeningOrders As List(Of CEquityOrder), _
                                            ByVal listClosingOrders As List(Of CEquityOrder), _
                                            ByVal colProtectionPosList As Dictionary(Of String, CEntryDetails), _
                                            ByVal oEquityRunDetails As CEquityRunDetails, _
                                            ByVal oPutProtectionSettings As CITSPutProtection, _
                                            ByVal bHistoricalSimulation As Boolean, ByVal oLogFile As StreamWriter, ByVal oReportFile As StreamWriter)

        If listOpeningOrders.Count = 0 AndAlso listClosingOrders.Count = 0 Then Exit Sub

        Dim oProtectionPosition As CEntryDetails
        Dim sMessage As String
        Dim listAllOrders As New List(Of CEquityOrder)(listOpeningOrders.Count + listClosingOrders.Count)

        For Each oEquityOrder As CEquityOrder In listClosingOrders
            listAllOrders.Add(oEquityOrder)
        Next

        For Each oEquityOrder As CEquityOrder In listOpeningOrders
            'Add all options to download history for.
            DownloadOptionsHistory(oEquityOrder.oTradeOnSymbolX.sSymbol, oEquityOrder.oTradeOnSymbolX.sCountry, oEquityOrder.oTradeOnSymbolX.sExchange, oEquityOrder.oTradeOnSymbolX.nSymbolType)
            listAllOrders.Add(oEquityOrder)
        Next

        UpdateOptionPrices(New List(Of CEquityOrder())(New CEquityOrder()() {listAllOrders.ToArray()}), False, False, oLogFile)

        ' Iterates over a copy because orders are removed from listOpeningOrders inside the loop.
        ' Removing during a For Each over the list itself throws.
        For Each oOpenOrder As CEquityOrder In listOpeningOrders.ToArray
            'No price could be calculated - set a flag so later trade price is calculated.
            If oOpenOrder.fCurrentPrice = 0 Then
                oOpenOrder.bPriceNotFound = True
            End If

            If Not oOpenOrder.bPriceNotFound Then Continue For

            sMessage = String.Format("Couldn't get a price for opening order for {0} on {1} - position not entered or adjusted !!!",
                                     OptionContractDescriptionShort(oOpenOrder.oTradeOnSymbolX.sSymbol), oOpenOrder.dDate.ToShortDateString)
            If oReportFile IsNot Nothing Then oReportFile.WriteLine("{0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11}", oEquityRunDetails.dCurrentDate.ToShortDateString, _
                                 0, oEquityRunDetails.fLastProtectionLevel, 0, _
                                 OptionContractDescriptionShort(oOpenOrder.oTradeOnSymbolX.sSymbol), 0, 0, _
                                 Round(oEquityRunDetails.dABSInvested, 2), 0, _
                                    Round(CSng(oEquityRunDetails.afEquity(oEquityRunDetails.nRunDetailIndex)), 0), "E", sMessage)

            If oLogFile IsNot Nothing Then oLogFile.WriteLine(sMessage)

            listOpeningOrders.Remove(oOpenOrder)
        Next

        For Each oCloseOrder As CEquityOrder In listClosingOrders
            'No price could be calculated - set a flag so later trade price is calculated.
            If oCloseOrder.fCurrentPrice = 0 Then
                oCloseOrder.bPriceNotFound = True
            End If

            If Not oCloseOrder.bPriceNotFound Then Continue For
            'Couldn't get Current price for the closing contract, but there is an entry for that symbol, so use entry price
            oCloseOrder.bPriceNotFound = True
            'Use last price as close price
            If colProtectionPosList.TryGetValue(oCloseOrder.oTradeOnSymbolX.sSymbol, oProtectionPosition) Then
                ' With the entry price as both current and previous price, the trade record shows
                ' zero P&L for this close.
                oCloseOrder.fCurrentPrice = oProtectionPosition.TransPrice
                oCloseOrder.fPreviousPrice = oProtectionPosition.TransPrice

                sMessage = String.Format("Couldn't get a price for closing order for {0} on {1} -  price of entry ({2}) was being used instead !!!", _
                    OptionContractDescriptionShort(oCloseOrder.oTradeOnSymbolX.sSymbol), oCloseOrder.dDate.ToShortDateString, oProtectionPosition.TransPrice)
            Else
                sMessage = String.Format("Couldn't get a price for closing order for {0} on {1} and no open position has been found - closing order has been removed !!!", _
                OptionContractDescriptionShort(oCloseOrder.oTradeOnSymbolX.sSymbol), oCloseOrder.dDate.ToShortDateString)
            End If

            If oLogFile IsNot Nothing Then oLogFile.WriteLine(sMessage)
            If oReportFile IsNot Nothing Then oReportFile.WriteLine("{0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11}", oEquityRunDetails.dCurrentDate.ToShortDateString, _
                                              0, oEquityRunDetails.fLastProtectionLevel, 0, _
                                              OptionContractDescriptionShort(oCloseOrder.oTradeOnSymbolX.sSymbol), 0, 0, _
                                              Round(oEquityRunDetails.dABSInvested, 2), 0, _
                                              Round(CSng(oEquityRunDetails.afEquity(oEquityRunDetails.nRunDetailIndex)), 0), "E", sMessage)
        Next
    End Sub

    ''' <summary>
    ''' Takes the next date of the default monthly trade period and moves it to the third Saturday
    ''' of that month.
    ''' </summary>
    Private Function GetProtectionExpirationDate(ByVal dCurrentDate As Date, ByVal nRolloverDays As Integer) As Date
        Dim oTP As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(enuPeriodicity.Monthly, 1)
        Dim dOptionsExpirationDate As Date = oTP.NextTradeDate(dCurrentDate)
        Return MakeMonthThirdSaturday(dOptionsExpirationDate)
    End Function

    Private Sub DownloadOptionsHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        If goGlobals.OptionsSimData = enuOptionsSimData.kEODData Then
            'Historical options prices come from CV file - EOD data
            'No need for download because historical data comes from the file
            Exit Sub
        End If

        If Not goSecurity.AuthorizedOptionsModule5 Then Exit Sub

        Dim nNumRec As Short, yearHistDates() As Date, yearHistOpen() As Single
        Dim yearHistHigh() As Single, yearHistLow() As Single, yearHistClose() As Single, yearHistVolume() As Single

        If Not goGlobals.EntitledForOptionsHistory Then
            modOTError.Log("PortSim: Can't download history for {0}: not entitled for options historical data.", sSymbol)
            Exit Sub
        End If

        'Already downloaded ?
        Dim oExistingHistory As CHistory
        ' Cached by option symbol only; country and exchange are not part of the key.
        If mcolOptionsHistory.TryGetValue(sSymbol, oExistingHistory) Then
            Exit Sub
        End If

        Dim sOptionsDescr As String = OptionContractDescriptionShort(sSymbol)

        goProcess.ProcessMajor = String.Format("Downloading history for option {0}...", sOptionsDescr)

        ' The wide date range requests all available history in one call.
        If Not goOmniDataDownload.DownloaHistory(sSymbol, sCountry, sExchange, nSymbolType, _
                #1/1/1970#, #1/1/2100#, _
                nNumRec, yearHistDates, yearHistOpen, yearHistHigh, yearHistLow, yearHistClose, yearHistVolume, Nothing) Then
            ' Failed or empty downloads aren't cached, so a later call for the same symbol tries
            ' again.
            modOTError.Log("PortSim: Download history for {0} failed.", sOptionsDescr)
            Exit Sub
        End If

        If nNumRec = 0 Then
            modOTError.Log("PortSim: No history found on the server for {0}.", sOptionsDescr)
            Exit Sub
        End If

        'Store downloaded history
        If Not mcolOptionsHistory.TryGetValue(sSymbol, oExistingHistory) Then
            oExistingHistory = New CHistory(sSymbol)
            mcolOptionsHistory.Add(sSymbol, oExistingHistory)
        End If

        With oExistingHistory
            .NumRec = nNumRec
            .ArrDate = yearHistDates
            .ArrOpen = yearHistOpen
            .ArrHigh = yearHistHigh
            .ArrLow = yearHistLow
            .ArrClose = yearHistClose
            .ArrVolume = yearHistVolume
        End With

        goProcess.ProcessMajor = String.Format("Downloading history for option {0} completed.", sOptionsDescr)

    End Sub

End Class
