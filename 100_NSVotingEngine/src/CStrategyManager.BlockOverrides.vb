' Loads, saves and edits the settings of a manager that holds several strategies, and answers
' analysis, plotting, stop and order-detail queries by fanning each call out over the strategies
' in mcolStrategies. Settings flow from the profile store into the ranking block (moRanking), the
' voting block (moVote) and two signal flags. The edit dialog writes the flags back and clears
' stored orders when anything changed. Analyze runs each selected strategy, wraps its signals with
' statistics and an expectancy filter, and then votes them into one combined signal set. Members
' that target one strategy look it up by path or UniqueID and delegate to it.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports CallaRo
Imports PelviLix
Imports EvmeRen
Imports PrilaVikStoreAPI
Imports NSNeuralNetwork
Imports BraveLor
Imports NSEditor

Partial Public Class CStrategyManager
	Inherits CStrategyBlockBase
	Implements PelviLix.IStrategyManager

	REM ################### Properties ##########################################
	Public Overrides ReadOnly Property SettingsDate() As Date
		Get
			Dim loStrat As CStrategyMain
			Dim ldDate As Date

			ldDate = mdSettingsDate

			For Each loStrat In mcolStrategies.Values
				If loStrat.SettingsDate > ldDate Then
					ldDate = loStrat.SettingsDate
				End If
			Next loStrat

			Return ldDate
		End Get
	End Property

	''' <summary>
	''' True only when every strategy reports mechanical exits; the first False stops the scan. An
	''' empty collection gives True.
	''' </summary>
	Public Overrides Function MechanicalExits() As Boolean
		Dim lbMech As Boolean
		Dim loStrat As CStrategyMain

		lbMech = True
		For Each loStrat In mcolStrategies.Values
			If loStrat.MechanicalExits() = False Then
				lbMech = False
				Exit For
			End If
		Next loStrat

		Return lbMech
	End Function

	''' <summary>
	''' True as soon as any strategy uses options; an empty collection gives False.
	''' </summary>
	Public Overrides Function UsesOptions() As Boolean
		Dim loStrategy As CStrategyMain

		For Each loStrategy In mcolStrategies.Values
			If loStrategy.UsesOptions = True Then Return True
		Next loStrategy

		Return False
	End Function

	''' <summary>
	''' Short form that passes no database or connection, so the full overload opens its own profile
	''' database and closes it again.
	''' </summary>
	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
		LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
	End Sub
	Public Overloads Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As OleDb.OleDbConnection)
		Dim loIni As CIni
		Dim loStrat As CStrategyMain
		Dim loDB As DAO.Database

		' Any previous results manager is disposed before it is replaced, so a repeated load does
		' not leave the old one open.
		If moResultsMgr IsNot Nothing Then
			moResultsMgr.Dispose()
			moResultsMgr = Nothing
		End If
		moResultsMgr = New CResultsMgr(sResultsPath, msUniqueID, modUtility.goDBResults)

		' The DSS results manager is only disposed and cleared here; it stays Nothing after the
		' load.
		If moResultsMgrDSS IsNot Nothing Then
			moResultsMgrDSS.Dispose()
			moResultsMgrDSS = Nothing
		End If

		' If either the DAO database or the OleDb connection is missing, a database is opened here
		' and closed at the end of the method. A database supplied by the caller is used as is and
		' left open.
		If oDB Is Nothing Or oADOConn Is Nothing Then
			loDB = goDBEngine.OpenDatabase(msProfilePath, False, False, Nothing)
			loIni = New CIni(sProfilePath, msUniqueID, "", loDB)
		Else
			loDB = oDB
			loIni = New CIni(msProfilePath, msUniqueID, "", loDB)
		End If

		CheckVersion(loIni)

		' 1/1/1970 serves as the "never stored" default: a missing ConfigDate is replaced by the
		' current time and written back, so later loads see a real date.
		mdSettingsDate = loIni.LoadData("General", "ConfigDate", #1/1/1970#)
		If mdSettingsDate = #1/1/1970# Then
			mdSettingsDate = Now
			loIni.SaveData("General", "ConfigDate", mdSettingsDate)
		End If

		moRanking.LoadSettings(msProfilePath, sProfilePath, sResultsPath, sStrategyPassWord, loDB, oADOConn)

		moVote.LoadSettings(msProfilePath, msProfilePath, sResultsPath, sStrategyPassWord, loDB, oADOConn)

		mbExitOnReversingSignals = loIni.LoadData("General", "UseReversing", True)
		mbUseReinforcingSignals = loIni.LoadData("General", "UseReinforcing", True)

		' The AI flag is rebuilt on every load: it is set when at least one held strategy passes
		' IsAIStrategy, and the scan stops at the first match.
		mbAIStrategy = False
		If Not mcolStrategies Is Nothing Then
			For Each loStrat In mcolStrategies.Values
				If IsAIStrategy(loStrat.UniqueID) Then
					mbAIStrategy = True
					Exit For
				End If
			Next loStrat
		End If

		loIni.Dispose()
		loIni = Nothing

		If oDB Is Nothing Or oADOConn Is Nothing Then
			loDB.Close()
			loDB = Nothing
		End If

		goProcess.ProcessMajor = ""
	End Sub

	''' <summary>
	''' Ranking and voting blocks save first, then the two signal flags are written under the
	''' General section that LoadSettings reads.
	''' </summary>
	Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
		Dim loIni As CIni

		moRanking.SaveSettings(msProfilePath, bReSave)
		moVote.SaveSettings(msProfilePath, bReSave)

		loIni = New CIni(msProfilePath, msUniqueID)
		loIni.SaveData("General", "UseReversing", mbExitOnReversingSignals)
		loIni.SaveData("General", "UseReinforcing", mbUseReinforcingSignals)
		loIni.Dispose()

		goProcess.ProcessMajor = ""
	End Sub

	''' <summary>
	''' Delegates to EditSettingsEx without a parameter callback.
	''' </summary>
	Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
		Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, delAddBlock)
	End Function
	''' <summary>
	''' A non-empty path edits that single strategy and returns its result. An empty path opens the
	''' manager dialog. The return is True only when the dialog was confirmed and something changed,
	''' because lbOK And lbDirty is False if either is False.
	''' </summary>
	Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
		Dim loStrat As CStrategyMain
		Dim loEditStrat As frmStrategyManager
		Dim lbOK As Boolean
		Dim lbDirty As Boolean
		Dim lbExitOnReversingSignals As Boolean
		Dim lbUseReinforcingSignals As Boolean

		If Len(sStrategyPath) > 0 Then
			If mcolStrategies.Contains(sStrategyPath) = False Then Throw New Exception("EditSettings called with invalid strategy: " & sStrategyPath)
			loStrat = CType(mcolStrategies.Item(sStrategyPath), CStrategyMain)
			Return loStrat.EditSettingsEx(sProfileName, sStrategyPath, delAddParam, delAddBlock)
		Else
			loEditStrat = New frmStrategyManager
			lbDirty = False

			' The ranking and voting controls of the dialog are filled from the current blocks
			' before it is shown, and they are read back only on OK, so Cancel leaves the settings
			' untouched.
			moRanking.InitUI(loEditStrat.ctlBlockSystemRanking1, True, delAddParam)
			moVote.InitUI(loEditStrat.ctlBlockVoting1, True, True, False, Nothing)

			loEditStrat.SetValues(mbExitOnReversingSignals, mbUseReinforcingSignals)

			lbOK = loEditStrat.ShowDialog() = DialogResult.OK
			If lbOK = True Then
				moRanking.GetValuesFromUI(loEditStrat.ctlBlockSystemRanking1)
				moVote.GetValuesFromUI(loEditStrat.ctlBlockVoting1)

				loEditStrat.GetValues(lbExitOnReversingSignals, lbUseReinforcingSignals)
				If lbExitOnReversingSignals <> mbExitOnReversingSignals Then
					mbExitOnReversingSignals = lbExitOnReversingSignals
					lbDirty = True
				End If
				If lbUseReinforcingSignals <> mbUseReinforcingSignals Then
					mbUseReinforcingSignals = lbUseReinforcingSignals
					lbDirty = True
				End If

				' Changes inside the blocks, reported through Me.Dirty, count as well as changes
				' to the two flags.
				lbDirty = lbDirty OrElse Me.Dirty

				' Stored orders for the profile are removed whenever settings changed, so orders
				' built under the old settings are not kept.
				If lbDirty = True Then
					DeleteAllOrdersInternal(sProfileName)
				End If

				' Settings are saved on every OK, even when nothing changed.
				SaveSettings("", False)
			End If

			loEditStrat.Dispose()
			Return lbOK And lbDirty
		End If

	End Function

	''' <summary>
	''' Order rows are deleted from the results database for the whole profile (empty strategy
	''' filter). When the profile also processes DSS, they are deleted from the DSS database for
	''' this manager's UniqueID only. Each COrders is disposed in a Finally block, so a failed
	''' delete still releases it.
	''' </summary>
	Private Sub DeleteAllOrdersInternal(ByVal sProfileName As String)
		Dim loOrders As COrders

		loOrders = New COrders(modUtility.goDBResults)
		Try
			loOrders.DeleteAllOrders(sProfileName, "")
		Finally
			loOrders.Dispose()
		End Try

		If goProfile.ProcessDSS = True Then
			loOrders = New COrders(modUtility.goDBResultsDSS)
			Try
				loOrders.DeleteAllOrders(sProfileName, msUniqueID)
			Finally
				loOrders.Dispose()
			End Try
		End If
	End Sub

	''' <summary>
	''' Only a path held in mcolStrategies is accepted; any other path raises an exception instead
	''' of being ignored.
	''' </summary>
	Public Overrides Sub DeleteSettings(ByVal sPath As String)
		Dim loStrategy As CStrategyMain

		If mcolStrategies.Contains(sPath) = False Then Throw New Exception("DeleteSettings called with invalid strategy: " & sPath)

		loStrategy = CType(mcolStrategies.Item(sPath), CStrategyMain)
		loStrategy.DeleteSettings(sPath)
	End Sub

	Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
		Dim lnNumStratPCs As Integer
		Dim lbStratEnabled As Boolean
		Dim lanStratPeriodicity() As enuPeriodicity
		Dim lanStratCompression() As Short
		Dim loStrategy As CStrategyMain

		' Each strategy first receives the common time frames. Its own stored time frames are then
		' loaded and reapplied, and the result is saved, so a per-strategy setup survives the
		' common update.
		For Each loStrategy In mcolStrategies.Values
			loStrategy.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)

			lnNumStratPCs = LoadStrategyTimeFrames(loStrategy.UniqueID, lbStratEnabled, lanStratPeriodicity, lanStratCompression)
			EnableStrategyTimeframes(loStrategy, lbStratEnabled, lnNumStratPCs, lanStratPeriodicity, lanStratCompression)

			SaveStrategyTimeFrames(loStrategy)
		Next loStrategy

	End Sub

	''' <summary>
	''' The list is cleared and then filled with one nested SortedList per strategy, keyed by
	''' UniqueID. SortedList.Add throws if two strategies share a UniqueID.
	''' </summary>
	Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
		Dim loStrategy As CStrategyMain
		Dim lcolStratList As SortedList

		colList.Clear()

		For Each loStrategy In mcolStrategies.Values
			lcolStratList = New SortedList
			loStrategy.GetParameterList(lcolStratList)
			colList.Add(loStrategy.UniqueID, lcolStratList)
		Next loStrategy

	End Sub
	''' <summary>
	''' Reverses GetParameterList: each strategy whose UniqueID appears as a key gets its nested
	''' list, and strategies without a key keep their parameters.
	''' </summary>
	Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
		Dim loStrategy As CStrategyMain
		Dim lcolStratList As SortedList

		For Each loStrategy In mcolStrategies.Values
			If colList.Contains(loStrategy.UniqueID) = True Then
				lcolStratList = CType(colList.Item(loStrategy.UniqueID), SortedList)
				loStrategy.SetParameters(lcolStratList, bResetTraining)
			End If
		Next loStrategy

	End Sub

	''' <summary>
	''' Same keying as SetParameters: only strategies whose UniqueID is present are pruned.
	''' </summary>
	Public Overrides Sub PruneAI(ByVal colList As SortedList)
		Dim loStrategy As CStrategyMain
		Dim lcolStratList As SortedList

		For Each loStrategy In mcolStrategies.Values
			If colList.Contains(loStrategy.UniqueID) = True Then
				lcolStratList = CType(colList.Item(loStrategy.UniqueID), SortedList)
				loStrategy.PruneAI(lcolStratList)
			End If
		Next loStrategy

	End Sub

	''' <summary>
	''' Forwarded only to the strategy whose UniqueID equals sBaseStrategy, and always with index 0.
	''' </summary>
	Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)

		Dim loStrategy As CStrategyMain

		For Each loStrategy In mcolStrategies.Values
			If loStrategy.UniqueID = sBaseStrategy Then
				loStrategy.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, 0, bSaveSettings)
			End If
		Next loStrategy

	End Sub

	''' <summary>
	''' Only order plots are handled; other plot types return without drawing. An empty id plots the
	''' manager's combined orders. Otherwise the matching strategy plots its own orders, which is
	''' why it receives an empty id.
	''' </summary>
	Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
		Dim loStrategy As CStrategyBlockBase

		If oPlot.PlotType = enuPlotType.PlotTypeOrders Then
			modUtilityMain.goWorld.GetAnalyzeSettings(Nothing, CType(-100, enuPeriodicity), 0, tSettings)
			If Len(sUniqueID) = 0 Then
				PlotOrders(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
			Else
				loStrategy = GetStrategyByUniqueId(sUniqueID)
				If loStrategy Is Nothing Then Exit Sub
				loStrategy.Plot("", sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
			End If
		End If
	End Sub

	''' <summary>
	''' Returns early when there are no signals or no orders for the data's time frame. An empty id
	''' collects the manager's active stops; otherwise the named strategy answers for itself.
	''' </summary>
	Public Overrides Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
		Dim loStrategy As CStrategyBlockBase

		If oSignals Is Nothing Then Exit Sub
		If oSignals.NumOrders(oDP.Periodicity, oDP.Compression) = 0 Then Exit Sub

		If Len(sUniqueId) = 0 Then
			GetActiveStops(sUniqueId, oDP, oSignals, oResult, tSettings, oStopInfo)
		Else
			loStrategy = GetStrategyByUniqueId(sUniqueId)
			If loStrategy Is Nothing Then Exit Sub
			loStrategy.GetCurrentStops("", oDP, oSignals, oResult, tSettings, oStopInfo)
		End If
	End Sub

	''' <summary>
	''' Fills the signal and entry dates, advisor, closest stop and chart template for the order
	''' that is active at the exit record. It returns False when there is no data, no signals or no
	''' orders. 1/1/1970 marks a date that was not found.
	''' </summary>
	Public Overrides Function CurrentOrderDetails(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
		Dim lnIdx, lnIdx2, lnNumSources, lnNumOrders, lnExitRec As Integer
		Dim loOrder() As COrderStrategy
		Dim lasSources() As String
		Dim lloOrder() As COrderStrategy
		Dim lfClosestStop As Single
		Dim lbClosestSet As Boolean
		Dim lbSim As Boolean

		If oDP Is Nothing Then Return False
		If oDP.NumRec <= 0 Then Return False
		If oSignals Is Nothing Then Return False

		dSignalDate = #1/1/1970#
		dEntryDate = #1/1/1970#
		sClosestStop = ""
		fClosestStopLevel = 0

		lnNumSources = oSignals.VotedSignalsSource(nPeriodicity, nCompression, lasSources)
		lnNumOrders = oSignals.GetOrders(nPeriodicity, nCompression, loOrder)
		If lnNumOrders <= 0 Then Return False

		' The orders are copied into a separate array, which is the one scanned below.
		ReDim lloOrder(loOrder.GetLength(0) - 1)
		loOrder.CopyTo(lloOrder, 0)

		' In real-time and simulation modes the reference record is the bar at the current time,
		' and the method fails if no bar matches. Otherwise the last bar is used.
		If goGlobals.Mode = enuMode.modeRealTime OrElse goGlobals.Mode = enuMode.modeSimulation Then
			lnExitRec = oDP.FindRecordByDate(goGlobals.OT_Now())
			If lnExitRec < 0 Then Return False
			lbSim = True
		Else
			lnExitRec = oDP.NumRec - 1
		End If

		For lnIdx = 0 To lloOrder.Length - 1
			If lloOrder(lnIdx).nSigEntryRec > 0 And oDP.NumRec > lloOrder(lnIdx).nSigEntryRec Then
				dSignalDate = oDP.Date(lloOrder(lnIdx).nSigEntryRec)
				' An order signalled on the reference bar with no entry value yet is pending. Its
				' stop is shown as an offset of two ATRs from the open, for example ATR 1.5 gives
				' 3.0, below the open for longs and above it for shorts.
				If lloOrder(lnIdx).nSigEntryRec = lnExitRec And lloOrder(lnIdx).fEntryValue = 0 Then
					If lloOrder(lnIdx).bLong = True Then
						sClosestStop = "Offset Below Open"
						fClosestStopLevel = oDP.ATR(lloOrder(lnIdx).nSigEntryRec) * 2
					Else
						sClosestStop = "Offset Above Open"
						fClosestStopLevel = oDP.ATR(lloOrder(lnIdx).nSigEntryRec) * 2
					End If
					sChartTemplate = StrategyTemplate(oSignals, lloOrder(lnIdx))
					nAdvisor = lloOrder(lnIdx).nADV
					Exit For
				ElseIf lloOrder(lnIdx).nExitRec = lnExitRec Then
					dEntryDate = oDP.Date(lloOrder(lnIdx).nEntryRec)
					nAdvisor = lloOrder(lnIdx).nADV
					sChartTemplate = StrategyTemplate(oSignals, lloOrder(lnIdx))
					' When all stops are executed, the closest active positive stop level is
					' chosen. For a long the highest level wins, for a short the lowest. For
					' example, long stops at 95 and 97 give 97, and short stops at 105 and 103
					' give 103.
					If (lloOrder(lnIdx).nExitExecution And enuSystemStopPoint.ssExecAllStops) = enuSystemStopPoint.ssExecAllStops Then
						If lloOrder(lnIdx).asStops Is Nothing = False Then
							If lloOrder(lnIdx).asStops.Length > 0 Then
								For lnIdx2 = 0 To lloOrder(lnIdx).asStops.Length - 1
									If lloOrder(lnIdx).abStopActive(lnIdx2) = True And lloOrder(lnIdx).afStopLevels(lnIdx2) > 0 Then
										If lbClosestSet = False Then
											lfClosestStop = lloOrder(lnIdx).afStopLevels(lnIdx2)
											sClosestStop = lloOrder(lnIdx).asStops(lnIdx2)
											fClosestStopLevel = lloOrder(lnIdx).afStopLevels(lnIdx2)
											lbClosestSet = True
										Else
											If (lloOrder(lnIdx).bLong = True And lloOrder(lnIdx).afStopLevels(lnIdx2) > lfClosestStop) Or (lloOrder(lnIdx).bLong = False And lloOrder(lnIdx).afStopLevels(lnIdx2) < lfClosestStop) Then
												lfClosestStop = lloOrder(lnIdx).afStopLevels(lnIdx2)
												sClosestStop = lloOrder(lnIdx).asStops(lnIdx2)
												fClosestStopLevel = lloOrder(lnIdx).afStopLevels(lnIdx2)
											End If
										End If
									End If
								Next
							End If
						End If
					Else
						' Otherwise the condition of the last trade-plan step is reported with the
						' order's exit value, or "Unknown" when there is no trade plan.
						If lloOrder(lnIdx).aoOrderTradePlan Is Nothing = False AndAlso lloOrder(lnIdx).aoOrderTradePlan.Length > 0 Then
							sClosestStop = lloOrder(lnIdx).aoOrderTradePlan(lloOrder(lnIdx).aoOrderTradePlan.Length - 1).sCondition
						Else
							sClosestStop = "Unknown"
						End If
						fClosestStopLevel = lloOrder(lnIdx).fExitValue
					End If
					Exit For
				End If

				' In simulation an order signalled in the past but exiting in the future would not
				' yet exist. If the next order is also still in the future, the scan stops with
				' this order's template.
				If lbSim = True Then
					If lloOrder(lnIdx).nExitRec > lnExitRec Then		'exit is in the future, but the signal or entry might not be. 
						If lloOrder(lnIdx).nSigEntryRec <= lnExitRec Then	'signal occured in past. if exit in the future here, we know that the current order wouldn't have occured, so find the next order if it has occured. 
							If loOrder.Length > lnIdx + 1 Then
								If loOrder(lnIdx + 1).nSigEntryRec > lnExitRec Then
									sChartTemplate = StrategyTemplate(oSignals, lloOrder(lnIdx))
									Exit For
								End If
							End If
						End If
					End If
				End If
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' Left click without shift opens the advisor for the clicked record. Shift-click or the right
	''' button probes one strategy's votes and needs a strategy id. A click on a block narrows the
	''' signals to that block before delegating.
	''' </summary>
	Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
		Dim loStrategy As CStrategyBlockBase

		If oSignals Is Nothing Then Exit Sub

		If sBlockID = "" Then
			If nButton = 1 And nShift = 0 Then
				DoAdvisor(oDP, oSignals, oSymbol, nPeriodicity, nCompression, lRec, True)
			ElseIf (nButton = 1 And nShift = 1) Or nButton = 2 Then
				If sStrategyID = "" Then
					MsgBox("The vote probe for multiple strategies is not yet implemented. Please click on the individual strategies vote line.", MsgBoxStyle.Information)
				Else
					loStrategy = GetStrategyByUniqueId(sStrategyID)
					oSignals = oSignals.GetSignals(sStrategyID)
					If loStrategy Is Nothing Then Exit Sub
					loStrategy.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
				End If
			End If
		Else
			loStrategy = GetStrategyByUniqueId(sStrategyID)
			oSignals = oSignals.GetSignals(sBlockID)
			If loStrategy Is Nothing Then Exit Sub
			loStrategy.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
		End If
	End Sub

	Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

	End Sub

	REM ################### Analyze ############################################
	Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
		Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing)
	End Sub
	Public Overloads Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef oSignalsDSS As CVotingSignalsBase)
		Dim i1 As Integer
		Dim idx As Integer
		Dim loPeriod As CPeriod
		Dim loStrategy As CStrategyMain
		Dim bDoAnalyze As Boolean
		Dim lnStrategy As Integer
		Dim loTempSignal As CVotingSignalsBase
		Dim lnOptStart As Integer
		Dim lnOptEnd As Integer
		Dim lnRecalcStart As Integer
		Dim lnRecalcEnd As Integer
		Dim tCopySettings As TypeAnalyzeSettings
		Dim lbOptimized As Boolean
		Dim lbPassZero As Boolean

		loPeriod = New CPeriod(nPeriodicity, nCompression)

		' These four optimisation passes are treated as pass zero. During them every strategy is
		' run regardless of time frame, and no statistics or combined signals are built.
		lbPassZero = tSettings.nPass = enuNeuralNetworkPass.optimize_DE_compute_fitness
		lbPassZero = lbPassZero Or tSettings.nPass = enuNeuralNetworkPass.optimize_DE_train_populations
		lbPassZero = lbPassZero Or tSettings.nPass = enuNeuralNetworkPass.optimize_DE_select_best_population
		lbPassZero = lbPassZero Or tSettings.nPass = enuNeuralNetworkPass.optimize_MT_train_populations

		' Both arrays are sized for every strategy, but only the first lnStrategy entries are
		' filled by the selection loop below.
		Dim strategyCount As Integer = mcolStrategies.count - 1
		Dim strategyInfoArray(strategyCount) As TypeStrategyRun
		Dim strategyInfoArrayForAI(strategyCount) As TypeStrategyRun
		Dim idxStrategy As Integer
		Dim bFilterOK As Boolean
		Dim j As Integer
		Dim laStops() As Short
		Dim laDates() As Short


		For idx = 0 To mcolStrategies.count - 1
			loStrategy = CType(mcolStrategies.GetByIndex(idx), CStrategyMain)

			' Under acAll and under acAllUsing a strategy is always analyzed. Under acSelected it
			' is analyzed only when its UniqueID appears in
			' asStrategies, compared without regard to case.
			Select Case tSettings.nAnalyzedStrategies
				Case enuAnalyzedStrategies.acAll
					bDoAnalyze = True
				Case enuAnalyzedStrategies.acAllUsing
					bDoAnalyze = True
				Case enuAnalyzedStrategies.acSelected
					bDoAnalyze = False
					For j = 0 To tSettings.asStrategies.Length - 1
						If StrComp(tSettings.asStrategies(j), loStrategy.UniqueID, CompareMethod.Text) = 0 Then
							bDoAnalyze = True
							Exit For
						End If
					Next
			End Select

			If bDoAnalyze = True Then
				' A selected strategy runs when this time frame is enabled for it, when it covers
				' all time frames, in pass zero, or when the pass itself is AllTimeframes.
				If loStrategy.TimeframeEnabled(loPeriod.Periodicity, loPeriod.Compression) = True OrElse loStrategy.AllTimeframes = True OrElse lbPassZero = True OrElse tSettings.nPass = enuNeuralNetworkPass.AllTimeframes Then
					strategyInfoArray(lnStrategy).moStrategy = loStrategy
					strategyInfoArrayForAI(lnStrategy).moStrategy = loStrategy

					lnStrategy = lnStrategy + 1
				End If
			End If
		Next

		If lbPassZero = False Then
			CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, lnOptStart, lnOptEnd, lnRecalcStart, lnRecalcEnd)
			' lnRecalcStart is treated as the first record and lnRecalcEnd as a count. For
			' example, start 100 and count 50 on 200 records give the dates of records 100 and
			' 149. If either end falls outside the data, both dates are set to 1/1/1900.
			If lnRecalcStart >= 0 And lnRecalcStart < oDP.NumRec And lnRecalcStart + lnRecalcEnd - 1 >= 0 And lnRecalcStart + lnRecalcEnd - 1 < oDP.NumRec Then
				tSettings.dFTStartDate = oDP.Date(lnRecalcStart)
				tSettings.dFTEndDate = oDP.Date(lnRecalcStart + lnRecalcEnd - 1)
			Else
				tSettings.dFTStartDate = #1/1/1900#
				tSettings.dFTEndDate = #1/1/1900#
			End If

			' i1 is the record at which statistics are taken: either the last bar or the bar found
			' for the stats date.
			If tSettings.bStatsAtLastBar = True Then
				i1 = oDP.NumRec - 1
			Else
				i1 = oDP.FindRecordByDate(tSettings.dStatsDate)
			End If
		End If


		' Settings are restored from this copy before each strategy, so changes one strategy makes
		' through the ByRef settings do not reach the next.
		tCopySettings = tSettings
		For idxStrategy = 0 To lnStrategy - 1
			goProcess.DoEvents(False)
			tSettings = tCopySettings

			' Existing per-strategy signals are reused only for a real-time profile with both
			' dynamic and floating backtests, and the first child is taken when there is one.
			' Otherwise loTempSignal goes into the call empty, as it was cleared at the end of the
			' previous iteration.
			If oSignals Is Nothing = False AndAlso goWorld.IsRTProfile = True AndAlso tSettings.bDynamicBacktest = True AndAlso tSettings.bFloatingBacktest = True AndAlso strategyInfoArray(idxStrategy).moStrategy.UniqueID <> "" Then
				loTempSignal = oSignals.GetSignals(strategyInfoArray(idxStrategy).moStrategy.UniqueID)
				If loTempSignal Is Nothing = False Then
					If loTempSignal.NumChildSignals > 0 Then
						loTempSignal = loTempSignal.ChildSignals(0)
					End If
				End If
			End If
			strategyInfoArray(idxStrategy).moStrategy.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, loTempSignal, laStops, laDates)

			If lbPassZero = False Then
				' The strategy's signals, read back from the call, are wrapped in a new one-child
				' signal set named after the strategy, so they can sit one level below the
				' combined result.
				strategyInfoArray(idxStrategy).moSignals = New CVotingSignals(strategyInfoArray(idxStrategy).moStrategy.UniqueID, loTempSignal.HasVote, loTempSignal.HasTracks, loTempSignal.HasFilters, 1)

				'drill down
				loTempSignal.CalcVotedStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, i1, lnOptStart, lnOptEnd, lnRecalcStart, lnRecalcEnd, False, tSettings)

				'duplicate the signals to move it up a level
				loTempSignal.CopyTo(strategyInfoArray(idxStrategy).moSignals, True, True, True)

				' Statistics on the wrapper are recomputed after the expectancy filter accepts the
				' orders, and again when market state is on.
				bFilterOK = FilterOrdersByExpectancy(CType(strategyInfoArray(idxStrategy).moStrategy, CStrategyMain).StrategyPath, strategyInfoArray(idxStrategy).moSignals, oDP.NumRec, nPeriodicity, nCompression, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear)
				If bFilterOK = True Then
					strategyInfoArray(idxStrategy).moSignals.CalcVotedStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, i1, lnOptStart, lnOptEnd, lnRecalcStart, lnRecalcEnd, False, tSettings)
				End If

				If mbMarketState = True Then
					strategyInfoArray(idxStrategy).moSignals.CalcVotedStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, i1, lnOptStart, lnOptEnd, lnRecalcStart, lnRecalcEnd, False, tSettings)
				End If

				' The original signals become child 0 of the wrapper, and the reference is cleared
				' so the next strategy starts without it.
				strategyInfoArray(idxStrategy).moSignals.ChildSignals(0) = loTempSignal
				loTempSignal = Nothing

				' Records whether any strategy optimised; this is written back after voting,
				' because tSettings is restored before each strategy.
				lbOptimized = lbOptimized Or tSettings.bOptimized
			End If

		Next idxStrategy
		' If any selected strategy has no wrapped signals, which is the case for every strategy in
		' pass zero, the method returns without building combined signals.
		For idxStrategy = 0 To lnStrategy - 1
			If strategyInfoArray(idxStrategy).moSignals Is Nothing Then
				Exit Sub
			End If
		Next idxStrategy

		If lbPassZero = False Then
			' The combined signal set has one slot per analysed strategy and carries the symbol
			' details of the data.
			oSignals = New CVotingSignals("", True, False, False, lnStrategy)
			With oSignals
				.SetSymbol(oDP.Symbol)
				.SetCountry(oDP.Country)
				.SetExchange(oDP.Exchange)
				.SetSymbolType(oDP.SymbolType)
			End With

			oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, 0)

			' With no strategy selected, statistics are calculated on the empty vote line and the
			' method returns without setting the optimised flag.
			If lnStrategy = 0 Then
				oSignals.CalcVotedStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, i1, lnOptStart, lnOptEnd, lnRecalcStart, lnRecalcEnd, True, tSettings)
				Exit Sub
			Else
				' The per-strategy wrappers are voted into the combined signals, and the final
				' statistics are then taken on the result.
				VoteStrategiesClassic(strategyInfoArray, lnStrategy, oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals)
			End If

			oSignals.CalcVotedStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, i1, lnOptStart, lnOptEnd, lnRecalcStart, lnRecalcEnd, True, tSettings)
			tSettings.bOptimized = lbOptimized
		End If

		Return
	End Sub

End Class
