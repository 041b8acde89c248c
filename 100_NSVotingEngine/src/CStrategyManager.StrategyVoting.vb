' Combines the signals of several child strategies into one vote line and one order list.
' VoteStrategiesClassic collects each child's voted signals, runs the ranking block and then the
' voting block, and picks one source child for each voted signal. ApplyStrategyStops then runs
' that child's own stops, trade-plan or fulcrum block to produce a single order, and the accepted
' orders are packed into a new vote line with their sources. VoteStrategiesExpress instead runs
' ranking, voting and the manager's own stops block over a wrapper signals object.
' FilterOrdersByExpectancy rewrites an existing order list and vote line using trailing-trade
' statistics read from an ini file.
Option Strict On

Imports NSVotingEngine
Imports CallaRo
Imports PelviLix

Namespace Global.NSVotingEngine
Partial Public Class CStrategyManager
	Inherits CStrategyBlockBase
	Implements IStrategyManager

	' CStrategy Manager is responsible for running multiple strategies and interpreting 
	'	their combined signals.

	Private moResultsMgr As PrilaVikStoreAPI.CResultsMgr

	''' <summary>
	''' The voting block runs after moRanking in both voting paths, and its Tolerance is read in the
	''' classic path.
	''' </summary>
	Private moVote As CBlockVoting
	''' <summary>
	''' The ranking block must analyze oSignals before moVote does, in both voting paths.
	''' </summary>
	Private moRanking As CBlockSystemRanking
	''' <summary>
	''' The express path is the only place this stops block is used; it runs over the wrapper
	''' signals object.
	''' </summary>
	Private moStops As CBlockStops

	''' <summary>
	''' Copied into the stops block's ReversingSignals during ApplyStrategyStops. When it is False
	''' and there are no mechanical exits, the classic path also runs the peak-trough entry check.
	''' </summary>
	Private mbExitOnReversingSignals As Boolean
	''' <summary>
	''' Passed inverted to moVote.IgnoreReinforcedSignals and passed unchanged to ApplyStops.
	''' </summary>
	Private mbUseReinforcingSignals As Boolean
	''' <summary>
	''' When set, the classic path picks the highest-scoring contributor as the source and skips
	''' CalculateOrdersAdvisorV2.
	''' </summary>
	Private mbAIStrategy As Boolean

	''' <summary>
	''' Returns False and changes nothing when no ini file is found or Lookback is not positive.
	''' Otherwise it judges each order after the first Lookback orders by the Lookback orders just
	''' before it, and keeps it only if every configured threshold passes. The first Lookback orders
	''' and every rejected order are wiped from the vote line and score arrays. The kept orders and
	''' the edited vote line are then written back to oSignals.
	''' </summary>
	Private Function FilterOrdersByExpectancy(ByVal sStrategyPath As String, _
												ByVal oSignals As CVotingSignalsBase, _
												ByVal nNumRec As Integer, _
												ByVal nPeriodicity As enuPeriodicity, _
												ByVal nCompression As Short, _
												ByVal nNumBarsPerYear As Integer) As Boolean

		' oSignals MUST have order list
		Dim anExpectancyLookback As Integer
		' Each threshold defaults to NaN when its key is missing, and a NaN threshold turns its
		' test off.
		Dim nAvgPPT As Single
		Dim nMinAPR As Single
		Dim nMinPPT As Single
		Dim nMinHR As Single
		' A MaxBars value of zero or less, including the default -1, turns the span test off.
		Dim nMaxBars As Integer

		Dim aoOrders() As COrderStrategy, aoOldOrders() As COrderStrategy
		Dim i As Integer, nRawNumOrders As Integer, nNumOrders As Integer
		Dim fTotalProfit As Single, fAvgProfit As Single, nTotalBars As Integer
		Dim nNumWins As Single, nHitRate As Single, fAnnualReturn As Single
		Dim sStrategyName As String, sIni As String
		Dim j As Integer, nNumVoted As Integer
		Dim ainSigs() As Integer, anRanking() As TypePatternSystemInfo, an_ABV() As Short, anL_ABV() As Short, bOmit As Boolean

		' does an ini file exist for THIS strategy?  default to expectancy.ini
		sStrategyName = System.IO.Path.GetFileNameWithoutExtension(sStrategyPath)
		' The per-strategy ini file shares the strategy file's folder and base name, so
		' Strategies\Trend.ots looks for Strategies\Trend.ini.
		sIni = System.IO.Path.GetDirectoryName(sStrategyPath) & "\" & sStrategyName & ".ini"
		If Not System.IO.File.Exists(sIni) Then
			sIni = modAppUtils.UserAppPath & "\Strategies\Expectancy.ini"
			If Not System.IO.File.Exists(sIni) Then Return False
		End If

		' Integer.Parse and Single.Parse throw if the ini holds a value that is not numeric.
		anExpectancyLookback = Integer.Parse(CIni.LoadStringFromIni(sIni, "Expectancy", "Lookback", "0"))

		If anExpectancyLookback <= 0 Then Return False

		nAvgPPT = Single.Parse(CIni.LoadStringFromIni(sIni, "Expectancy", "AvgPPT", Single.NaN.ToString))
		nMinPPT = Single.Parse(CIni.LoadStringFromIni(sIni, "Expectancy", "MinPPT", Single.NaN.ToString))
		nMinAPR = Single.Parse(CIni.LoadStringFromIni(sIni, "Expectancy", "MinAPR", Single.NaN.ToString))
		nMinHR = Single.Parse(CIni.LoadStringFromIni(sIni, "Expectancy", "MinHR", Single.NaN.ToString))
		' MinHR is written as a percentage, so 55 becomes 0.55 to compare with the hit-rate
		' fraction.
		If Not Single.IsNaN(nMinHR) Then nMinHR /= 100

		nMaxBars = Integer.Parse(CIni.LoadStringFromIni(sIni, "Expectancy", "MaxBars", "-1"))

		nRawNumOrders = oSignals.GetOrders(nPeriodicity, nCompression, aoOrders)

		' load the vote line for later
		nNumVoted = oSignals.VotedSignalsRange(nPeriodicity, nCompression, 0, nNumRec, ainSigs, anRanking, _
												an_ABV, anL_ABV)

		' The array is sized for the case where every order is kept, and it is trimmed after the
		' loop.
		ReDim aoOldOrders(nRawNumOrders - 1)
		nNumOrders = 0
		' The first Lookback orders have no full history, so they are never kept and are cleared
		' from the vote line. With a Lookback of 3 and 10 orders, orders 0 to 2 are cleared and
		' orders 3 to 9 are each judged on the three orders before them.
		For i = 0 To Math.Min(anExpectancyLookback, nRawNumOrders) - 1
			' remove from vote line
			ainSigs(aoOrders(i).nEntryRec) = ainSigs(aoOrders(i).nEntryRec) And 983536
			ainSigs(aoOrders(i).nSigEntryRec) = ainSigs(aoOrders(i).nSigEntryRec) And 983536

			ainSigs(aoOrders(i).nExitRec) = ainSigs(aoOrders(i).nExitRec) And 984583
			ainSigs(aoOrders(i).nSigExitRec) = ainSigs(aoOrders(i).nSigExitRec) And 984583

			' Every record strictly between the signal entry and the exit is zeroed.
			For j = aoOrders(i).nSigEntryRec + 1 To aoOrders(i).nExitRec - 1
				ainSigs(j) = 0		' clear all multi-level stops
			Next j
			' Both score arrays are cleared at the entry records so later stages see no score
			' there.
			an_ABV(aoOrders(i).nSigEntryRec) = 0
			an_ABV(aoOrders(i).nEntryRec) = 0

			anL_ABV(aoOrders(i).nSigEntryRec) = 0
			anL_ABV(aoOrders(i).nEntryRec) = 0

		Next i

		' If there are no more orders than Lookback, this loop does not run, and every order is
		' dropped.
		For i = anExpectancyLookback To nRawNumOrders - 1
			fTotalProfit = 0
			nNumWins = 0
			nTotalBars = 0

			bOmit = False

			' The window reads aoOrders, not the kept list, so orders that were rejected earlier
			' still count in later windows.
			For j = i - anExpectancyLookback To i - 1
				' examine this trade
				If Not Single.IsNaN(nMinPPT) Then
					' we tested minppt  
					If aoOrders(j).fProfitPctNet < nMinPPT Then
						' this trade does not meet the criteria:  stop reviewing signal and move on
						bOmit = True
						Exit For
					End If
				End If
				' The span runs from a window order's entry to the current order's entry,
				' inclusive. Entries at 100 and 140 give 41 bars, which fails when MaxBars is 40.
				If nMaxBars > 0 Then
					' we tested maxbars
					If (aoOrders(i).nEntryRec - aoOrders(j).nEntryRec + 1) > nMaxBars Then
						' this trade does not meet the criteria:  stop reviewing signal and move on
						bOmit = True
						Exit For
					End If
				End If
				' Bars held are counted inclusively, so an order that enters at 10 and exits at 14
				' counts 5 bars.
				nTotalBars += aoOrders(j).nExitRec - aoOrders(j).nEntryRec + 1
				fTotalProfit += aoOrders(j).fProfitPctNet
				If aoOrders(j).fProfitPctNet > 0 Then nNumWins += 1
			Next j

			If Not bOmit Then
				' does this trade meet the criteria?
				fAvgProfit = fTotalProfit / anExpectancyLookback
				nHitRate = nNumWins / anExpectancyLookback
				' Total profit per bar held is scaled to a year. A total of 6 over 120 bars at 252
				' bars per year gives 12.6.
				fAnnualReturn = fTotalProfit / nTotalBars * nNumBarsPerYear
				' The tests run in the order APR, average profit, then hit rate, and the first
				' failure omits the order.
				If Not Single.IsNaN(nMinAPR) AndAlso fAnnualReturn < nMinAPR Then
					' we tested minapr:  this trade does not meet the criteria
					bOmit = True
				ElseIf Not Single.IsNaN(nAvgPPT) AndAlso fAvgProfit < nAvgPPT Then
					' we tested avgppt:  this trade does not meet the criteria
					bOmit = True
				ElseIf Not Single.IsNaN(nMinHR) AndAlso nHitRate < nMinHR Then
					' we tested minhr:  this trade does not meet the criteria
					bOmit = True
				End If
			End If

			' success.  add this to list and move on
			If Not bOmit Then
				aoOldOrders(nNumOrders) = aoOrders(i)
				nNumOrders += 1
			Else

				ainSigs(aoOrders(i).nEntryRec) = ainSigs(aoOrders(i).nEntryRec) And 983536
				ainSigs(aoOrders(i).nSigEntryRec) = ainSigs(aoOrders(i).nSigEntryRec) And 983536

				ainSigs(aoOrders(i).nExitRec) = ainSigs(aoOrders(i).nExitRec) And 984583
				ainSigs(aoOrders(i).nSigExitRec) = ainSigs(aoOrders(i).nSigExitRec) And 984583

				For j = aoOrders(i).nSigEntryRec + 1 To aoOrders(i).nExitRec - 1
					ainSigs(j) = 0		' clear all multi-level stops
				Next j

				an_ABV(aoOrders(i).nSigEntryRec) = 0
				an_ABV(aoOrders(i).nEntryRec) = 0

				anL_ABV(aoOrders(i).nSigEntryRec) = 0
				anL_ABV(aoOrders(i).nEntryRec) = 0

			End If

		Next i

		' This shrinks the array to the kept count; with nothing kept, it becomes empty.
		If aoOldOrders.Length <> nNumOrders Then
			ReDim Preserve aoOldOrders(nNumOrders - 1)
		End If

		' save these settings
		oSignals.SetOrders(nPeriodicity, nCompression, nNumOrders, aoOldOrders)
		' The vote line is written back from record 0, the same range it was read from.
		oSignals.SetVoteLineRange(nPeriodicity, nCompression, 0, nNumVoted, _
								  ainSigs, Nothing, an_ABV, anL_ABV)

		Return True

	End Function

	''' <summary>
	''' Builds the .ots path for a strategy name under the user application's Strategies folder.
	''' </summary>
	Private Function FormPath(ByVal sStrategyName As String) As String
		Return modAppUtils.UserAppPath & "\Strategies\" & sStrategyName & ".ots"
	End Function

	''' <summary>
	''' Fills a sorted list through GetParameterList and wraps it in a CSFData object.
	''' </summary>
	Public Function GetSFParameterList() As CSFData Implements IStrategyManager.GetSFParameterList
		Dim oParameters As New Collections.SortedList
		Dim oSFData As New CSFData()
		GetParameterList(oParameters)
		oSFData.SetParameterData(oParameters)
		Return oSFData
	End Function

	''' <summary>
	''' Unwraps the sorted list from the CSFData object and passes it to SetParameters.
	''' </summary>
	Public Sub SetSFParameters(ByVal oSFParameters As CSFData) Implements IStrategyManager.SetSFParameters
		Dim oParameters As Collections.SortedList

		oParameters = oSFParameters.GetParameterData
		SetParameters(oParameters, False)

	End Sub

	''' <summary>
	''' Returns False when no child has voted signals or the vote yields nothing. Otherwise it walks
	''' the voted signals in order and turns each one into at most one order, using the chosen
	''' source child's exit logic. Orders that overlap an accepted order's span, or that fail the
	''' ordering checks, are discarded. The packed vote line, orders and sources are then written to
	''' oSignals.
	''' </summary>
	Private Function VoteStrategiesClassic(ByVal aoStrategyRun() As TypeStrategyRun, _
										   ByVal nNumRun As Integer, _
											ByVal oDP As CNSDPBase, _
											ByVal nPeriodicity As enuPeriodicity, _
											ByVal nCompression As Short, _
											ByVal nStartRec As Integer, _
											ByVal nNumRec As Integer, _
											ByVal bOptimize As Boolean, _
											ByRef tSettings As TypeAnalyzeSettings, _
											ByVal oSymbol As LandeBex, _
											ByVal oResult As CVotingResultBase, _
											ByRef oSignals As CVotingSignalsBase) As Boolean

		Dim i As Integer, j As Integer, nLastRec As Integer
		Dim tStats As TSTATS
		Dim aoStrategies() As CStrategyMain
		Dim oStrategy As CStrategyMain, oBlockClassicOTVoting As CBlockClassicOTVoting
		Dim panSig()() As Integer, atRanking()() As TypePatternSystemInfo, an_ABV()() As Short, anL_ABV()() As Short
		Dim aoOrders()() As COrderStrategy, atRnk() As TypePatternSystemInfo

		Dim nNumVotes As Integer, nVoteRec As Integer
		Dim i_Source() As String, nNumVotedSignals As Integer

		Dim anVotedRec() As Integer

		Dim nSigLine() As Integer, atRanks() As TypePatternSystemInfo, nSigLine_ABV() As Short, anSigLine_ABV() As Short, aoSLOrders() As COrderStrategy
		Dim anSigRec() As Integer
		Dim nTolerance As Integer
		Dim bMechanical As Boolean

		Dim i_aSource() As String, nNumSource As Integer, nOSig As Integer, nSRank As Integer
		Dim nLastEntryRec As Integer, nLastExitRec As Integer
		Dim s As String, nEntryRec As Integer

		Dim oHash As Collections.Hashtable

		Dim fRankingParam(0) As Single
		Dim oActivePeakTroughData As CCalculationsBase
		Dim nPeakAPTDVIRec As Integer, nLastExitAPTDVIRec As Integer
		Dim oLastOrder As COrderStrategy
		Dim bEntryOK As Boolean
		Dim aoNewSig() As Integer
		Dim tRank As TypePatternSystemInfo, tSourceRank As TypePatternSystemInfo

		' strategy hard vote 
		'i.e. if a strategy has a signal, then it is voting IN FAVOR of taking a position!!!

		ReDim panSig(0 To nNumRun - 1)
		ReDim atRanking(0 To nNumRun - 1)
		ReDim an_ABV(0 To nNumRun - 1)
		ReDim anL_ABV(0 To nNumRun - 1)
		ReDim aoOrders(0 To nNumRun - 1)

		' The packed output arrays are sized by record count but filled compactly. Vote-line
		' entries are indexed by nLastEntryRec and orders by nLastExitRec.
		nLastRec = nStartRec + nNumRec - 1
		ReDim nSigLine(0 To nLastRec)
		ReDim anSigRec(0 To nLastRec)
		ReDim atRanks(0 To nLastRec)
		ReDim nSigLine_ABV(0 To nLastRec)
		ReDim anSigLine_ABV(0 To nLastRec)
		ReDim aoSLOrders(0 To nLastRec)
		ReDim i_aSource(0 To nLastRec)

		ReDim aoStrategies(0 To nNumRun - 1)
		oHash = New Collections.Hashtable(nNumRun)
		' Every child is attached to oSignals, but only children with voted signals get a slot,
		' numbered by nNumVotes. oHash maps a child's UniqueID to that slot, and the per-child
		' arrays are indexed by slot.
		For i = 0 To nNumRun - 1
			oSignals.ChildSignals(i) = aoStrategyRun(i).moSignals

			If aoStrategyRun(i).moSignals.NumVotedSignals(nPeriodicity, nCompression) > 0 Then
				' get the votes for this strategy
				aoStrategyRun(i).moSignals.VotedSignalsRange(nPeriodicity, nCompression, nStartRec, nNumRec, _
															 panSig(nNumVotes), atRanking(nNumVotes), an_ABV(nNumVotes), anL_ABV(nNumVotes))

				aoStrategyRun(i).moSignals.GetOrders(nPeriodicity, nCompression, aoOrders(nNumVotes))

				aoStrategies(nNumVotes) = CType(aoStrategyRun(i).moStrategy, CStrategyMain)

				oHash.Add(aoStrategyRun(i).moSignals.UniqueID, nNumVotes)

				nNumVotes += 1

			End If
		Next i

		' No vote line is written when no child voted.
		If nNumVotes = 0 Then Return False

		' now rank the children
		With moRanking
			.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing, Nothing)
		End With

		' now compile the signals
		moVote.IgnoreReinforcedSignals = Not mbUseReinforcingSignals
		With moVote
			.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing, Nothing)
		End With

		' anVotedRec receives the record number of each voted signal.
		nNumVotedSignals = oSignals.VotedSignals(nPeriodicity, nCompression, Nothing, anVotedRec, atRnk, Nothing, Nothing)

		If nNumVotedSignals = 0 Then Return False

		Dim nNumChildVotedSignals As Integer, anChildRec() As Integer
		' anChildRec is indexed by record number, and its value at a voted record selects which
		' score array is read.
		nNumChildVotedSignals = oSignals.VotedSignalsRange(nPeriodicity, nCompression, nStartRec, nNumRec, anChildRec, Nothing, Nothing, Nothing)

		If nNumChildVotedSignals = 0 Then Return False

		' Each source string holds pipe-separated child IDs. "|A|B|C" splits into "", A, B and C,
		' giving nSource 3 and the suffix " (+2)".
		nNumSource = oSignals.VotedSignalsSource(nPeriodicity, nCompression, i_Source)

		' find the tolerance for signals
		nTolerance = moVote.Tolerance

		' Mechanical exits skip the peak-trough check below.
		bMechanical = MechanicalExits()

		' used for mechanical exits
		For nVoteRec = 0 To nNumSource - 1

			Dim i_split() As String
			Dim nSource As Integer

			Dim bStop As Boolean

			Dim oStopSig As COrderStrategy = Nothing
			Dim nSourceRank As Integer

			i_split = i_Source(nVoteRec).Split("|"c)
			If i_Source(nVoteRec).StartsWith("|") Then
				nSource = i_Source(nVoteRec).Substring(1).Split("|"c).Length
			Else
				nSource = i_split.Length
			End If

			bStop = False

			oStopSig = Nothing
			' A source with no pipe names no child, so the signal is left alone.
			If i_split.Length > 1 Then

				s = ""
				' With several contributors, the child with the highest score at the voted record
				' wins. The score is read from anL_ABV when the child line holds 2 and from an_ABV
				' otherwise. Ties keep the earlier child, and the -1 start lets any score of zero
				' or more win.
				If mbAIStrategy AndAlso aoStrategies IsNot Nothing AndAlso nSource > 1 Then
					nSourceRank = -1
					For i = 0 To nNumRun - 1
						If aoStrategies(i) IsNot Nothing Then
							If i_split.Contains(aoStrategies(i).UniqueID) Then

								' superior rank?
								If anChildRec(anVotedRec(nVoteRec)) = 2 Then
									nSRank = CType(anL_ABV(i)(anVotedRec(nVoteRec)), Integer)
								Else
									nSRank = CType(an_ABV(i)(anVotedRec(nVoteRec)), Integer)
								End If
								tRank = atRanking(i)(anVotedRec(nVoteRec))

								If nSRank > nSourceRank Then
									s = aoStrategies(i).UniqueID
									nSourceRank = nSRank
									tSourceRank = tRank
								End If
							End If
						End If
					Next i
					' If no listed ID matched, s stays empty, bStop stays False, and the previous
					' vote-line entry is masked below.
					If s.Length > 0 Then
						nOSig = CInt(oHash.Item(s))

						' count how many (+nn) to add to the source name
						If i_split.Length - 2 > 0 Then
							s &= " (+" & CStr(i_split.Length - 2) & ")"
						End If

						' Runs the source child's own exit logic from the voted record to the last
						' record. The order comes back in oStopSig and its exit record in
						' nEntryRec.
						bStop = ApplyStrategyStops(aoStrategies(nOSig), _
													oDP, anChildRec, _
													nNumChildVotedSignals, _
													anVotedRec(nVoteRec), _
													nLastRec - anVotedRec(nVoteRec) + 1, _
													an_ABV(nOSig), _
													anL_ABV(nOSig), _
													False, _
													tSettings, _
													oSymbol, _
													oResult, _
													nEntryRec, _
													oStopSig)
					End If
				Else
					' Outside the AI mode, the first listed ID is always the source.
					s = i_split(1)
					nOSig = CInt(oHash.Item(s))

					tSourceRank = atRanking(nOSig)(anVotedRec(nVoteRec))
					If i_split.Length - 2 > 0 Then
						s &= " (+" & CStr(i_split.Length - 2) & ")"
					End If


					bStop = ApplyStrategyStops(aoStrategies(nOSig), _
												oDP, anChildRec, _
												nNumChildVotedSignals, _
												anVotedRec(nVoteRec), _
												nLastRec - anVotedRec(nVoteRec) + 1, _
												an_ABV(nOSig), _
												anL_ABV(nOSig), _
												False, _
												tSettings, _
												oSymbol, _
												oResult, _
												nEntryRec, _
												oStopSig)
				End If
				If bStop Then
					' success!
					bEntryOK = True
					' The new entry is accepted only if its active peak-trough value is greater
					' than the value at the previous order's exit. The check applies only when
					' both values are positive.
					If Not mbExitOnReversingSignals AndAlso Not bMechanical Then

						' is this an exit?  check to see if higher signals are in place *now*

						With CType(oDP, COTDPBase)
							oActivePeakTroughData = .GetDPCalculation(enuDPCalculationType.PeakTroughs, enuTerm.Active, fRankingParam)
						End With

						nPeakAPTDVIRec = Math.Max(oActivePeakTroughData.IntegerData(0, oStopSig.nSigEntryRec), oActivePeakTroughData.IntegerData(1, oStopSig.nSigEntryRec))
						If nLastExitRec > 0 Then
							' there was an earlier exit.   chances are, the earlier exit was at a higher rank than this one
							oLastOrder = aoSLOrders(nLastExitRec - 1)
							nLastExitAPTDVIRec = Math.Max(oActivePeakTroughData.IntegerData(0, oLastOrder.nExitRec), oActivePeakTroughData.IntegerData(1, oLastOrder.nExitRec))
						Else
							nLastExitAPTDVIRec = -1
						End If
						' if an exit came BEFORE the last entry ... but after the last exit...  dont check
						If nLastExitAPTDVIRec > 0 AndAlso nPeakAPTDVIRec > 0 Then
							bEntryOK = (nPeakAPTDVIRec > nLastExitAPTDVIRec)
						End If
					End If

					' Dated orders are rejected when the entry falls after the exit, or when it
					' does not come after the previous order's exit date, or after the last date
					' of the previous trade plan.
					If bEntryOK And oDP.Period.Calculated Then
						If oStopSig.aoOrderTradePlan Is Nothing Then
							If oStopSig.dEntryDate <> Nothing Then
								If oStopSig.dEntryDate > oStopSig.dExitDate Then
									bEntryOK = False
								ElseIf nLastExitRec > 0 Then
									If oStopSig.dEntryDate <= aoSLOrders(nLastExitRec - 1).dExitDate Then
										bEntryOK = False
									End If
								End If
							End If
						Else
							If oStopSig.aoOrderTradePlan.Length > 1 Then
								If oStopSig.aoOrderTradePlan(0).dDate > oStopSig.aoOrderTradePlan(oStopSig.aoOrderTradePlan.Length - 1).dDate Then
									bEntryOK = False
								ElseIf nLastExitRec > 0 Then
									If aoSLOrders(nLastExitRec - 1).aoOrderTradePlan Is Nothing Then
										If oStopSig.aoOrderTradePlan(0).dDate <= aoSLOrders(nLastExitRec - 1).dExitDate Then
											bEntryOK = False
										End If
									ElseIf oStopSig.aoOrderTradePlan(0).dDate <= aoSLOrders(nLastExitRec - 1).aoOrderTradePlan(aoSLOrders(nLastExitRec - 1).aoOrderTradePlan.Length - 1).dDate Then
										bEntryOK = False
									End If
								End If
							End If
						End If
					End If
					' The first rejection snapshots anChildRec. Each rejection masks the previous
					' vote-line entry and copies the snapshot back over the rejected order's span,
					' undoing changes made there since the snapshot.
					If Not bEntryOK Then
						If aoNewSig Is Nothing Then
							ReDim aoNewSig(0 To anChildRec.Length - 1)
							anChildRec.CopyTo(aoNewSig, 0)
						End If
						If nLastEntryRec > 0 Then
							nSigLine(nLastEntryRec - 1) = nSigLine(nLastEntryRec - 1) And 252643312
						End If
						For j = oStopSig.nSigEntryRec To oStopSig.nExitRec
							anChildRec(j) = aoNewSig(j)
						Next j
					Else
						' add signal to vote line
						If oStopSig.nSigEntryRec <= nLastRec Then
							If oStopSig.bLong Then
								nSigLine_ABV(oStopSig.nSigEntryRec) = oStopSig.nADV
							Else
								anSigLine_ABV(oStopSig.nSigEntryRec) = oStopSig.nADV
							End If
							For j = oStopSig.nSigEntryRec To oStopSig.nExitRec
								If anChildRec(j) <> 0 Then
									If nLastEntryRec > 0 AndAlso j = anSigRec(nLastEntryRec - 1) Then
										nSigLine(nLastEntryRec - 1) = nSigLine(nLastEntryRec - 1) Or anChildRec(j)
										i_aSource(nLastEntryRec - 1) = s
										atRanks(nLastEntryRec - 1) = tSourceRank
									Else
										nSigLine(nLastEntryRec) = anChildRec(j)
										anSigRec(nLastEntryRec) = j
										i_aSource(nLastEntryRec) = s
										atRanks(nLastEntryRec) = tSourceRank
										nLastEntryRec += 1
									End If
								End If
							Next j

							' Each accepted order keeps only the first listed child ID as its
							' source.
							aoSLOrders(nLastExitRec) = oStopSig
							aoSLOrders(nLastExitRec).sSource = i_split(1)
							nLastExitRec += 1

							' The ByRef parameter named nLastExitRec returns the exit record into
							' nEntryRec, which feeds the next stops call.
							nEntryRec = oStopSig.nExitRec
							oStrategy = aoStrategies(nOSig)
						End If

						' Voted signals that start before this order's exit are skipped. Setting
						' nVoteRec to j - 1 lets Next land on j, and the outer loop ends when no
						' later signal remains.
						For j = nVoteRec + 1 To nNumSource - 1
							If anVotedRec(j) >= oStopSig.nExitRec Then
								nVoteRec = j - 1
								Exit For
							End If
						Next
						If j > nNumSource - 1 Then Exit For

					End If
				Else
					' eliminate this signal so that it is ignored.  if the winner is a stop, then we found the source and didnt need to change a thing.  ignore it
					If nLastEntryRec > 0 Then
						nSigLine(nLastEntryRec - 1) = nSigLine(nLastEntryRec - 1) And 252643312
					End If
				End If
			Else
				' nothing voting in favor?
				' because of the FilterOrdersByExpectancy it is possible that
				' anL_ABV(i)(anVotedRec(nVoteRec)) = -1 for all the strategies then the voted signal = 0
				' so just means no signal
			End If

		Next nVoteRec

		' The advisor cutoff comes from the strategy of the last accepted order.
		If oStrategy IsNot Nothing Then
			oBlockClassicOTVoting = oStrategy.GetClassicOTVotingBlock
			If oBlockClassicOTVoting IsNot Nothing Then
				oSignals.VotedStatistics(oDP.Periodicity, oDP.Compression, tStats)
				tStats.nAdvCutoff = CShort(oBlockClassicOTVoting.AdvisorCutOff)
				oSignals.SetVotedStatistics(oDP.Periodicity, oDP.Compression, tStats)
			End If
		End If


		' Recomputes the packed score arrays from the accepted orders.
		If Not mbAIStrategy Then
			' reprioritize
			CBlockStops.CalculateOrdersAdvisorV2(aoSLOrders, nLastExitRec, nLastEntryRec, nSigLine_ABV, anSigLine_ABV)
		End If

		' Writes the packed vote line, orders and sources together, so their counts match.
		oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, nLastEntryRec, nSigLine, anSigRec, atRanks, nSigLine_ABV, anSigLine_ABV)
		oSignals.SetOrders(nPeriodicity, nCompression, nLastExitRec, aoSLOrders)

		oSignals.SetVoteLineSource(nPeriodicity, nCompression, nLastEntryRec, i_aSource)

		Return True

	End Function

	''' <summary>
	''' Uses the first block found among stops, trade plans and fulcrum, and returns False if the
	''' strategy has none. Block settings are changed only for this call and restored in Finally,
	''' even if the call throws. On success it returns the last order produced and that order's exit
	''' record.
	''' </summary>
	Private Function ApplyStrategyStops(ByVal oStrategy As CStrategyMain, _
													 ByVal oDP As CNSDPBase, _
													 ByVal anSig() As Integer, _
													 ByVal nNumSig As Integer, _
													 ByVal nStartRec As Integer, _
													 ByVal nNumRec As Integer, _
													 ByVal anLongScore() As Short, _
													 ByVal anShortScore() As Short, _
													 ByVal bOptimize As Boolean, _
													 ByRef tSettings As TypeAnalyzeSettings, _
													 ByVal oSymbol As LandeBex, _
													 ByVal oResult As CVotingResultBase, _
													 ByRef nLastExitRec As Integer, _
													 ByRef oOrder As COrderStrategy) As Boolean

		' The callee receives this two-element array and fills it.
		Dim aoOrders(1) As COrderStrategy, nNumOrders As Integer
		Dim oStops As CBlockStops, oTradePlans As CBlockTradePlans
		Dim oOTDP As COTDPBase = CType(oDP, COTDPBase)
		Dim bOldReverseSignals As Boolean, bOldCacheExits As Boolean
		Dim oFulcrum As CBlockFulcrum
		Dim bOldOneOrderOnly As Boolean

		oStops = oStrategy.GetStopsBlock
		If oStops Is Nothing Then
			oTradePlans = oStrategy.GetTradePlansBlock
			If oTradePlans Is Nothing Then
				oFulcrum = oStrategy.GetFulcrumBlock
				If oFulcrum Is Nothing Then Return False
			End If
		End If

		Try
			If oStops IsNot Nothing Then
				bOldReverseSignals = oStops.ReversingSignals
				bOldCacheExits = oStops.CacheExits
				' Exit caching is turned off and reversing exits follow the manager's setting for
				' this run; the cache is reset afterward.
				oStops.CacheExits = False
				oStops.ReversingSignals = mbExitOnReversingSignals

				nNumOrders = oStops.ApplyStops(oDP, _
											   oOTDP.ArrTBO, _
											   oDP.ArrClose, _
											   oOTDP.TradePeriodPC.NumBarsPerYear, _
											   tSettings.tCommissions, _
											   anLongScore, _
											   anShortScore, _
											   anSig, _
											   Nothing, _
											   nNumSig, _
											   aoOrders, _
											   nStartRec, _
											   nStartRec + nNumRec - 1, _
											   mbUseReinforcingSignals, _
											   False, _
											   oStops.MechanicalExits, _
											   True, _
											   True)
			ElseIf oTradePlans IsNot Nothing Then
				bOldOneOrderOnly = oTradePlans.OneOrderOnly
				' The block is limited to one order so that one voted signal yields one order.
				oTradePlans.OneOrderOnly = True
				nNumOrders = oTradePlans.ApplyPlan(oDP, _
												   oOTDP, _
												   oOTDP.ArrTBO, _
												   oDP.ArrClose, _
												   oOTDP.TradePeriodPC.NumBarsPerYear, _
												   tSettings.tCommissions, _
												   anLongScore, _
												   anShortScore, _
												   anSig, _
												   Nothing, _
												   nNumSig, _
												   aoOrders, _
												   nStartRec, _
												   nStartRec + nNumRec - 1, _
												   oTradePlans.MechanicalExits)
			Else
				bOldOneOrderOnly = oFulcrum.OneOrderOnly
				oFulcrum.OneOrderOnly = True
				nNumOrders = oFulcrum.ApplyPlan(oDP, _
												oOTDP, _
												oOTDP.ArrTBO, _
												oDP.ArrClose, _
												oOTDP.TradePeriodPC.NumBarsPerYear, _
												tSettings.tCommissions, _
												anLongScore, _
												anShortScore, _
												anSig, _
												Nothing, _
												nNumSig, _
												aoOrders, _
												nStartRec, _
												nStartRec + nNumRec - 1, _
												oFulcrum.MechanicalExits)
			End If

		Finally
			' cleanup
			If oStops IsNot Nothing Then
				oStops.ReversingSignals = bOldReverseSignals
				oStops.CacheExits = bOldCacheExits
				oStops.ResetCache()
			ElseIf oTradePlans IsNot Nothing Then
				oTradePlans.OneOrderOnly = bOldOneOrderOnly
			Else
				oFulcrum.OneOrderOnly = bOldOneOrderOnly
			End If
		End Try

		' Without an order, oOrder and nLastExitRec are left unchanged.
		If nNumOrders = 0 Then Return False

		' success
		oOrder = aoOrders(nNumOrders - 1)

		nLastExitRec = oOrder.nExitRec

		Return True

	End Function

	''' <summary>
	''' Ranking and voting run on oSignals. A wrapper then takes oSignals as child 0, with the
	''' original children after it, and the manager's stops block runs on the wrapper with this
	''' manager's result. The outcome is copied back, and the sources are rebuilt to line up with
	''' the final vote line.
	''' </summary>
	Private Function VoteStrategiesExpress(ByVal aoStrategyRun() As TypeStrategyRun, _
										   ByVal nNumRun As Integer, _
											ByVal oDP As CNSDPBase, _
											ByVal nPeriodicity As enuPeriodicity, _
											ByVal nCompression As Short, _
											ByVal nStartRec As Integer, _
											ByVal nNumRec As Integer, _
											ByVal bOptimize As Boolean, _
											ByRef tSettings As TypeAnalyzeSettings, _
											ByVal oSymbol As LandeBex, _
											ByVal oResult As CVotingResultBase, _
											ByRef oSignals As CVotingSignalsBase) As Boolean

		Dim j As Integer
		Dim asSource() As String
		Dim nNumVS As Integer, anVotedRec() As Integer, anVoteSigLine() As Integer
		Dim asSourceFiltered() As String
		Dim nNumVotedSignals As Integer, anSigLine() As Integer, anSigRec() As Integer
		Dim nNumSource As Integer
		Dim oNewSigs As CVotingSignalsBase
		Dim bAnySig As Boolean
		Dim nSigRec As Integer
		For j = 0 To nNumRun - 1
			oSignals.ChildSignals(j) = aoStrategyRun(j).moSignals
			If aoStrategyRun(j).moSignals.NumVotedSignals(nPeriodicity, nCompression) > 0 Then bAnySig = True
		Next j
		If Not bAnySig Then Return False

		moRanking.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing, Nothing)
		moVote.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing, Nothing)
		nNumVS = oSignals.VotedSignals(nPeriodicity, nCompression, anVoteSigLine, anVotedRec, Nothing, Nothing, Nothing)

		If nNumVS = 0 Then Return False
		nNumSource = oSignals.VotedSignalsSource(nPeriodicity, nCompression, asSource)

		' The extra slot holds oSignals itself ahead of its children.
		oNewSigs = New CVotingSignals(msUniqueID, True, False, False, oSignals.NumChildSignals + 1)
		oSignals.CopyTo(oNewSigs, False, False, False)
		oNewSigs.ChildSignals(0) = oSignals
		For j = 0 To oSignals.NumChildSignals - 1
			oNewSigs.ChildSignals(j + 1) = oSignals.ChildSignals(j)
		Next

		' The result is fetched per symbol for the stops run and disposed right after it.
		oResult = moResultsMgr.GetResult(msUniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)

		moStops.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oNewSigs, Nothing, Nothing)

		oResult.Dispose()
		oNewSigs.CopyTo(oSignals, True, True, True)

		nNumVotedSignals = oSignals.VotedSignals(nPeriodicity, nCompression, anSigLine, anSigRec, Nothing, Nothing, Nothing)
		If nNumVotedSignals = 0 Then Return False
		ReDim asSourceFiltered(nNumVotedSignals - 1)
		For j = 0 To nNumVotedSignals - 1
			asSourceFiltered(j) = ""
			' Signals that MakeFullSignal accepts gain the bits of a fixed constant.
			If modSignals.MakeFullSignal(anSigLine(j)) Then anSigLine(j) = anSigLine(j) Or 50331648
		Next

		For j = 0 To nNumSource - 1
			Dim asSplit() As String
			asSplit = asSource(j).Split("|"c)
			If asSplit.Length > 1 Then
				If asSplit.Length - 2 > 0 Then
					asSplit(1) &= " (+" & CStr(asSplit.Length - 2) & ")"
				End If
				' BinarySearch assumes anSigRec is sorted ascending. Voted records missing from
				' the final line leave their source as "".
				nSigRec = Array.BinarySearch(anSigRec, anVotedRec(j))
				If nSigRec >= 0 Then asSourceFiltered(nSigRec) = asSplit(1)
			End If
		Next j
		oSignals.SetVoteLineSource(nPeriodicity, nCompression, nNumVotedSignals, asSourceFiltered)
		Return True

	End Function

	''' <summary>
	''' Scans backward from nSigRec to nSigRec minus the tolerance, floored at 0, and returns the
	''' first order whose signal entry is at that record, or -1. Orders from the trade-plans block
	''' match only at nSigRec itself. With nSigRec 50 and tolerance 3, records 50, 49, 48 and 47 are
	''' checked.
	''' </summary>
	Private Function FindOrder(ByVal nSigRec As Integer, _
							   ByVal nTolerance As Integer, _
							   ByVal aoOrders() As COrderStrategy) As Integer

		Dim i As Integer, j As Integer, k As Integer, nNumOrders As Integer
		If aoOrders Is Nothing Then Return -1

		nNumOrders = aoOrders.Length
		k = Math.Max(0, nSigRec - nTolerance)
		For i = nSigRec To k Step -1

			For j = 0 To nNumOrders - 1
				If (StrComp(aoOrders(j).sSource, CBlockTradePlans.BlockName, CompareMethod.Text) <> 0 _
					Or StrComp(aoOrders(j).sSource, CBlockTradePlans.BlockName, CompareMethod.Text) = 0 _
					And i = nSigRec) _
				And aoOrders(j).nSigEntryRec = i Then
					' success
					Return j
				End If
			Next j
		Next i
		Return -1

	End Function


End Class
End Namespace
