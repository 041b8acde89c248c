' Computes index-based put protection for the equity simulation and arranges the simulated orders
' that drive it. The protection helpers get a data provider from GetDP and read a close from it,
' stepping one bar back during historical simulation. From that close they derive a protection
' level, a violation test, a resume test or an adjustment decision. An unresolved index symbol is
' resolved once, and its country, exchange and type are written back into the shared
' CITSPutProtection object. The order helpers load strategy orders per market state, merge several
' strategies into one date-ordered array cached in mcolStrategyOrders under a pipe-joined group
' key, and reorder a day's orders so that entries of one trade stay together and deferred exits
' come last.
Option Strict On

Imports System.Collections.Concurrent
Imports System.Drawing.Design
Imports System.IO
Imports System.Xml.Serialization
Imports CallaRo
Imports CallaRo.CSystemStrings
Imports PrilaVikStoreAPI
Imports NSHedgeFund
Imports NSMultiSymbolBase
Imports NSPortSimX
Imports PelviLix
Imports CALMEVIA
Imports NSVotingEngine.modMain

Partial Public Class CEquity
   Implements IDisposable
   Implements IDPCache


#Region "Members"

#End Region

#Region "Methods"

#Region "Index put protection"

   ''' <summary>
   ''' Returns the close of the last mcolOptionsHistory record for sSymbol on or before dDate's
   ''' calendar day. When the symbol, its records or a usable date are missing, it logs and returns
   ''' 0. ArrDate must be sorted ascending, because Array.BinarySearch relies on that.
   ''' </summary>
   Private Function GetRealOptionPrice(ByVal sSymbol As String,
                                       ByVal dDate As Date) As Single

      Dim oHistory As CHistory
      Dim nRecordNum As Integer

      If Not mcolOptionsHistory.TryGetValue(sSymbol, oHistory) Then
         modOTError.Log("PortSim: No price data found for {0}.", sSymbol)
         Return 0
      End If

      If oHistory.NumRec = 0 Then
         modOTError.Log("PortSim: No price data found for {0} (II).", sSymbol)
         Return 0
      End If

      ' dDate.Date drops the time part, so an intraday timestamp still matches the daily record.
      nRecordNum = Array.BinarySearch(oHistory.ArrDate, dDate.Date)
      ' When the exact date is absent, BinarySearch returns the bitwise complement of the next
      ' larger index, and Not(n) - 1 turns that into the previous record. Example: with dates Jan
      ' 1, Jan 3 and Jan 5, a search for Jan 4 returns -3; Not -3 is 2, and minus 1 gives 1, the
      ' Jan 3 close. A date before Jan 1 returns -1, which becomes -1 and is rejected.
      If nRecordNum < 0 Then nRecordNum = (Not nRecordNum) - 1
      If nRecordNum < 0 OrElse nRecordNum > oHistory.NumRec Then
         modOTError.Log("PortSim: No price data found for {0} on {1}.", sSymbol, dDate.ToShortDateString)
         Return 0
      End If

      Return oHistory.ArrClose(nRecordNum)

   End Function

   ''' <summary>
   ''' Resolves the index put symbol, reads its close on dCurrentDate at the base periodicity and
   ''' compression, and stores that close in fStockPrice. It returns the close moved up (bAbove) or
   ''' down by fProtectionLevelPerc, rounded to a whole number. Each failure writes to oLogFile when
   ''' one is given, returns 0 and leaves fStockPrice untouched, so callers must treat 0 as no
   ''' level.
   ''' </summary>
   Private Function GetIndexProtectionLevel(ByVal dCurrentDate As Date,
                                            ByVal oMethod As CITSMethod,
                                            ByVal oParameteres As CEquityParameters,
                                            ByVal oPutProtectionSettings As CITSPutProtection,
                                            ByVal fProtectionLevelPerc As Single,
                                            ByVal bAbove As Boolean,
                                            ByVal bHistoricalSimulation As Boolean,
                                            ByRef fStockPrice As Single,
                                            ByVal oLogFile As StreamWriter) As Decimal

      Dim oDP As CNSDPBase
      Dim nRecordNum As Integer
      Dim oSymbolX As tSymbol
      Dim oUnderlyingSymbolX As tSymbol

      ' An eNull type means the settings were never resolved. The resolved country, exchange and
      ' type are stored back on oPutProtectionSettings, so later calls here and in the violation
      ' and resume checks take the Else branch and skip the resolver.
      If oPutProtectionSettings.SymbolType = enuSymbolType.eNull Then    'Resolve the symbol
         If Not goOTProcessCallback.ResolveSymbolEx(oPutProtectionSettings.Symbol, "", "", enuSymbolType.eNull, oSymbolX, oUnderlyingSymbolX) Then
            If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Concat(oMethod.Name, " - index put symbol ", oPutProtectionSettings.Symbol, " symbol can't be resolved. Check the symbols database!"))
            Return 0
         Else
            oPutProtectionSettings.Country = oUnderlyingSymbolX.sCountry
            oPutProtectionSettings.Exchange = oUnderlyingSymbolX.sExchange
            oPutProtectionSettings.SymbolType = oUnderlyingSymbolX.nSymbolType
         End If
      Else
         ' The settings are already resolved, so the lookup record is rebuilt from the stored
         ' fields instead of calling the resolver.
         oUnderlyingSymbolX.sSymbol = oPutProtectionSettings.Symbol
         oUnderlyingSymbolX.sCountry = oPutProtectionSettings.Country
         oUnderlyingSymbolX.sExchange = oPutProtectionSettings.Exchange
         oUnderlyingSymbolX.nSymbolType = oPutProtectionSettings.SymbolType
      End If

      ' The index symbol and type fill both symbol slots, and the bars come at the parameters'
      ' base periodicity and compression.
      oDP = Me.GetDP(oUnderlyingSymbolX.sSymbol,
                     oUnderlyingSymbolX.sCountry,
                     oUnderlyingSymbolX.sExchange,
                     oUnderlyingSymbolX.nSymbolType,
                     oUnderlyingSymbolX.sSymbol,
                     oUnderlyingSymbolX.nSymbolType,
                     Nothing,
                     oParameteres.nBasePeriodicity,
                     oParameteres.nBaseCompression)

      If oDP Is Nothing OrElse oDP.NumRec = 0 Then
         If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Concat(oMethod.Name, " - can't get a DP for the index put symbol ", oPutProtectionSettings.Symbol, ". Check the symbols database/data source!"))
         Return 0
      Else
         nRecordNum = oDP.FindRecordByDate(dCurrentDate)
         ' In historical simulation the previous bar is used. Example: if FindRecordByDate returns
         ' 10, record 9 is read; a result of 0 becomes -1 and fails the range check.
         If bHistoricalSimulation Then
            nRecordNum -= 1
         End If
         If nRecordNum >= 0 AndAlso nRecordNum < oDP.NumRec Then
            fStockPrice = oDP.Close(nRecordNum)
            ' fProtectionLevelPerc is a fraction, not a whole percent. Example: a close of 4000
            ' with 0.05 gives 4200 above or 3800 below. Math.Round uses banker's rounding, so
            ' 3800.5 becomes 3800.
            If bAbove Then
               Return CDec(Math.Round(oDP.Close(nRecordNum) * (1 + fProtectionLevelPerc)))
            Else
               Return CDec(Math.Round(oDP.Close(nRecordNum) * (1 - fProtectionLevelPerc)))
            End If
         Else
            If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Concat(oMethod.Name, " - can't get a price for the index put symbol ", oPutProtectionSettings.Symbol, " on ", dCurrentDate.ToShortDateString, "."))
            Return 0
         End If
      End If

   End Function

   ''' <summary>
   ''' Same arithmetic as the overload above, but on a price the caller already holds, with no data
   ''' lookup or logging. fStockPrice is only read even though it is ByRef.
   ''' </summary>
   Private Function GetIndexProtectionLevel(ByVal fProtectionLevelPerc As Single,
                                            ByVal bAbove As Boolean,
                                            ByRef fStockPrice As Single) As Decimal

      If bAbove Then
         Return CDec(Math.Round(fStockPrice * (1 + fProtectionLevelPerc)))
      Else
         Return CDec(Math.Round(fStockPrice * (1 - fProtectionLevelPerc)))
      End If

   End Function

   ''' <summary>
   ''' Returns the close of any symbol at the given periodicity and compression on dDate, one bar
   ''' earlier in historical simulation. It returns 0 without logging when there is no data or no
   ''' matching record.
   ''' </summary>
   Private Function GetSymbolPrice(ByVal sSymbol As String,
                                   ByVal sCountry As String,
                                   ByVal sExchange As String,
                                   ByVal nSymbolType As enuSymbolType,
                                   ByVal nPeriodicity As enuPeriodicity,
                                   ByVal nCompression As Integer,
                                   ByVal dDate As Date,
                                   ByVal bHistoricalSimulation As Boolean) As Single

      Dim oDP As CNSDPBase
      Dim nRecordNum As Integer

      ' CShort throws OverflowException when nCompression is outside the Short range.
      oDP = Me.GetDP(sSymbol,
                     sCountry,
                     sExchange,
                     nSymbolType,
                     sSymbol,
                     nSymbolType,
                     Nothing,
                     nPeriodicity,
                     CShort(nCompression))

      If oDP Is Nothing OrElse oDP.NumRec = 0 Then
         Return 0
      Else
         nRecordNum = oDP.FindRecordByDate(dDate)
         If bHistoricalSimulation Then
            nRecordNum -= 1
         End If
         If nRecordNum >= 0 AndAlso nRecordNum < oDP.NumRec Then
            Return oDP.Close(nRecordNum)
         Else
            Return 0
         End If
      End If

   End Function

   ''' <summary>
   ''' Reports whether the index close on dCurrentDate (one bar earlier in historical simulation)
   ''' has crossed fCurrentProtectionLevel. Every failure returns False, so a missing price never
   ''' reads as a violation.
   ''' </summary>
   Private Function ProtectionLevelViolated(ByVal dCurrentDate As Date,
                                            ByVal oMethod As CITSMethod,
                                            ByVal oParameters As CEquityParameters,
                                            ByVal oPutProtectionSettings As CITSPutProtection,
                                            ByVal fCurrentProtectionLevel As Single,
                                            ByVal bHistoricalSimulation As Boolean,
                                            ByVal oLogFile As StreamWriter) As Boolean

      Dim oDP As CNSDPBase
      Dim nRecordNum As Integer
      Dim oSymbolX As tSymbol
      Dim oUnderlyingSymbolX As tSymbol

      ' A level of zero or less means no protection level is set, so nothing is looked up.
      If fCurrentProtectionLevel <= 0 Then Return False

      If oPutProtectionSettings.SymbolType = enuSymbolType.eNull Then    'Resolve the symbol
         If Not goOTProcessCallback.ResolveSymbolEx(oPutProtectionSettings.Symbol, "", "", enuSymbolType.eNull, oSymbolX, oUnderlyingSymbolX) Then
            If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Concat(oMethod.Name, " - index put symbol ", oPutProtectionSettings.Symbol, " symbol can't be resolved. Check the symbols database!"))
            Return False
         Else
            oPutProtectionSettings.Country = oUnderlyingSymbolX.sCountry
            oPutProtectionSettings.Exchange = oUnderlyingSymbolX.sExchange
            oPutProtectionSettings.SymbolType = oUnderlyingSymbolX.nSymbolType
         End If
      Else
         oUnderlyingSymbolX.sSymbol = oPutProtectionSettings.Symbol
         oUnderlyingSymbolX.sCountry = oPutProtectionSettings.Country
         oUnderlyingSymbolX.sExchange = oPutProtectionSettings.Exchange
         oUnderlyingSymbolX.nSymbolType = oPutProtectionSettings.SymbolType
      End If

      oDP = Me.GetDP(oUnderlyingSymbolX.sSymbol,
                     oUnderlyingSymbolX.sCountry,
                     oUnderlyingSymbolX.sExchange,
                     oUnderlyingSymbolX.nSymbolType,
                     oUnderlyingSymbolX.sSymbol,
                     oUnderlyingSymbolX.nSymbolType,
                     Nothing,
                     oParameters.nBasePeriodicity,
                     oParameters.nBaseCompression)

      If oDP Is Nothing OrElse oDP.NumRec = 0 Then
         If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Concat(oMethod.Name, " - can't get a DP for the index put symbol ", oPutProtectionSettings.Symbol, ". Check the symbols database/data source!"))
         Return False
      Else
         nRecordNum = oDP.FindRecordByDate(dCurrentDate)
         If bHistoricalSimulation Then
            nRecordNum -= 1
         End If
         If nRecordNum >= 0 AndAlso nRecordNum < oDP.NumRec Then
            ' For an inverse symbol the level sits above the price, so a close above it is the
            ' violation; otherwise a close below it is. Example: with a level of 3800, a close of
            ' 3790 violates for a normal index, and a close of 3810 would violate for an inverse
            ' one. A close equal to the level never violates.
            If oPutProtectionSettings.InverseSymbol Then
               Return oDP.Close(nRecordNum) > fCurrentProtectionLevel
            Else
               Return oDP.Close(nRecordNum) < fCurrentProtectionLevel
            End If
         Else
            If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Concat(oMethod.Name, " - can't get a price for the index put symbol ", oPutProtectionSettings.Symbol, " on ", dCurrentDate.ToShortDateString, "."))
            Return False
         End If
      End If

   End Function

   ''' <summary>
   ''' Reports whether the index has recovered far enough above fCurrentProtectionLevel to resume
   ''' trading, and hands back the close it used in fCurrIndexPrice.
   ''' </summary>
   Private Function ProtectionLevelBackOnTrack(ByVal dCurrentDate As Date,
                                               ByVal oMethod As CITSMethod,
                                               ByVal oParameters As CEquityParameters,
                                               ByVal oPutProtectionSettings As CITSPutProtection,
                                               ByVal fCurrentProtectionLevel As Single,
                                               ByRef fCurrIndexPrice As Single,
                                               ByVal bHistoricalSimulation As Boolean,
                                               ByVal oLogFile As StreamWriter) As Boolean

      Dim oDP As CNSDPBase
      Dim nRecordNum As Integer
      Dim oSymbolX As tSymbol
      Dim oUnderlyingSymbolX As tSymbol

      ' Cleared first so that every early False exit returns 0 rather than a stale price.
      fCurrIndexPrice = 0
      If fCurrentProtectionLevel <= 0 Then Return False

      If oPutProtectionSettings.SymbolType = enuSymbolType.eNull Then    'Resolve the symbol
         If Not goOTProcessCallback.ResolveSymbolEx(oPutProtectionSettings.Symbol, "", "", enuSymbolType.eNull, oSymbolX, oUnderlyingSymbolX) Then
            If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Concat(oMethod.Name, " - index put symbol ", oPutProtectionSettings.Symbol, " symbol can't be resolved. Check the symbols database!"))
            Return False
         Else
            oPutProtectionSettings.Country = oUnderlyingSymbolX.sCountry
            oPutProtectionSettings.Exchange = oUnderlyingSymbolX.sExchange
            oPutProtectionSettings.SymbolType = oUnderlyingSymbolX.nSymbolType
         End If
      Else
         oUnderlyingSymbolX.sSymbol = oPutProtectionSettings.Symbol
         oUnderlyingSymbolX.sCountry = oPutProtectionSettings.Country
         oUnderlyingSymbolX.sExchange = oPutProtectionSettings.Exchange
         oUnderlyingSymbolX.nSymbolType = oPutProtectionSettings.SymbolType
      End If

      oDP = Me.GetDP(oUnderlyingSymbolX.sSymbol,
                     oUnderlyingSymbolX.sCountry,
                     oUnderlyingSymbolX.sExchange,
                     oUnderlyingSymbolX.nSymbolType,
                     oUnderlyingSymbolX.sSymbol,
                     oUnderlyingSymbolX.nSymbolType,
                     Nothing,
                     oParameters.nBasePeriodicity,
                     oParameters.nBaseCompression)
      If oDP Is Nothing OrElse oDP.NumRec = 0 Then
         If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Concat(oMethod.Name, " - can't get a DP for the index put symbol ", oPutProtectionSettings.Symbol, ". Check the symbols database/data source!"))
         Return False
      Else
         nRecordNum = oDP.FindRecordByDate(dCurrentDate)
         If bHistoricalSimulation Then
            nRecordNum -= 1
         End If
         If nRecordNum >= 0 AndAlso nRecordNum < oDP.NumRec Then
            fCurrIndexPrice = oDP.Close(nRecordNum)
            ' ResumeTradingLevel is a whole percent. Example: a level of 3800 with
            ' ResumeTradingLevel 2 gives a threshold of 3876. A close of 3900 returns True, and a
            ' close of exactly 3876 returns False.
            Return fCurrIndexPrice > fCurrentProtectionLevel * (1 + oPutProtectionSettings.ResumeTradingLevel / 100)
         Else
            If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Concat(oMethod.Name, " - can't get a price for the index put symbol ", oPutProtectionSettings.Symbol, " on ", dCurrentDate.ToShortDateString, "."))
            Return False
         End If
      End If

   End Function

   ''' <summary>
   ''' Divides current equity by the protection cost per share and then by 100, and CInt rounds the
   ''' result to the nearest even whole number. Example: equity 100000 and cost 2.5 give 100000 /
   ''' 2.5 / 100 = 400. The cost must be nonzero, because a zero cost gives an infinite quotient
   ''' that CInt cannot convert.
   ''' </summary>
   Private Function GetIndexPutNumContracts(ByVal dCurrentEquity As Double,
                                            ByVal fProtectionCostPerShare As Single) As Integer

      Return CInt(dCurrentEquity / fProtectionCostPerShare / 100)

   End Function

   ''' <summary>
   ''' Decides whether the index put protection should be resized and appends each reason to
   ''' sReason, separated by '|'. On True it records the current date, exposure and index close in
   ''' oRunDetails, so the next call measures changes from this adjustment. sReason is appended to,
   ''' not cleared, except when the exposure gate overwrites it.
   ''' </summary>
   Private Function NeedsToAdjustProtection(ByVal oRunDetails As CEquityRunDetails,
                                            ByVal oMethod As CITSMethod,
                                            ByVal oPutProtectionSettings As CITSPutProtection,
                                            ByVal bHistoricalSimulation As Boolean,
                                            ByVal nPeriodicity As enuPeriodicity,
                                            ByVal nCompression As Short,
                                            ByRef sReason As String,
                                            ByVal oLogFile As StreamWriter) As Boolean

      Dim oDP As CNSDPBase
      Dim nRecordNum As Integer
      Dim bRet As Boolean

      ' With OnlyAdjustWhenIncreasing, an exposure equal to or below the last protected exposure
      ' stops here, before any data lookup.
      If oPutProtectionSettings.OnlyAdjustWhenIncreasing Then
         If oRunDetails.dInvestedExcludingProtection <= oRunDetails.dLastProtectionExposure Then
            sReason = "Protection not adjusted: no increase in exposure"
            Return False
         End If
      End If

      ' Unlike the other protection helpers, this uses the settings' stored country, exchange and
      ' type directly without resolving the symbol. The periodicity and compression come from the
      ' caller.
      oDP = Me.GetDP(oPutProtectionSettings.Symbol,
                     oPutProtectionSettings.Country,
                     oPutProtectionSettings.Exchange,
                     oPutProtectionSettings.SymbolType,
                     oPutProtectionSettings.Symbol,
                     oPutProtectionSettings.SymbolType,
                     Nothing,
                     nPeriodicity,
                     nCompression)
      If oDP Is Nothing OrElse oDP.NumRec = 0 Then
         If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Concat(oMethod.Name, " - can't get a DP for the index put symbol ", oPutProtectionSettings.Symbol, ". Check the symbols database/data source!"))
         Return False
      Else
         nRecordNum = oDP.FindRecordByDate(oRunDetails.dCurrentDate)
         If bHistoricalSimulation Then
            nRecordNum -= 1
         End If
         If nRecordNum >= 0 AndAlso nRecordNum < oDP.NumRec Then
            ' This is the first protection when no check was ever recorded (a date before 1900,
            ' such as the default Date), when the last exposure is zero, or when no index price
            ' was stored.
            If (oRunDetails.dLastCheckedProtection >= #1/1/1900# AndAlso oRunDetails.dLastProtectionExposure <> 0) = False OrElse oRunDetails.fLastProtectionSymbolPrice = 0 Then
               sReason = "First Protection|"
               bRet = True
            End If
            ' Exposure rule: growth relative to the last protected exposure must exceed
            ' MinIncreaseInExposure percent. Example: a last exposure of 100000 and a current one
            ' of 112000 is 12%, which passes a setting of 10. A fall in exposure never passes.
            If oRunDetails.dInvestedExcludingProtection > oRunDetails.dLastProtectionExposure AndAlso
               (oRunDetails.dInvestedExcludingProtection - oRunDetails.dLastProtectionExposure) / oRunDetails.dLastProtectionExposure > oPutProtectionSettings.MinIncreaseInExposure / 100 Then
               sReason &= String.Format("Change in exposure more than {0}%|", Math.Round(oPutProtectionSettings.MinIncreaseInExposure, 0))
               bRet = True
            End If
            ' Market rule: only a rise counts, because the close must be above the last stored
            ' price. Example: a last price of 4000 with MinimumMove 5 needs a close above 4200.
            If oRunDetails.fLastProtectionSymbolPrice <> 0 AndAlso
               oDP.Close(nRecordNum) > oRunDetails.fLastProtectionSymbolPrice AndAlso
               Math.Abs((oDP.Close(nRecordNum) - oRunDetails.fLastProtectionSymbolPrice) / oRunDetails.fLastProtectionSymbolPrice) > oPutProtectionSettings.MinimumMove / 100 Then
               sReason &= String.Format("Change in index/market value more than {0}%|", Math.Round(oPutProtectionSettings.MinimumMove, 0))
               bRet = True
            End If
            ' State is stored only on True, so small changes keep accumulating against the last
            ' adjustment point until one rule fires.
            If bRet Then
               oRunDetails.dLastCheckedProtection = oRunDetails.dCurrentDate
               oRunDetails.dLastProtectionExposure = oRunDetails.dInvestedExcludingProtection
               oRunDetails.fLastProtectionSymbolPrice = oDP.Close(nRecordNum)
            End If
            Return bRet
         Else
            If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Concat(oMethod.Name, " - can't get a price for the index put symbol ", oPutProtectionSettings.Symbol, " on ", oRunDetails.dCurrentDate.ToShortDateString, "."))
            Return False
         End If
      End If

   End Function

   ''' <summary>
   ''' Parses the OSI-format contract for its expiration and returns True when fewer than
   ''' nRolloverDays daily trade bars remain before it. Example: 3 bars left with nRolloverDays 5
   ''' gives True, and 5 bars left gives False. An unparsable symbol throws ApplicationException
   ''' instead of returning False.
   ''' </summary>
   Private Function IsOptionContractRolloverTime(ByVal dCurrentDate As Date,
                                                 ByVal sOptionContract As String,
                                                 ByVal nRolloverDays As Integer) As Boolean

      Dim sOSISymbol As String = sOptionContract
      Dim dOSIExpiration As Date
      Dim bOSISpecifiesExpiration As Boolean = False
      Dim sOSIUnderlying As String = Nothing
      Dim fOSIStrikePrice As Single = 0
      Dim bRolloverTime As Boolean

      If Not ParseOptionSymbolOSI(sOSISymbol, bOSISpecifiesExpiration, sOSIUnderlying, dOSIExpiration, fOSIStrikePrice) Then
         Throw New ApplicationException("Invalid index put option symbol: " & sOptionContract)
      End If

      ' Counts trade bars from the default daily trade period with compression 1, not calendar
      ' days.
      bRolloverTime = goTradePeriodMgr.DefaultTP(enuPeriodicity.eDaily, 1).NumTradeBarsBetween(dCurrentDate, dOSIExpiration) < nRolloverDays

      Return bRolloverTime

   End Function

#End Region

   ''' <summary>
   ''' Rebuilds aoEquityOrders for one market date in execution order. Entries are kept once per
   ''' symbol. Orders whose key matches a carried exit in colPrevMarketStateExits are dropped, and
   ''' carried exits dated between dMarketDate and dNextMarketDate are added. With
   ''' bReuseIntradayMoney, exits of positions opened in this same batch move to the end.
   ''' oSortedOrders, colNewPositions and listExitOrders are caller-owned scratch collections that
   ''' are cleared and refilled here.
   ''' </summary>
   Private Sub ResortOrders(ByVal dMarketDate As Date,
                            ByVal dNextMarketDate As Date,
                            ByVal sMarketState As String,
                            ByVal bReuseIntradayMoney As Boolean,
                            ByVal oSortedOrders As SortedSet(Of CEquityOrdersCollection),
                            ByVal colNewPositions As HashSet(Of String),
                            ByVal listExitOrders As List(Of CEquityOrder),
                            ByVal colPrevMarketStateExits As Dictionary(Of String, CEquityOrder),
                            ByRef aoEquityOrders As CEquityOrder())

      Dim sOrderKey As String
      Dim oTradeID2Orders As Dictionary(Of Integer, CEquityOrdersCollection)
      Dim oOrdersCollection As CEquityOrdersCollection
      Dim nOrders As Integer
      Dim nNewPositions As Integer
      Dim sSymbol As String
      Dim oOrder As CEquityOrder
      Dim nMidx As Integer
      Dim oMethod As CITSMethod
      Dim oMExitOrder As CEquityOrder
      Dim oMPosOrder As CEquityOrder
      ' Case-insensitive map of the first new-position entry seen for each traded symbol, used to
      ' drop duplicates.
      Dim oSymbolOrders As New Dictionary(Of String, CEquityOrder)(StringComparer.CurrentCultureIgnoreCase)

      oTradeID2Orders = New Dictionary(Of Integer, CEquityOrdersCollection)
      oSortedOrders.Clear()
      colNewPositions.Clear()
      listExitOrders.Clear()

      ' First pass: record the keys of confirmed new positions so that their exits can be
      ' recognised in the second pass whatever their position in the array.
      If bReuseIntradayMoney Then
         For Each oOrder In aoEquityOrders
            If oOrder.bNewPosition AndAlso oOrder.bPendingSignal = False Then
               sOrderKey = GetKey(oOrder, True, False)
               colNewPositions.Add(sOrderKey)
            End If
         Next
      End If

      For Each oOrder In aoEquityOrders
         ' The traded symbol (oTradeOnSymbolX when set) is the duplicate key. A second entry for
         ' the same symbol is logged and skipped entirely, so it is neither placed nor counted.
         If oOrder.bNewPosition AndAlso oOrder.bExit = False Then
            sSymbol = If(oOrder.oTradeOnSymbolX IsNot Nothing, oOrder.oTradeOnSymbolX.sSymbol, oOrder.sSymbol)
            If oSymbolOrders.TryGetValue(sSymbol, oMPosOrder) Then
               modOTError.Log("{0} - Found a duplicate order in market state {1}: New order={2}-{3}, Existing={4}-{5}", sSymbol, sMarketState, oOrder.dDate.ToShortDateString, oOrder.sStrategy, oMPosOrder.dDate.ToShortDateString, oMPosOrder.sStrategy)
               Continue For
            Else
               oSymbolOrders.Add(sSymbol, oOrder)
            End If
         End If
         sOrderKey = GetKey(oOrder, True, False)
         ' An exit goes to the tail list only when its key was registered in the first pass, so
         ' with bReuseIntradayMoney off this list stays empty.
         If bReuseIntradayMoney AndAlso oOrder.bExit AndAlso colNewPositions.Contains(sOrderKey) Then
            'We are going to exit this order in the intraday money management.
            listExitOrders.Add(oOrder)
         Else
            ' An order whose key matches a carried-over exit from the previous market state is
            ' left out here. That carried exit is added after the loop instead, if it falls inside
            ' this market date.
            If Not colPrevMarketStateExits.ContainsKey(sOrderKey) Then
               If oOrder.bExit Then
                  'If there is a simultaneous open and close, we put the exit order after
                  oSortedOrders.Add(New CEquityOrdersCollection(oOrder))
               Else
                  ' Entries that share nTradeID join one collection, so they sort as a single unit
                  ' and end up next to each other in the output.
                  If Not oTradeID2Orders.TryGetValue(oOrder.nTradeID, oOrdersCollection) Then
                     oOrdersCollection = New CEquityOrdersCollection(oOrder)
                     oTradeID2Orders.Add(oOrder.nTradeID, oOrdersCollection)
                     'If there is a simultaneous open and close, we put the exit order after
                     oSortedOrders.Add(oOrdersCollection)
                  Else
                     oOrdersCollection.Orders.Add(oOrder)
                  End If
               End If
               ' Counts every order placed into oSortedOrders, including those appended to an
               ' existing trade collection.
               nOrders += 1
            End If
         End If
      Next

      ' A carried exit is included only when it is dated on or after dMarketDate and strictly
      ' before dNextMarketDate.
      For Each oMExitOrder In colPrevMarketStateExits.Values
         If oMExitOrder.dDate >= dMarketDate AndAlso oMExitOrder.dDate < dNextMarketDate Then
            oSortedOrders.Add(New CEquityOrdersCollection(oMExitOrder))
            nOrders += 1
         End If
      Next

      ' The array is resized only when the count changed. ReDim without Preserve empties it, which
      ' loses nothing because every slot is rewritten below, and the ByRef parameter hands the new
      ' array back to the caller.
      If nOrders + listExitOrders.Count <> aoEquityOrders.Length Then
         ReDim aoEquityOrders(nOrders + listExitOrders.Count - 1)
      End If

      nOrders = 0
      ' Flattens the collections in their sorted order, taking each collection's orders in the
      ' order of its Orders list.
      For Each oOrdersCollection In oSortedOrders
         For Each oOrder In oOrdersCollection.Orders
            aoEquityOrders(nOrders) = oOrder
            nOrders += 1
         Next
      Next

      ' Deferred exits fill the slots reserved after the sorted orders and keep their original
      ' relative order.
      If bReuseIntradayMoney Then
         For nMidx = 0 To listExitOrders.Count - 1
            aoEquityOrders(nOrders + nMidx) = listExitOrders(nMidx)
         Next
      End If

   End Sub

   ''' <summary>
   ''' Returns True only on a market-state change where the state being left has
   ''' CloseAllTradesWhenLeaving set; sReason is cleared first and filled only in that case. States
   ''' are compared by Name, so two distinct objects with the same name count as no change.
   ''' </summary>
   Private Function MustCloseAllOpenTrades(ByVal oCurMarketState As CITSMarketState,
                                           ByVal oPrevMarketState As CITSMarketState,
                                           ByRef sReason As String) As Boolean

      Dim sCurrentStrategyGroup As String = String.Empty
      Dim sPrevStrategyGroup As String = String.Empty

      sReason = String.Empty
      If oCurMarketState.Name = oPrevMarketState.Name Then
         'No change in market state
         Return False
      End If

      If oPrevMarketState.CloseAllTradesWhenLeaving Then
         sReason = String.Format("Switching from market state {0} to {1}, and market state {0} requires all positions to be closed when leaving it", oPrevMarketState.Name, oCurMarketState.Name)
         Return True
      End If

      Return False

   End Function

   ''' <summary>
   ''' Supplies the orders, the trades-by-ID map and the optimal f for one market state. With
   ''' PortSim settings the caller's arrays pass straight through. Otherwise each enabled strategy's
   ''' orders are loaded once and cached in mcolStrategyOrders by strategy name. When several
   ''' strategies are enabled, their orders are merged and cached again under the joined group key.
   ''' </summary>
   Private Sub LoadMarketStateEquityOrders(ByVal oParameters As CEquityParameters,
                                           ByVal oMarketState As CITSMarketState,
                                           ByVal bIgnoreTradePlanOneOrder As Boolean,
                                           ByVal aoPortSimEquityOrders As CEquityOrder(),
                                           ByVal colPortSimTradesByTradeId As SortedList(Of Integer, CEquityOrder()),
                                           ByVal dPortSimOptimalF As Double,
                                           ByRef aoEquityOrders As CEquityOrder(),
                                           ByRef colTradesByTradeId As SortedList(Of Integer, CEquityOrder()),
                                           ByRef dOptimalF As Double)

      Dim colStrategyOrders As New List(Of CStrategyOrders)
      Dim sStrategyGroup As String
      Dim oStrategyOrders As CStrategyOrders
      Dim oSortedOrders As New SortedList(Of String, CEquityOrder)
      Dim colMergedOrdersByDate As New SortedList(Of Date, Dictionary(Of String, CEquityOrder))
      Dim colDateOrders As Dictionary(Of String, CEquityOrder)
      Dim aoOrders As CEquityOrder()
      Dim nOrders As Integer
      Dim colKeys As New HashSet(Of String)
      Dim sKey As String
      Dim sSymbol As String
      Dim dOptimalFSum As Double = 0
      Dim oMergedOrders As SortedSet(Of CEquityOrder)
      Dim colStrategies As List(Of String)

      If oMarketState.StrategiesMethod = CITSMarketState.enuITSStrategiesMethod.enuPortSimSettings Then
         aoEquityOrders = aoPortSimEquityOrders
         colTradesByTradeId = colPortSimTradesByTradeId
         dOptimalF = dPortSimOptimalF

         'Add the market state to the order information
         If Not aoEquityOrders Is Nothing Then
            ' Tags each passed-through order with this market state's name only once, so repeated
            ' calls for the same state add no duplicates.
            For Each oEquityOrder As CEquityOrder In aoEquityOrders
               If Not oEquityOrder.colMarketStates.Contains(oMarketState.Name) Then
                  oEquityOrder.colMarketStates.Add(oMarketState.Name)
               End If
            Next
         End If
      Else
         colStrategies = oMarketState.EnabledStrategies
         ' With no enabled strategies, the outputs are empty collections and a zero optimal f
         ' rather than Nothing.
         If colStrategies.Count = 0 Then
            aoEquityOrders = {}
            colTradesByTradeId = New SortedList(Of Integer, CEquityOrder())
            dOptimalF = 0
            Exit Sub
         End If

         'Get the orders of the strategies enabled in this ITS display group
         For Each sStrategy As String In colStrategies
            ' The group key is the names joined by '|' in EnabledStrategies order; for example,
            ' strategies A and B give "A|B". The first & treats the unset string as empty, and the
            ' trailing bar is removed next.
            sStrategyGroup &= sStrategy & "|"
         Next
         sStrategyGroup = sStrategyGroup.Remove(sStrategyGroup.Length - 1, 1)
         ' A cached group returns its stored arrays, and the entry only gains this market state's
         ' name.
         If mcolStrategyOrders.TryGetValue(sStrategyGroup, oStrategyOrders) Then
            'Already done
            oStrategyOrders.AddMarketState(oMarketState.Name)
            aoEquityOrders = oStrategyOrders.EquityOrders
            colTradesByTradeId = oStrategyOrders.TradesByTradeID
            dOptimalF = oStrategyOrders.OptimalF
         Else
            ' A non-empty symbol list is published as the temporary _SimulationSymbols table while
            ' the strategies load. The Finally block drops it even when a load throws.
            If oParameters.sList <> String.Empty Then
               moSignalWatch.CreateListSymbolsTable("_SimulationSymbols", oParameters.sList, oParameters.nPeriodicity, oParameters.nCompression)
            End If

            Try
               For Each sStrategy As String In colStrategies
                  ' Each strategy is loaded once and cached under its own name, so every group
                  ' that contains it reuses it. A failed load is cached as an empty order array
                  ' and is not retried.
                  If Not mcolStrategyOrders.TryGetValue(sStrategy, oStrategyOrders) Then
                     oStrategyOrders = New CStrategyOrders(sStrategy)
                     If Not LoadStrategyOrders(oParameters,
                                               sStrategy,
                                               String.Empty,
                                               mdMinDateLoadOrders,
                                               mdMaxDateLoadOrders,
                                               False,
                                               oStrategyOrders.EquityOrders,
                                               oStrategyOrders.TradesByTradeID,
                                               oStrategyOrders.OptimalF, oParameters.sList) Then
                        oStrategyOrders.EquityOrders = {}
                     Else
                        ' Orders are sorted by oParameters.atSortOrder right after loading, so
                        ' cached single-strategy arrays are already in order.
                        SortEquityOrders(oStrategyOrders.EquityOrders, oParameters.atSortOrder, False)
                     End If
                     mcolStrategyOrders.Add(sStrategy, oStrategyOrders)
                  End If
                  colStrategyOrders.Add(oStrategyOrders)

               Next
            Finally
               If oParameters.sList <> String.Empty Then
                  moSignalWatch.DeleteListSymbolsTable("_SimulationSymbols")
               End If
            End Try

            ' With one strategy the group key equals the strategy name, so the per-strategy cache
            ' entry already serves the group and nothing new is added. After the loop,
            ' oStrategyOrders still refers to that same entry.
            If colStrategies.Count = 1 Then
               'Only One
               oStrategyOrders.AddMarketState(oMarketState.Name)
               aoEquityOrders = colStrategyOrders(0).EquityOrders
               colTradesByTradeId = colStrategyOrders(0).TradesByTradeID
               dOptimalF = colStrategyOrders(0).OptimalF
            Else
               'Merge orders from the enabled strategies
               oMergedOrders = New SortedSet(Of CEquityOrder)(New CEquityComparerEx(False))
               ' The SortedSet orders the union by CEquityComparerEx and ignores any order the
               ' comparer deems equal to one already added. Strategies with no orders are skipped
               ' and add nothing to dOptimalFSum.
               For Each oStrategyOrders In colStrategyOrders
                  If oStrategyOrders.EquityOrders Is Nothing OrElse oStrategyOrders.EquityOrders.Length = 0 Then
                     Continue For
                  End If
                  dOptimalFSum += oStrategyOrders.OptimalF
                  For Each oOrder As CEquityOrder In oStrategyOrders.EquityOrders
                     oMergedOrders.Add(oOrder)
                  Next
               Next

               For Each oOrder As CEquityOrder In oMergedOrders
                  If oOrder.oTradeOnSymbolX IsNot Nothing Then
                     sSymbol = oOrder.oTradeOnSymbolX.sSymbol
                  Else
                     sSymbol = oOrder.sSymbol
                  End If
                  ' The per-date key is strategy;symbol;step id;side code, where 1 is a long
                  ' entry, 2 a long exit, 3 a short entry and 4 a short exit. Dictionary.Add
                  ' throws if two orders on the same date share this key.
                  sKey = oOrder.sStrategy & ";" & sSymbol & ";" & oOrder.nUniqueStepID & ";" & If(oOrder.bLong, If(oOrder.bExit, "2", "1"), If(oOrder.bExit, "4", "3"))
                  ' Orders are bucketed by date in a SortedList, so the output runs in ascending
                  ' date order.
                  If Not colMergedOrdersByDate.TryGetValue(oOrder.dDate, colDateOrders) Then
                     colDateOrders = New Dictionary(Of String, CEquityOrder)
                     colMergedOrdersByDate.Add(oOrder.dDate, colDateOrders)
                  End If
                  colDateOrders.Add(sKey, oOrder)
                  nOrders += 1
               Next

               'Sort orders by trade and load them who have not been loaded yet
               ReDim aoEquityOrders(nOrders - 1)
               ' When every strategy was empty, nOrders is 0 and the ReDim to -1 yields an empty
               ' array.
               colTradesByTradeId = New SortedList(Of Integer, CEquityOrder())
               ' The average divides by every enabled strategy, including those skipped for having
               ' no orders. Example: A at 0.2, B at 0.4 and an empty C give 0.6 / 3 = 0.2.
               dOptimalF = dOptimalFSum / colStrategyOrders.Count
               nOrders = 0
               For Each colDateOrders In colMergedOrdersByDate.Values
                  For Each oOrder As CEquityOrder In colDateOrders.Values
                     ' Margin-interest entries that have no trade-on symbol get their price filled
                     ' in at the base periodicity before they are placed.
                     If Not oOrder.bExit AndAlso oOrder.oTradeOnSymbolX Is Nothing AndAlso oOrder.nOrderType = IOrder.enuOrderType.eMarginInterest Then
                        'Add the price to margin interest orders if the strategy does not maintain a slush fund.
                        FillMarginPrice(oOrder, oParameters.nBasePeriodicity, oParameters.nBaseCompression, Nothing)
                     End If
                     aoEquityOrders(nOrders) = oOrder
                     ' Only orders with nUniqueStepID 0 enter colTradesByTradeId. Each trade's
                     ' array grows by one through ReDim Preserve, which keeps the date order.
                     If aoEquityOrders(nOrders).nUniqueStepID = 0 Then
                        If Not colTradesByTradeId.ContainsKey(aoEquityOrders(nOrders).nTradeID) Then
                           aoOrders = {}
                        Else
                           aoOrders = colTradesByTradeId(aoEquityOrders(nOrders).nTradeID)
                        End If
                        ReDim Preserve aoOrders(aoOrders.Length)
                        aoOrders(aoOrders.Length - 1) = aoEquityOrders(nOrders)
                        colTradesByTradeId(aoEquityOrders(nOrders).nTradeID) = aoOrders
                     End If
                     nOrders += 1
                  Next
               Next

               ' The merged result is cached under the group key with the same average optimal f,
               ' so later market states that use the same strategy set reuse it.
               oStrategyOrders = New CStrategyOrders(sStrategyGroup)
               oStrategyOrders.EquityOrders = aoEquityOrders
               oStrategyOrders.TradesByTradeID = colTradesByTradeId
               oStrategyOrders.OptimalF = dOptimalFSum / colStrategyOrders.Count
               oStrategyOrders.AddMarketState(oMarketState.Name)
               mcolStrategyOrders.Add(sStrategyGroup, oStrategyOrders)
            End If
         End If
      End If

   End Sub

   ''' <summary>
   ''' Overwrites the cached orders, trades map and optimal f for the group built from
   ''' oListStrategies, using the same '|'-joined key as LoadMarketStateEquityOrders. The key
   ''' follows the set's enumeration order. A group that is not already cached stays absent rather
   ''' than being added.
   ''' </summary>
   Private Sub UpdateStrategyOrdersCache(ByVal oListStrategies As HashSet(Of String),
                                         ByVal aoEquityOrders As CEquityOrder(),
                                         ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()),
                                         ByVal dOptimalF As Double)

      Dim sStrategyGroup As String
      Dim oStrategyOrders As CStrategyOrders

      ' An empty set would leave no key to trim, so the method returns early.
      If oListStrategies.Count = 0 Then
         Exit Sub
      End If

      For Each sStrategy As String In oListStrategies
         sStrategyGroup &= sStrategy & "|"
      Next
      sStrategyGroup = sStrategyGroup.Remove(sStrategyGroup.Length - 1, 1)
      If mcolStrategyOrders.TryGetValue(sStrategyGroup, oStrategyOrders) Then
         oStrategyOrders.EquityOrders = aoEquityOrders
         oStrategyOrders.TradesByTradeID = colTradesByTradeId
         oStrategyOrders.OptimalF = dOptimalF
      End If

   End Sub

#End Region

End Class
