Imports System.IO
Imports System.Linq
Imports System.Text
Imports dao
Imports CallaRo
Imports NSVotingEngine.modMain
Imports NSVotingEngine.VotingTypesClassification
Imports NSVotingEngineResource.ResourceManager
Imports CALMEVIA.CVBA
Imports PelviLix.modDBUtils
Imports PelviLix.modUtilityMain
Imports PelviLix.modMsgBoxUtils
Imports PelviLix.modErrorNotification
Imports PelviLix.modVBUtils
Imports PelviLix.modAppUtils

Partial Public Class CEquity
   Implements System.IDisposable, IDPCache

#Region "Declarations"
   Private Const SIMULATION_AUTO_RESULTS_TABLE_RIGHT_EDGE As String = "Simulation_AutomaticResults_RightEdge_V3"

   Private moDBResults As dao.Database
   Private mdMinDate As Date
   Private mdMinDateLoadOrders As Date
   Private mdMaxDate As Date
   Private mdMaxDateLoadOrders As Date
   'These are ATM versions used to run the realtime versions and are newly created
   Private moDPManager As CallaRo.IOTDPMgr
   Private moSignalWatch As CallaRo.IOTSignalWatch

#End Region

#Region "ATM"

   ''' <summary>
   ''' Compares the simulated book at dMarketDate with colPositionsBefore and fills the order
   ''' lists. The only value returned is True; problems show up as lines in sLogInfo.
   ''' </summary>
   Public Function RunMethodRightEdgeEx(ByVal oMethod As CITSMethod, ByVal oDPManager As IOTDPMgr, ByVal oSignalWatch As IOTSignalWatch, ByVal dMarketDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                        ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, ByVal bIntradayRun As Boolean,
                                        ByVal bNewSignals As Boolean, ByVal bPendingSignals As Boolean,
                                        ByVal dCurrentEquity As Decimal, ByVal dCurrentCash As Decimal, ByVal dCurrentInvested As Decimal,
                                        ByVal bUseDollarEquity As Boolean, ByVal fPercEquityToUse As Single, ByVal fDollarEquityToUse As Single,
                                        ByVal colPositionsBefore As Dictionary(Of String, CGenericPositionInfo),
                                        ByRef listClosingOrders As List(Of CGenericOrderInfo), ByRef listOpeningOrders As List(Of CGenericOrderInfo),
                                        ByRef dEndingEquity As Decimal, ByRef dEndingCash As Decimal, ByRef dEndingInvested As Decimal, ByRef fLeverage As Single,
                                        ByRef sLogInfo As StringBuilder) As Boolean
      Dim colDPs As New SortedList(Of String, CallaRo.CNSDPBase) 'needs Key 2
      Dim adSimDates() As Date = {Date.MinValue, dMarketDate}  'date we need to load signals (up to date we want to analyze)
      Dim aoEquityOrders() As CallaRo.CEquityOrder
      Dim colOrdersByDate As New SortedList(Of Integer, CallaRo.CEquityOrder())
      Dim oHistoricalMarketState As CEquity.CMarketStatesGroup
      Dim oMarketState As CEquity.CMarketStatesGroup
      Dim oStat As New CallaRo.CEquityStatistics
      Dim oRunDetails As New CallaRo.CEquityRunDetails
      Dim sLogFile As String
      Dim oParameters As New CallaRo.CEquityParameters
      Dim nNumRecordsInDailyArrays As Integer = 0
      Dim colScores As New SortedList(Of Integer, Double)
      Dim colClosedPositionsByDate As New SortedList(Of Date, SortedList(Of String, CEntryDetails))
      Dim colOpenPositions As New SortedList(Of String, CEntryDetails)      'open positions
      Dim colClosedPositions As New SortedList(Of String, CEntryDetails)      'Closed positions
      Dim dOptimalF As Double
      Dim aoTrades() As CTradeInfo = Nothing
      Dim soOrders As SortedSet(Of CEquityOrder)
      Dim colStrategies As New List(Of String)
      Dim dLastPositionsDate As Date
      Dim bLoadDatesOK As Boolean = True
      Dim sbLogEpisode As New StringBuilder()

      ''************************
      '' Sets Current Investable Equity
      ''*************************
      dEndingEquity = dCurrentEquity
      dEndingCash = dCurrentCash
      dEndingInvested = dCurrentInvested

      sLogInfo = New StringBuilder()
      mcolDPs.Clear()
      moDPManager = oDPManager
      moSignalWatch = oSignalWatch


      ' The order lists are new instances, so lists the caller passed in are neither appended
      ' to nor cleared.
      listClosingOrders = New List(Of CGenericOrderInfo)()
      listOpeningOrders = New List(Of CGenericOrderInfo)()

      'We need at least two dates - One day for exit and one day to run signals of current day (may not need that)
      'We take one day for clues because there are strategies that use clues for exits
      adSimDates(0) = goTradePeriodMgr.DefaultTP(nPeriodicity, nCompression).DateBarsAfter(adSimDates(1), -1)


      For Each oState As CITSMarketState In oMethod.MarketStates
         With oState
            ' Working parameter values are overwritten with the fixed values before
            ' SetCurrentParameters, so every run starts from the fixed set.
            .ParameterFixedValue.CopyTo(.ParameterValue, 0)
            'Set proper values for parameters (This is a method level - Current Market State discovery will be done later uses these indicator parameters)
            .SetCurrentParameters()
            .AllocationMethod.PositionReset()
         End With
      Next


      'oParameters contains Year by Year Output data
      Using oIni As New PelviLix.CIni(goGlobals.gdbProfile.Name, "INI")
         ' Parameters are reloaded from the profile INI on each call. The instance created at
         ' declaration is discarded.
         oParameters = LoadEquityParameters(oIni, "EquityParameters", Nothing)
      End Using
      'This sort function sorts by date but when dates are the same it sorts by priority

      soOrders = New SortedSet(Of CEquityOrder)(New CEquityComparerEx(oParameters.bReuseIntradayMoney))

      colStrategies.Add(oParameters.sStrategy)

      ' The instance fields are reset to the full range before SetTestBoundaries, so boundaries
      ' from an earlier call on this object do not carry over.
      mdMinDate = Date.MinValue
      mdMinDateLoadOrders = Date.MinValue
      mdMaxDate = Date.MaxValue
      mdMaxDateLoadOrders = Date.MaxValue

      ' The symbol list is empty when no signal watch is supplied.
      oParameters.sList = If(oSignalWatch Is Nothing, String.Empty, oSignalWatch.FLList)
      oParameters.nPeriodicity = nPeriodicity
      oParameters.nBasePeriodicity = nBasePeriodicity
      oParameters.nCompression = nCompression
      oParameters.nBaseCompression = nBaseCompression
      oParameters.bIntradayRun = bIntradayRun

      'Adjust testing equity according to the BP parameters
      If bUseDollarEquity Then
         'dDollarEquity is a Single value, so i need override Context menu option parameter "Dynamic Equity" in order to apply to simulallocion and sizing
         oParameters.dblStartingBalance = Math.Min(fDollarEquityToUse, Convert.ToSingle(dEndingEquity))
         oParameters.fLeverage = 1
      Else
         ' Percent sizing: below 1 it scales equity without leverage, for example 100000 * 0.5
         ' = 50000 at leverage 1. At 1 or more the full equity is used and the percent becomes
         ' leverage, for example 2 gives 100000 at leverage 2.
         If fPercEquityToUse < 1 Then
            oParameters.dblStartingBalance = Convert.ToSingle(dEndingEquity) * fPercEquityToUse
            oParameters.fLeverage = 1
         Else
            oParameters.dblStartingBalance = Convert.ToDouble(dEndingEquity)
            'what happens if percent is used...
            oParameters.fLeverage = fPercEquityToUse
         End If
      End If
      'this is the same for all players
      oParameters.nTestPeriod = enuSimulationPeriod.enuDateRange
      oParameters.dblMaxAmount = oParameters.dblStartingBalance

      ' The leverage reported back is the parameter leverage only in constant-leverage mode.
      ' Any other mode reports 1.
      fLeverage = If(oParameters.nLeverageMode = CallaRo.enuLeverageMode.enuConstantLeverage, oParameters.fLeverage, 1)

      SetTestBoundaries(oSignalWatch, Nothing, Nothing, oParameters)


      sLogFile = UserAppPath & "\" & CITSManager.Instance.ProductName & "\Log\" & goProfile.Name & "_" & oMethod.Name & ".log"

      ' Log files are keyed by profile and method and opened with append False, so each run
      ' overwrites the previous one.
      Using oLogFile As New StreamWriter(sLogFile, False)

         ' sLogFile is reused for the second name only after the first file is already open.
         sLogFile = UserAppPath & "\" & CITSManager.Instance.ProductName & "\Log\" & goProfile.Name & "_" & oMethod.Name & "_PutProtection.csv"

         Using oPutLogFile As New StreamWriter(sLogFile, False)

            'set last date of database and bp and bp calc date AFTER conversion so that on update we can update only missing info
            'columns are in sync with data records
            oRunDetails.dOptimalF = dOptimalF
            ' The margin is the reciprocal of leverage: leverage 2 gives 0.5, and leverage 1
            ' gives 1.
            oRunDetails.dMargin = 100 / oParameters.fLeverage / 100
            ' A non-positive margin falls back to 1.
            If oRunDetails.dMargin <= 0 Then oRunDetails.dMargin = 1
            oRunDetails.oAllocationMethodForProtection = New CSimulationFixedTradeSize()

            oRunDetails.dCurrentEquity = oParameters.dblStartingBalance
            oRunDetails.dCurrentCash = dCurrentCash
            oRunDetails.dCurrentInvested = dCurrentInvested

            oRunDetails.dCurrentBP = 0.0#
            oRunDetails.bConstraintsMet = True
            ' Each per-date array gets one slot per simulation date: two dates give indexes 0
            ' to 1.
            ReDim oRunDetails.afEquity(0 To UBound(adSimDates) - LBound(adSimDates))
            ReDim oRunDetails.afOptionHedge(0 To UBound(adSimDates) - LBound(adSimDates))
            ReDim oRunDetails.adSimDates(0 To UBound(adSimDates) - LBound(adSimDates))
            ReDim oRunDetails.afPercentInvested(0 To UBound(adSimDates) - LBound(adSimDates))
            ' The upper bound of 25000 gives 25001 entry slots.
            ReDim oRunDetails.aoEntryDetails(25000)
            dLastPositionsDate = PelviLix.modUtilityMain.goProfileIni.LoadData("AutoTrade", oMethod.Name & "_LastMarketStateDate", New Date(1900, 1, 1))
            ' 1900-01-01 marks a method never run before. Otherwise an earlier saved date
            ' widens the window to start there, so the days since the last run are replayed
            ' instead of a single bar.
            If dLastPositionsDate <> New Date(1900, 1, 1) AndAlso dLastPositionsDate < dMarketDate Then
               adSimDates(0) = dLastPositionsDate
            End If

            ' These must come after the saved-date adjustment above, because they take
            ' adSimDates(0) as it finally stands.
            mdMinDate = adSimDates(0)
            mdMinDateLoadOrders = adSimDates(0)
            mdMaxDate = adSimDates(1)
            mdMaxDateLoadOrders = adSimDates(1)

            oParameters.dStartDate = mdMinDate
            oParameters.dEndDate = mdMaxDate

            ' Broker positions must be converted first. The log line below totals
            ' colOpenPositions, and RunMarketState starts from them.
            ConvertBrokerOpenPositionsToPortSimPositions(oMethod, colPositionsBefore, oParameters, oDPManager, oSignalWatch, colDPs, colOpenPositions, colClosedPositionsByDate, sLogInfo)

            sLogInfo.AppendLine(String.Format("************* Starting ATM run for {0} method, Equity: Available=${1}, Total=${2}, In Positions=${3}", _
                                               oMethod.Name, Math.Round(oParameters.dblStartingBalance, 2), Math.Round(dEndingEquity, 2), Math.Round(CalculateTotalCashValue(colOpenPositions, oParameters), 2)))
            'NOTE: This may load closed positions as open... so we need to sort by date and only get open ones...after collecting them
            LoadEquityOrdersRightEdge(oMethod, oParameters, dMarketDate, True, aoEquityOrders, colOrdersByDate, dOptimalF, mdMinDateLoadOrders)

            ' Automatic optimisation runs before RunMarketState, on the same DPs and loaded
            ' orders.
            RunAutomaticTasksOnRightEdge(oMethod, oDPManager, oSignalWatch, colDPs, oParameters, adSimDates, aoEquityOrders, dOptimalF, oLogFile)

            RunMarketState(oDPManager, oSignalWatch, colDPs, oMethod, Nothing, oParameters, adSimDates, True, bNewSignals, bPendingSignals, colOpenPositions, colClosedPositionsByDate, colPositionsBefore, colClosedPositions, aoEquityOrders, colOrdersByDate, dOptimalF, False, False, String.Empty, Nothing, oLogFile, oPutLogFile, Nothing,
                           oMarketState, oHistoricalMarketState, Nothing, oRunDetails, oStat, sLogInfo)

            ' The outputs are replaced by the simulated results. Until this point dEndingEquity
            ' was the input equity used for sizing and logging.
            dEndingEquity = oRunDetails.dCurrentEquity
            dEndingCash = oRunDetails.dCurrentCash
            dEndingInvested = oRunDetails.dCurrentInvested

            If Not oMarketState.IsEmpty Then
               sLogInfo.AppendLine(String.Format("Current Market State(s): {0}", oMarketState.Description))
               sLogInfo.Append("Strategies Enabled for Current Market State(s):")
               For Each oState As CITSMarketState In oMarketState.MarketStates
                  sLogInfo.Append(vbTab & String.Format("{0} - {1}", oState.Name, oState.EnabledStrategiesCSV))
               Next
               sLogInfo.AppendLine()
            Else
               sLogInfo.AppendLine(String.Format("No Market State(s) Active."))
            End If


            GenerateOrders_ATM(oMethod, dMarketDate, bUseDollarEquity, fPercEquityToUse, colPositionsBefore, colOpenPositions, colClosedPositions, listClosingOrders, listOpeningOrders, False, sLogInfo)

         End Using 'End of Using for oPutLogFile

      End Using 'End of Using for oLogFile

      Return True

   End Function
   ''' <summary>
   ''' Positions on both sides are keyed by symbol, so several entries on one symbol are treated
   ''' as one position.
   ''' </summary>
   Private Sub GenerateOrders_ATM(ByVal oMethod As CITSMethod, ByVal dMarketDate As Date, ByVal bUseDollarEquity As Boolean, ByVal fPercEquityToUse As Single,
                                  ByVal colPositionsBefore As Dictionary(Of String, CGenericPositionInfo),
                                  ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails),
                                  ByVal colClosedPositions As SortedList(Of String, CEntryDetails),
                                  ByVal listClosingOrders As List(Of CGenericOrderInfo), ByVal listOpeningOrders As List(Of CGenericOrderInfo),
                                  ByVal bSetAllFields As Boolean, ByVal sLogInfo As StringBuilder)


      Dim colPositionsAfter As Dictionary(Of String, CGenericPositionInfo) = ConvertPortSimPositionsToGenericPositions(colEntriesBySymbol)
      Dim sKeyPositionBefore As String
      Dim oState As CITSMarketState
      Dim oPositionBefore As CGenericPositionInfo
      Dim oOrderInfo As CGenericOrderInfo

      sLogInfo.AppendLine(String.Format("Found {0} Signals to Trade", colPositionsAfter.Count))

      'First loop on positions in position after to identify new open positions
      For Each oPositionAfter As CGenericPositionInfo In colPositionsAfter.Values

         ''As an option remove all positions that were open before the current date
         If oPositionAfter.EntryDate < dMarketDate Then
            Continue For
         End If

         ' Positions are matched by Symbol alone, so colPositionsBefore must be keyed by
         ' symbol. A symbol already held gets no opening order even if the simulation
         ' re-entered it, and a held position is never resized here.
         If colPositionsBefore.TryGetValue(oPositionAfter.Symbol, oPositionBefore) Then
            Continue For
         End If

         'No position matching found when position does not existing before
         'New position
         'in Dynamic equity we need to understand if the position is in the money or shares, -> for debugging purposes leave for future
         If oPositionAfter.HasOptions Then
            'Is there an option that requires protection??
            oState = oMethod.GetMarketState(oPositionAfter.MarketState)
            ' Option positions sized in non-share units report 0 shares.
            If oState.AllocationMethod.PositionUnit <> enuPositionUnit.enuShares Then
               oPositionAfter.Shares = 0
            End If
            ' In none Estimate Mode, we need to scale by  Position% because Position% include ATM gross
            If Not bUseDollarEquity AndAlso fPercEquityToUse < 1 Then
               ' When only part of equity is used, PercOfBP is scaled down: 10 with 0.5 gives
               ' 5.
               oPositionAfter.PercOfBP = oPositionAfter.PercOfBP * fPercEquityToUse
            End If
         End If
         listOpeningOrders.Add(GenericPositionToGenericOrder(oPositionAfter, False))
      Next


      'Loop on position before for open positions that do not exist any more
      For Each oPositionBefore In colPositionsBefore.Values
         'Add a check to see if the open position  is also found in the position after collection, as a check
         If colPositionsAfter.ContainsKey(oPositionBefore.Symbol) Then
            Continue For
         End If


         oOrderInfo = GenericPositionToGenericOrder(oPositionBefore, True)
         For Each oLeg As CGenericOrderLeg In oOrderInfo.Legs
            sKeyPositionBefore = GetKey(oPositionBefore, oLeg.Symbol, oLeg.Country, oLeg.Exchange, oLeg.SymbolType)
            ' A leg the simulation closed keeps that exit's order type. A leg with no matching
            ' closed entry is closed as a plain closing trade.
            If colClosedPositions.ContainsKey(sKeyPositionBefore) Then
               'Closing orders found
               oLeg.OrderType = colClosedPositions(sKeyPositionBefore).OrderType
            Else
               'Manual close (Close out of PLEdge) - Just liquidation of the positions
               oLeg.OrderType = IOrder.enuOrderType.enuClosingTrade
            End If
         Next
         ' The order's overall type copies the first leg, so every closing order must carry at
         ' least one leg.
         oOrderInfo.OrderType = oOrderInfo.Legs(0).OrderType
         listClosingOrders.Add(oOrderInfo)
      Next


   End Sub
   Private Sub RunAutomaticTasksOnRightEdge(ByVal oMethod As CITSMethod, ByVal oDPManager As IOTDPMgr, ByVal oSignalWatch As IOTSignalWatch, ByVal colDPs As SortedList(Of String, CallaRo.CNSDPBase), ByVal oParameters As CEquityParameters, ByVal adSimDates() As Date, ByVal aoEquityOrders() As CEquityOrder, ByVal dOptimalF As Double, ByVal oLogFile As StreamWriter)
      ' Runs only when the method enables it and the security check passes.
      If oMethod.AutomaticATS AndAlso goSecurity.AuthorizedATM3() Then
         Dim adSimDatesForVBA(0 To 1) As Date
         Dim colIniParameters As SortedList(Of String, Single)

         ' The results table is created once per database and reused afterwards.
         If Not DAOTableExists(moDBResults, SIMULATION_AUTO_RESULTS_TABLE_RIGHT_EDGE) Then
            'Setup simulation for automatic analysis

            CreateSimulationAutoResultsTable(SIMULATION_AUTO_RESULTS_TABLE_RIGHT_EDGE)
         End If

         ' Dates span from the order-loading start to the last simulation date.
         adSimDatesForVBA = CreateDates(mdMinDateLoadOrders, adSimDates(UBound(adSimDates)), oParameters.oDefaultTP)

         ' load parameters
         colIniParameters = AutomaticATS_LoadINIParameters()


         Using oLogFileOptStats As New StreamWriter(UserAppPath & "\" & CITSManager.Instance.ProductName & "\Log\" & goProfile.Name & "_" & oMethod.Name & "_Automatic__OptStats.csv", False)
            Using oLogFileKeys As New StreamWriter(AutomaticATS_GetScoreReportFileName(oMethod, oMethod.AutoOptimizeFor, False), False)
               Using oLogFileScores As New StreamWriter(AutomaticATS_GetScoreReportFileName(oMethod, oMethod.AutoOptimizeFor, True), False)
                  Using oLogFileScalares As New StreamWriter(UserAppPath & "\" & CITSManager.Instance.ProductName & "\Log\" & goProfile.Name & "_" & oMethod.Name & "_Automatic__Trades.csv", False)
                     'Copy of every scalar report which scalar method we use
                     Dim oScalarMethod As CITSMethod.enuScalarMethod = oMethod.ScalarMethod

                     'everytime call this function to write to scores file, we can write MS with the original/new csv output
                     Select Case oScalarMethod
                        Case CITSMethod.enuScalarMethod.enuMark2
                           'write CSV Header for MS2
                           AutomaticATS_CalculateScalarMark2LogHeader(oLogFileScores)
                     End Select
                     If oMethod.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuSymbolStrategy Then
                        AutomaticATS_AnalyzeStrategySymbolCombinations(oMethod, True, oDPManager, oSignalWatch, colDPs, oParameters, mdMinDateLoadOrders, adSimDatesForVBA, adSimDates, aoEquityOrders, dOptimalF, True, oLogFileOptStats, oLogFile, oLogFileKeys, oLogFileScores, oLogFileScalares, colIniParameters, Nothing, True)

                     ElseIf oMethod.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategy Then
                        AutomaticATS_AnalyzeMarketStateStrategyCombinations(oMethod, True, oDPManager, oSignalWatch, colDPs, oParameters, mdMinDateLoadOrders, adSimDatesForVBA, adSimDates, aoEquityOrders, dOptimalF, True, oLogFileOptStats, oLogFile, oLogFileKeys, oLogFileScores, oLogFileScalares, colIniParameters, Nothing, True)

                     ElseIf oMethod.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuIntersectMarketStateStrategySymbol Then
                        AutomaticATS_AnalyzeIntersectMarketStateStrategySymbolCombinations(oMethod, True, oDPManager, oSignalWatch, colDPs, oParameters, mdMinDateLoadOrders, adSimDatesForVBA, adSimDates, aoEquityOrders, dOptimalF, True, oLogFileOptStats, oLogFile, oLogFileKeys, oLogFileScores, oLogFileScalares, colIniParameters)

                     Else
                        AutomaticATS_AnalyzeMarketStateStrategySymbolCombinations(oMethod, True, oDPManager, oSignalWatch, colDPs, oParameters, mdMinDateLoadOrders, adSimDatesForVBA, adSimDates, aoEquityOrders, dOptimalF, True, oLogFileOptStats, oLogFile, oLogFileKeys, oLogFileScores, oLogFileScalares, colIniParameters)
                     End If
                  End Using
               End Using '' Using oLogFileScores
            End Using '' Using oLogFileKeys
         End Using '' Using oLogFileOptStats
      End If
   End Sub

   ''' <summary>
   ''' Always returns an empty list, so the analyses receive no INI overrides.
   ''' </summary>
   Private Shared Function AutomaticATS_LoadINIParameters() As SortedList(Of String, Single)
      Dim colParams As New SortedList(Of String, Single)

      Return colParams
   End Function

   ''' <summary>
   ''' Entries sharing a Symbol become legs of one position. The first entry sets the position's
   ''' direction, size, state and strategy; later ones only move EntryDate earlier.
   ''' </summary>
   Private Function ConvertPortSimPositionsToGenericPositions(ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails)) As Dictionary(Of String, CGenericPositionInfo)
      Dim oResult As New Dictionary(Of String, CGenericPositionInfo)
      Dim oPosition As CGenericPositionInfo
      Dim oLeg As CGenericPositionLeg

      For Each oEntry As CEntryDetails In colEntriesBySymbol.Values
         'Grouping logic is for a position with potentially multiple legs all part of a single hedge
         'Which symbols should be grouup together as part of the same hedge. This is not grouping logic but knowledge about the legs
         'We should decide if we should create multiple posittion for leg or keep multiple leg on the basic position
         'the logic would be the same for complex square muties (say 4 or 8 legs....
         'First by instrument symbol, complex option spread (2 OTMP, 1 OTMC, 2 OTMC), in dynamic equity one in the money, 1 UL
         If Not oResult.TryGetValue(oEntry.Symbol, oPosition) Then
            oPosition = New CGenericPositionInfo(oEntry.Symbol, oEntry.Country, oEntry.Exchange, oEntry.SymbolType,
                                                 oEntry.BaseSymbol, oEntry.BaseSymbolType, oEntry.UsedForProtection)

            oPosition.IsLong = oEntry.IsLong
            oPosition.PercOfBP = oEntry.PercOfBP
            oPosition.EntryDate = oEntry.TransDate
            oPosition.Shares = CInt(oEntry.Shares)
            oPosition.Investment = oEntry.Investment
            oPosition.MarketState = oEntry.MarketState
            oPosition.Strategy = oEntry.sStrategy

            oResult.Add(oEntry.Symbol, oPosition)

         Else
            If oEntry.TransDate < oPosition.EntryDate Then
               'COULD NOT EXIST THAT WE HAVE TO LEGS ACTIVE ON THE SAME DATE
               oPosition.EntryDate = oEntry.TransDate 'keep the earlier date
            End If
         End If

         ' A leg records the traded instrument when one is set, for example an option.
         ' Otherwise it records the entry's own symbol.
         If Not oEntry.oTradeOnSymbolX Is Nothing Then
            ' Once any leg is an option, HasOptions stays True.
            oPosition.HasOptions = oPosition.HasOptions OrElse oEntry.oTradeOnSymbolX.nSymbolType = enuSymbolType.enuOption
            oLeg = New CGenericPositionLeg(oEntry.oTradeOnSymbolX.sSymbol, oEntry.oTradeOnSymbolX.sCountry, oEntry.oTradeOnSymbolX.sExchange, oEntry.oTradeOnSymbolX.nSymbolType)
         Else
            oLeg = New CGenericPositionLeg(oEntry.Symbol, oEntry.Country, oEntry.Exchange, oEntry.SymbolType)
         End If
         oLeg.Shares = CInt(oEntry.Shares)
         oLeg.OrderType = oEntry.OrderType
         oLeg.OrderEvent = oEntry.OrderEvent

         oLeg.EntryDate = oEntry.TransDate
         oLeg.EntryPrice = oEntry.TransPrice
         oLeg.LastPrice = oEntry.LastPrice
         oLeg.Investment = oEntry.Investment
         oLeg.Commissions = oEntry.Commissions
         oLeg.TradeId = oEntry.nTradeID

         oPosition.Legs.Add(oLeg)
      Next

      Return oResult

   End Function

   ''' <summary>
   ''' Each broker leg becomes one entry. Legs that fail to convert or have no price data are
   ''' logged and skipped, not raised.
   ''' </summary>
   Private Sub ConvertBrokerOpenPositionsToPortSimPositions(ByVal oMethod As CITSMethod, ByVal brokerPositions As Dictionary(Of String, CGenericPositionInfo), ByVal oParameters As CEquityParameters, ByVal oDPManager As IOTDPMgr, ByVal oSignalWatch As IOTSignalWatch, ByVal colDPs As SortedList(Of String, CallaRo.CNSDPBase), ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails), ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)), ByVal sLogInfo As StringBuilder)
      Dim oEntry As CEntryDetails
      Dim colSameEntryDateEntries As SortedList(Of String, CEntryDetails)
      Dim oDP As CallaRo.CNSDPBase
      Dim sKey, sLogMsg As String
      Dim adTrades() As CEquityOrder
      Dim oOption As IOptionContract

      If brokerPositions.Count > 0 Then
         sLogInfo.AppendLine(String.Format("{0} broker positions found for Method: {1}", brokerPositions.Count, oMethod.Name))
      End If


      For Each oGenericPosition As CGenericPositionInfo In brokerPositions.Values
         For Each oLeg As CGenericPositionLeg In oGenericPosition.Legs
            sLogMsg = String.Format("{0} - {1}, EntryDate={2}, Qty={3}.", Now.ToString(), oGenericPosition.Symbol, oLeg.EntryDate, oLeg.Shares)
            sLogInfo.AppendLine(sLogMsg)

            oEntry = GenericPositionToEntryDetail(oGenericPosition, oLeg)
            If oEntry Is Nothing Then
               sLogMsg = String.Format("{0} - Run method at rigth edge failed to convert auto-trade open position to entry details for {1}, EntryDate={2}.", Now.ToString(), oGenericPosition.Symbol, oGenericPosition.EntryDate)
               sLogInfo.AppendLine(sLogMsg)
            Else
               'get DP
               sKey = GetKey(oEntry, False, False)
               oDP = GetDP(oGenericPosition.Symbol, oGenericPosition.Country, oGenericPosition.Exchange, oGenericPosition.SymbolType, Nothing, oParameters.nBasePeriodicity, oParameters.nBaseCompression, sKey, oDPManager, oSignalWatch, colDPs)

               ' A DP with no records is skipped, since the last-bar index NumRec - 1 would be
               ' -1.
               If oDP Is Nothing OrElse oDP.NumRec = 0 Then
                  sLogMsg = String.Format("{0} - Run method at rigth edge failed to get a DP for {1}.", Now.ToString(), oGenericPosition.Symbol)
                  sLogInfo.AppendLine(sLogMsg)
               Else
                  oEntry.LastStockPrice = oDP.Close(oDP.NumRec - 1)

                  If Not oEntry.oTradeOnSymbolX Is Nothing AndAlso oEntry.oTradeOnSymbolX.nSymbolType = enuSymbolType.enuOption Then
                     oOption = oDP.OptionData.GetHistOptionContract(oEntry.oTradeOnSymbolX.sSymbol)
                     If oOption Is Nothing Then
                        ' If the contract is missing from the option history, it is built from
                        ' the option symbol.
                        oOption = oDP.OptionData.BuildHistContractFromOptionSymbol(oEntry.oTradeOnSymbolX.sSymbol)
                     End If
                     oEntry.LastPrice = oOption.HistClose(oDP, oDP.NumRec - 1)
                  Else
                     oEntry.LastPrice = oEntry.LastStockPrice
                  End If
                  ' An exchange rate of zero or less is treated as 1.
                  oEntry.ExchangeRate = If(oDP.ProfitData.ExchangeRate > 0, oDP.ProfitData.ExchangeRate, 1)
                  oEntry.PriceFactor = oDP.ProfitData.PriceFactor
                  oEntry.Margin = oDP.ProfitData.Margin

                  oEntry.nTradeID = oLeg.TradeId

                  ' Each entry gets its own trade list, holding its trade id mapped to an empty
                  ' order array.
                  oEntry.colTradesByTradeId = New SortedList(Of Integer, CEquityOrder())
                  adTrades = New CEquityOrder() {}

                  oEntry.colTradesByTradeId.Add(oEntry.nTradeID, adTrades)

                  oEntry.TransAmount = CalculateCashValue(oEntry, oEntry.Shares, oEntry.LastStockPrice)
                  oEntry.Investment = Math.Abs(CalculateCashValue(oEntry, oEntry.Shares, oEntry.TransPrice))

                  sKey = GetKey(oEntry, True, True)
                  ' SortedList.Add throws on a duplicate key, so two legs producing the same
                  ' key stop the conversion.
                  colEntriesBySymbol.Add(sKey, oEntry)

                  If Not colEntriesByDate.TryGetValue(oLeg.EntryDate, colSameEntryDateEntries) Then
                     ' Per-date lists ignore case, so keys differing only in case collide here
                     ' and Add throws.
                     colSameEntryDateEntries = New SortedList(Of String, CEntryDetails)(StringComparer.CurrentCultureIgnoreCase)
                     colEntriesByDate.Add(oLeg.EntryDate, colSameEntryDateEntries)
                  End If
                  colSameEntryDateEntries.Add(sKey, oEntry)
               End If
            End If
         Next
      Next
   End Sub

#End Region

End Class
