Imports CallaRo
Imports QuariRex
Imports GartaRa
Imports PelviLix
Imports LanbeRa.modTradePlanEngine
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Partial Public Class ctlOptionFinder
	Inherits CallaRo.ctlBase
#Region "Initialization"
	Friend Sub Initialize(ByVal oTradePlanManager As ITradePlanManager, ByVal oOTUtility As IOTUtility, ByVal oDP As CallaRo.CNSDPBase, ByVal oGraph As CallaRo.IOTGraph, ByVal sSelectedPlan As String, ByVal fInitialQuantity As Single, ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport)
		Dim oIni As CIni = New CIni(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())
		Dim oIniProfile As CIni = New CIni(CDBUtils.ProfileDBPath(oOTUtility.ProfileName), CDBUtils.INITableName())

		' Finally clears mbInit even if a step throws, so the flag cannot stay set after a failed
		' load.
		mbInit = True

		Try
			'init data
			InitPlanData()
			InitPositionsData()
			InitPricesData()

			InitPlanGrid(oIni)
			InitPositionsGrid(oIni)
			InitPriceGrid(oIni)

			'populate the rank by list
			For Each nRankBy As IOptionSearchSettings.enuOptionSearchObjective In [Enum].GetValues(GetType(IOptionSearchSettings.enuOptionSearchObjective))
				' Items are added in enum order, so a combo index lines up with the enum's
				' declared order.
				cmbRankBy.Items.Add(COptionFinder.RankByToShortString(nRankBy))
			Next

			'the intial quantity should be at least one contract
			If fInitialQuantity < 100 Then fInitialQuantity = 100

			moTradePlanManager = oTradePlanManager
			moOTUtility = oOTUtility
			moOrderSupport = oOrderSupport

			moDP = oDP
			moGraph = oGraph
			moTradePlan = oTradePlan

			' This rounds to the nearest multiple of 100, not to two decimals. For example, 250
			' gives CInt(2.5) = 2 (banker's rounding), so 200; 350 gives 4, so 400; 149 gives 1,
			' so 100.
			mfInitialQuantity = Fix(CInt(0.01F * fInitialQuantity) / 0.01F)     'round it to two decimal places

			mlistTemplates = moTradePlanManager.Templates(ITradePlanTemplate.enuTemplateTarget.Options)
			moSettings = New COptionFinderSettings

			'set up the default sort
			moPlansSort = New CCustomSort()
			moPositionsSort = New CCustomSort()

			'set up the trade size calculations
			moTradeSize = New CTradeSize(moDP.GetSymbolObject(), moDP.Date(moDP.NumRec - 1), moDP.Close(moDP.NumRec - 1), 0, moOrderSupport, moOTUtility.ProfileName, True)
			moTradeSize.UpdateAccount(modUtilityMain.goBrokerManager.DefaultBroker.DefaultAccount.AccountName)
			mtTradeSizeParams = moTradeSize.LoadParameters(oIniProfile, "OptionAllocationControl", moDP)

			' The floor is applied again after rounding, so the quantity is still at least one
			' 100-share contract.
			If mfInitialQuantity < 100 Then mfInitialQuantity = 100

			'load up the settings and templates
			moSettings.Load(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())
			LoadTemplates(mlistTemplates)

			'intialize the test...
			LoadUISettings(oIni)

			oIni.Dispose()
			oIniProfile.Dispose()

			'turn off IV for now
			moDP.GetDPCalculation(enuDPCalculationType.IVCalc, enuTerm.enuTermMedium, Nothing).ParameterValue(0) = 0
			moSettings.IVMultiplier = 0

			'default checkbox value
			Me.chkApplyFilters.Checked = moSettings.DefaultApplyFilters

			'reset the template positions to the default
			SelectTemplate(sSelectedPlan, False)

			Me.ctlVolatilitySlider.Initialize(Me.moDP, moOTUtility)
			UpdateLossLevel(True)

			If moTradePlan.Started Then
				' mcolAllPositions must be set before ctlOptionChain.Initialize below, which
				' receives it. Its count fixes where new positions begin in GetPlan.
				mcolAllPositions = CTradePlanUtils.GetPositionInfo(moTradePlan, moDP)
				mnNumOpenPositions = mcolAllPositions.Count

				For nIndex As Integer = 0 To mnNumOpenPositions - 1
					mcolAllPositions(nIndex).Open = True
				Next

				'initial plans exist... load them
				mbOpenPositions = oTradePlan.Started

				Me.tabOptionAreas.TabPages.RemoveAt(0)
				' Passing Nothing refreshes the chain selection state with no contract chosen.
				ctlOptionChain_SelectedContract(Nothing)
			End If

			Me.ctlOptionChain.Initialize(oDP, oDP.NumRec - 1, False, 0, Nothing, mcolAllPositions)
			lblChainLastUpdated.Text = oDP.OptionData.LastUpdated.ToString
			' FindSystemTimeZoneById throws if the Eastern zone ID is not registered on the
			' machine. The Windows "Eastern Standard Time" zone also covers daylight time.
			lblChainLastChange.Text = TimeZoneInfo.ConvertTime(oDP.OptionData.MostRecentQuoteTime, TimeZoneInfo.FindSystemTimeZoneById("Eastern Standard Time"), TimeZoneInfo.Local).ToString

			If Not modTradePlanEngine.goSecurity.AuthorizedOptionsModule2 Then
				Me.fraInitialTarget.Visible = False
				Me.cmdMarginCalculator.Visible = False
			End If

			'see if we need to remove the graph (if not authorized)
			If modTradePlanEngine.goSecurity.AuthorizedOptionsModule3 Then
				InitVolatilityViewer()
			Else
				Dim nGraphTab As Integer = If(moTradePlan.Started, 1, 2)
				If Me.tabOptionAreas.TabPages.Count > nGraphTab Then

					' This index counts the pages as they are now. If the first page was removed
					' above for a started plan, the graph page has moved down to index 1.
					Me.tabOptionAreas.TabPages.RemoveAt(nGraphTab)
				End If
			End If

			'if we are running with a chart make the default target type at expiration,
			'otherwise pick the expiration
			If Not moGraph Is Nothing Then
				Me.optExpiration.Checked = True
			Else
				Me.optExpiration.Checked = True
			End If
		Finally
			mbInit = False
		End Try
	End Sub
#End Region
#Region "Option Chain"
	Public Sub InitOptionChain()
		Me.ctlOptionChain.Initialize(moDP, moDP.NumRec - 1, False, 0, Nothing, mcolAllPositions)
		lblChainLastUpdated.Text = moDP.OptionData.LastUpdated.ToString
		lblChainLastChange.Text = TimeZoneInfo.ConvertTime(moDP.OptionData.MostRecentQuoteTime, TimeZoneInfo.FindSystemTimeZoneById("Eastern Standard Time"), TimeZoneInfo.Local).ToString

	End Sub
#End Region
#Region "Public Methods"
	''' <summary>
	''' refresh the chain. Initial doesn't try to keep it's place, soft does
	''' </summary>
	''' <param name="bSoftRefresh"></param>
	Public Sub RefreshChain(ByVal bSoftRefresh As Boolean)
		Me.ctlOptionChain.RefreshChain(moDP.OptionData.MostRecentQuoteTime, mcolAllPositions, bSoftRefresh)
		lblChainLastUpdated.Text = moDP.OptionData.LastUpdated.ToString
		lblChainLastChange.Text = TimeZoneInfo.ConvertTime(moDP.OptionData.MostRecentQuoteTime, TimeZoneInfo.FindSystemTimeZoneById("Eastern Standard Time"), TimeZoneInfo.Local).ToString

	End Sub

	''' <summary>
	''' This is called when the chain doesn't change--but the quotes times have been updated
	''' </summary>
	Public Sub RefreshChainUpdateTime()
		lblChainLastUpdated.Text = moDP.OptionData.LastUpdated.ToString
		lblChainLastChange.Text = TimeZoneInfo.ConvertTime(moDP.OptionData.MostRecentQuoteTime, TimeZoneInfo.FindSystemTimeZoneById("Eastern Standard Time"), TimeZoneInfo.Local).ToString
	End Sub
	Public Sub Terminate(ByVal oIni As PelviLix.CIni)
		' UI settings are saved before the sort objects are disposed. Either sort may be Nothing
		' if Initialize failed early.
		SaveUISettings(oIni)

		'release sort resources
		If Not moPlansSort Is Nothing Then moPlansSort.Dispose()
		If Not moPositionsSort Is Nothing Then moPositionsSort.Dispose()
	End Sub
	Public Sub RunFinder(ByVal bAutoDirection As Boolean, ByVal nDirection As IOptionFinderSettings.enuOptionFinderDirection)
		Dim oFinder As New COptionFinder(moTradePlanManager, moDP)
		Dim listTemplates As New List(Of ITradePlanTemplate)
		Dim dv As New DataView(mdtPlans)

		' The check happens before the Try, so a rejected reentrant call leaves the running flag
		' untouched. The Finally below always clears it after a real run.
		If mbRunningFinder Then Exit Sub
		mbRunningFinder = True

		CallaRo.modMain.goMouse.Busy()
		Try
			EnableFinderUI(True)
			mbAutoDirection = bAutoDirection
			mnDirection = nDirection

			Dim nLastRec As Integer = CTradePlanUtils.GetLastRec(moDP)

			InitGraph(moGraph, moSettings.TargetType)       'reset the graph

			If ValidateControls() Then
				If moSettings.Dirty Then moSettings.Save(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())

				Dim sSelectedTemplate As String = ""

				If Not chkAutoSelect.Checked Then sSelectedTemplate = GetSelectedTemplate()
				For Each oTemplate As ITradePlanTemplate In mlistTemplates
					'figure out if this is selected to run
					dv.RowFilter = "[Template] = '" & modDBUtils.SQLFixup(oTemplate.TemplateName) & "'"
					If dv.Count > 0 Then
						If CBool(dv(0).Item("Test")) Then listTemplates.Add(oTemplate)
					End If
				Next

				'get the current target points
				Dim afTargetPoints() As PointF = Nothing
				If Not moGraph Is Nothing Then afTargetPoints = CType(moGraph.GetProperties(CShort(-ITarget.enuTargetProperty.Points)), PointF())

				'get the direction
				If mbAutoDirection Then
					mnDirection = COptionFinder.GetDirection(afTargetPoints, moDP, moSettings, nLastRec)
				End If

				Dim bUseFixedTradeSize As Boolean
				Dim dTradeSizeParam As Double

				' The method name is matched case-insensitively. An unknown name leaves
				' dTradeSizeParam at 0 and fixed size off. For example, PercentOfEquity 5 with
				' equity 40000 gives 2000.
				Select Case mtTradeSizeParams.sVTSelectedMethod.ToUpper
					Case "FixedTradeSize".ToUpper
						bUseFixedTradeSize = True
						dTradeSizeParam = mtTradeSizeParams.dFixedTradeSize
					Case "FixedAmount".ToUpper
						dTradeSizeParam = mtTradeSizeParams.dFixedAmount
					Case "PercentOfequity".ToUpper
						dTradeSizeParam = mtTradeSizeParams.dPercentOfEQuity / 100 * modUtilityMain.goBrokerManager.DefaultBroker.DefaultAccount.CurrentEquity
					Case Else
						'do nothing
				End Select

				Dim ptParent As IntPtr
				' A control hosted without a parent form passes a zero handle to the finder.
				If Me.ParentForm Is Nothing Then ptParent = IntPtr.Zero Else ptParent = Me.ParentForm.Handle
				mlistResults = oFinder.Find(listTemplates, moSettings, afTargetPoints, mnDirection, mfInitialQuantity, bUseFixedTradeSize, dTradeSizeParam, ptParent)

				LoadPositions(mlistResults)
				RankResults()

				If Not chkAutoSelect.Checked Then
					' This restores the template that was selected before the run. With
					' auto-select on, the first row in ranked order is chosen instead.
					SelectTemplate(sSelectedTemplate, True)
				Else
					tdbPlans.SelectedRows.Clear()
					moGridPlans.SelectRow(0)
				End If

				UpdatePositionGridRowSize()
			End If
		Finally

			CallaRo.modMain.goMouse.Done()

			mbRunningFinder = False
		End Try
	End Sub

	Public Sub EnableFinderUI(ByVal bEnable As Boolean)
		cmdTrade.Enabled = bEnable
		cmdTradePlan.Enabled = bEnable

		tdbPlans.Refresh()
		tdbPositions.Refresh()
	End Sub

	Public Sub RecalcRisk()
		'always save the profile
		CallaRo.modMain.goMouse.Busy()

		Try
			If moSettings.Dirty Then moSettings.Save(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())

			' Trade buttons stay disabled after a risk recalculation. Only RunFinder enables them.
			EnableFinderUI(False)

			moGridPositions_SelectionChanged()
		Finally
			CallaRo.modMain.goMouse.Done()
		End Try
	End Sub

	Public Function GetPlan(ByRef bCopyLong As Boolean) As ITradePlan
		Dim oResult As COptionFinderResult
		Dim oPlan As ITradePlan
		Dim oStep As ITradeStep
		Dim oPosition As CPositionInfo
		Dim oCondition As ITradeCondition
		Dim oOrder As ITradePlanOrder
		Dim bUseWeeklyOptions As Boolean

		Dim nLastRec As Integer = CTradePlanUtils.GetLastRec(moDP)
		Dim bITM As Boolean
		Dim nOptionExpiration As Integer
		Dim nOptionExpirationOffset As Integer
		Dim nStartPosition As Integer
		Dim nEndPosition As Integer
		Dim bMultiLegOrder As Boolean           'tracks if the current step is a multi-leg step

		If nLastRec < 0 Then Return Nothing

		oResult = GetSelectedResult()

		' With no positions list, oPlan stays Nothing and a fresh plan is built below, and
		' bCopyLong is left as the caller passed it.
		If mcolAllPositions Is Nothing Then
			'do nothing

		Else
			'specify the order that we are trying to do.  If it is an initial plan they we get lists going long and/or short
			If Not oResult Is Nothing Then
				If oResult.LongPlan Then
					oPlan = moTradePlanManager.CloneTradePlan(oResult.Template.LongPlan)
				Else
					oPlan = moTradePlanManager.CloneTradePlan(oResult.Template.ShortPlan)
				End If

				'ok, clean the plan up to remove any junk (namely original orders)
				'and start the building process
				If Not oPlan Is Nothing Then
					'this option condition may have orders for the multi-leg flag.  save that
					If oPlan.Steps(oPlan.CurrentStep).Conditions.Count > 0 Then
						oCondition = oPlan.Steps(oPlan.CurrentStep).Conditions(0)
						bMultiLegOrder = oCondition.MultiLegOrder
						oCondition = Nothing
					End If

					'clear all the steps... we are going to add in just what we need
					oPlan.Steps.Clear()
					oStep = New CTradeStep
					oPlan.Steps.Add(oStep)
				End If
			Else
				'ok, we are adding positions to plan (the plan is not null)
				'add it here
				If Not moTradePlan Is Nothing AndAlso moTradePlan.Started Then
					'clone it first
					oPlan = moTradePlanManager.CloneTradePlan(moTradePlan)

					'clear the condition
					If oPlan.Steps.Count > 0 Then
						oStep = oPlan.Steps(oPlan.CurrentStep)

						oStep.Conditions.Clear()
					Else
						'there isn't one....add a new step
						oStep = New CTradeStep
						oPlan.Steps.Add(oStep)
					End If
				End If
			End If

			'don't copy the long side...it is meaningless here
			bCopyLong = False
		End If

		If oPlan Is Nothing Then
			oPlan = New CTradePlan
			oPlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.Options

			oStep = New CTradeStep
			oPlan.Steps.Add(oStep)
		End If

		oPlan.Symbol = moDP.Symbol
		oPlan.Country = moDP.Country
		oPlan.Exchange = moDP.Exchange
		oPlan.SymbolType = moDP.SymbolType
		oPlan.Periodicity = moDP.Periodicity
		oPlan.Compression = moDP.Compression
		oPlan.InitialQuantity = mfInitialQuantity

		'set up "always" condition orders to get the plan going
		oCondition = New CTradeCondition
		oCondition.ConditionType = ITradeCondition.enuConditionType.Always
		oCondition.VirtualType = -1

		If mnNewPositions > 0 Then
			'transfer multi-leg order flag
			If bMultiLegOrder Then
				oCondition.MultiLegOrder = bMultiLegOrder
				oCondition.MultiLegOrderType = IOrder.enuOrderType.Market
				oCondition.MultiLegOrderTIF = IOrder.enuTimeInForce.GTC
			End If

			'ok, use the new property of mcolAllPositions to pick up the positions
			'is there an orginal position thrown in?  If so, jump over those
			'positions as they are only in there to help the user decide
			If mbOpenPositions Then
				' The first mnNumOpenPositions entries are the positions already held, marked open
				' in Initialize. Starting after them keeps them from being ordered again.
				nStartPosition = mnNumOpenPositions
			End If

			' The loop runs only to RowCount - 2, so the last price-grid row never becomes an
			' order. Indexes into mcolAllPositions are taken as matching the price-grid rows.
			nEndPosition = CType(tdbPrices, C1.Win.C1TrueDBGrid.BaseGrid.Frame).RowCount - 1

			For nIndex As Integer = nStartPosition To nEndPosition - 1
				oOrder = New CTradePlanOrder
				oOrder.OrderType = IOrder.enuOrderType.Market
				oOrder.OrderTIF = IOrder.enuTimeInForce.GTC
				oOrder.OrderRoute = COrderUtils.DefaultRoute

				Select Case mcolAllPositions(nIndex).SymbolType
					Case enuSymbolType.StockOption
						If Not mcolAllPositions(nIndex).Contract.Call Then
							oOrder.OrderClass = IOrder.enuOrderClass.OptionPut
						Else
							oOrder.OrderClass = IOrder.enuOrderClass.OptionCall
						End If

						oOrder.OptionContract = mcolAllPositions(nIndex).Contract
						If GetGenericTradePlanSettings(oOrder.OptionContract, moDP, CTradePlanUtils.GetLastRec(moDP), bITM, nOptionExpiration, nOptionExpirationOffset, bUseWeeklyOptions) Then
							oOrder.OptionITM = bITM
							oOrder.OptionRoll = 0
							oOrder.OptionExpiration = nOptionExpiration
							oOrder.OptionOffsetAmount = nOptionExpirationOffset
							oOrder.UseWeeklyOptions = bUseWeeklyOptions
						End If

					Case Else
						oOrder.OrderClass = IOrder.enuOrderClass.PositionExit
				End Select

				'quantity computed correctly and normalized...just add in.  Do stop placement here...
				If mcolAllPositions(nIndex).Quantity > 0 Then
					oOrder.OrderAction = IOrder.enuOrderAction.Buy
				Else
					oOrder.OrderAction = IOrder.enuOrderAction.Sell
				End If

				'if we want to be cute, we can figure if the stop is in the first step, it needs to go in as
				'stop initial.  Otherwise, we place it as a regular stop order.
				Dim nQuantity As Single = Math.Abs(mcolAllPositions(nIndex).Quantity)

				'first we adjust the quantity back to the nearest percenage
				If oPlan.InitialQuantity <> 0 Then
					' Single arithmetic can truncate one share short. For example, 100 of 300
					' gives 33.333%, and 33.333 / 100 * 300 = 99.99, which Fix cuts to 99. The
					' loop below adds 0.01% until Fix gives back at least the position size
					' (33.343% gives 100).
					oOrder.QuantityPercent = nQuantity / oPlan.InitialQuantity * 100
					Dim fQuantity As Single = Fix(oOrder.QuantityPercent / 100 * oPlan.InitialQuantity)

					'now reajust it
					While fQuantity < nQuantity
						oOrder.QuantityPercent += 0.01F
						fQuantity = Fix(oOrder.QuantityPercent / 100 * oPlan.InitialQuantity)
					End While
				End If

				'add the order
				oCondition.Orders.Add(oOrder)
			Next
		Else
			If mcolAllPositions Is Nothing Then Return Nothing
			'we are simply adjusting

			For Each oPosition In mcolAllPositions
				oOrder = New CTradePlanOrder
				oOrder.OrderType = IOrder.enuOrderType.Market
				oOrder.OrderTIF = IOrder.enuTimeInForce.GTC

				'set the order action...this is computed.
				If oPosition.Quantity > 0 Then
					oOrder.OrderAction = IOrder.enuOrderAction.Buy
				Else
					'it is normally sell
					oOrder.OrderAction = IOrder.enuOrderAction.Sell
				End If

				oOrder.OrderClass = oPosition.OrderClass

				If oOrder.OrderClass = IOrder.enuOrderClass.OptionCall OrElse oOrder.OrderClass = IOrder.enuOrderClass.OptionPut Then
					If GetGenericTradePlanSettings(oPosition.Contract, moDP, nLastRec, bITM, nOptionExpiration, nOptionExpirationOffset, bUseWeeklyOptions) Then
						oOrder.OptionITM = bITM
						oOrder.OptionRoll = 0
						oOrder.OptionExpiration = nOptionExpiration
						oOrder.OptionOffsetAmount = nOptionExpirationOffset
						oOrder.UseWeeklyOptions = bUseWeeklyOptions
					End If
					oOrder.OptionContract = oPosition.Contract
				Else
					' The ratio is scaled without truncation. For
					' example, 150 of 100 gives 150%, and a negative quantity
					' gives a negative percent. Option orders in this branch get no
					' QuantityPercent at all.
					oOrder.QuantityPercent = oPosition.Quantity / oPlan.InitialQuantity * 100
				End If

				'quantity computed correctly.  We have to compute the stop placement later
				'add the order
				oCondition.Orders.Add(oOrder)
			Next
		End If

		'add the condition
		'if we are trying to add positions we are hooking it into the end of plan (right now)
		oStep.Conditions.Add(oCondition)

		'now, find a new step to go to. 
		'the next step should be the first step after the current step
		oPlan.IdentifyLegs()
		Dim nStep As Integer
		Dim nNextStepIndex As Integer = -1

		For nStep = oPlan.CurrentStep + 1 To oPlan.Steps.Count - 1
			oStep = oPlan.Steps(nStep)
			If oStep.Conditions.Count <= 0 Then
				nNextStepIndex = nStep
				Exit For
			End If
		Next

		' The search starts after CurrentStep. When no empty step is found, a new empty step is
		' appended and the condition jumps to it.
		If nNextStepIndex <= 0 Then
			oStep = New CTradeStep
			oPlan.Steps.Add(oStep)
			nNextStepIndex = oPlan.Steps.Count - 1
		End If

		'hook up condition
		oCondition.NextStep = nNextStepIndex

		Return oPlan
	End Function

	Public Function GetProfitLossStats(ByRef fProfitLevel As Single, ByRef fLossLevel1 As Single, ByRef fLossLevel2 As Single, ByRef fHighestRiskLossLevel As Single, ByRef fCommissions As Single, ByRef colPositions As List(Of CPositionInfo), ByRef afTargetPoints() As PointF, ByRef bLongSide As Boolean, ByRef dMultiplierDate As Date, ByRef oSettings As IOptionFinderSettings) As Boolean

		Dim oResult As COptionFinderResult
		Dim afPoints() As PointF
		Dim nLastRec As Integer
		Dim oDP As CNSDPBase
		Dim bLimitOptionRiskLossLevels As Boolean
		Dim oIndicator As New CIndicatorLib

		' In test mode, the loss levels passed to BuildResult are not limited.
		bLimitOptionRiskLossLevels = (modUtilityMain.goGlobals.Mode <> enuMode.Test)                'don't send actual loss levels if in test

		nLastRec = CTradePlanUtils.GetLastRec(moDP)
		If nLastRec < 0 Then Return False

		If Not moGraph Is Nothing Then afPoints = CType(moGraph.GetProperties(CShort(-ITarget.enuTargetProperty.Points)), PointF())

		afTargetPoints = COptionFinder.GetTargetPoints(True, moDP, Me.moSettings, afPoints, nLastRec, GetUserDirection(), False)

		If afTargetPoints Is Nothing Then
			'do nothing
		Else
			' Only 1 or 9 target points set loss levels: one point sets level 1, nine set both.
			' Any other count leaves the ByRef values as the caller passed them.
			If afTargetPoints.Length = 1 Then
				fLossLevel1 = CType(moSettings.AdjustedLossAmount1, Single)
			ElseIf afTargetPoints.Length = 9 Then
				fLossLevel1 = CType(moSettings.AdjustedLossAmount1, Single)
				fLossLevel2 = CType(moSettings.AdjustedLossAmount2, Single)
			End If
		End If

		bLongSide = True
		Dim oCurrentPlan As ITradePlan = moTradePlanManager.ActiveTradePlan(modUtilityMain.goBrokerManager.DefaultBroker.DefaultAccount.AccountName, moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)
		If Not oCurrentPlan Is Nothing Then
			bLongSide = oCurrentPlan.LongSide
		End If

		'if we have a trading plan in progress, compute a new selection
		If Not mcolAllPositions Is Nothing Then
			'assume long vs. short plan selection must take place
			'find the approximate spot in the first stage from the beginning
			oDP = moDP.GetDP(enuDPConfirmation.None, enuPeriodicity.SingleDay, 1)

			'get the new finder results and save the new positions and quantities back off to our 
			'positions stuff, draw the results
			oResult = COptionFinder.BuildResult(moTradePlanManager.TradePlanTemplate("Custom"), oDP, moDP, moSettings, afPoints, mcolAllPositions, bLimitOptionRiskLossLevels)
			If oResult Is Nothing Then Return False

			' Commissions are reported as zero on this path.
			fCommissions = 0

			fProfitLevel = oResult.ProfitLevel
			fHighestRiskLossLevel = oResult.LossLevel

			colPositions = mcolAllPositions
			bLongSide = oResult.IsLongBias

			dMultiplierDate = oResult.MultiplierDate
		End If

		oSettings = moSettings
		Return True
	End Function

	''' <summary>
	''' Adjust the loss level and move the target
	''' </summary>
	''' <param name="fLossLevel"></param>
	Public Sub AdjustLossLevel(ByVal nIndex As Integer, ByVal fLossLevel As Single)
		Dim afPoints() As PointF
		Dim nLastRec As Integer
		Dim afTargetPoints() As PointF

		nLastRec = CTradePlanUtils.GetLastRec(moDP)
		If nLastRec < 0 Then Exit Sub

		' A zero or negative loss level is raised to one tick, so a level is never non-positive.
		If fLossLevel <= 0 Then fLossLevel = CType(moDP.TickSize, Single)

		If moSettings Is Nothing Then
		Else
			If Not moGraph Is Nothing Then afPoints = CType(moGraph.GetProperties(CShort(-ITarget.enuTargetProperty.Points)), PointF())

			afTargetPoints = COptionFinder.GetTargetPoints(True, moDP, Me.moSettings, afPoints, nLastRec, GetUserDirection(), False)

			' Only indexes 0 and 1 are stored. Any other index changes nothing.
			Select Case nIndex
				Case 0
					moSettings.AdjustedLossAmount1 = fLossLevel
				Case 1
					moSettings.AdjustedLossAmount2 = fLossLevel
			End Select
		End If
	End Sub

	''' <summary>
	''' Selects a specific template.
	''' </summary>
	''' <param name="sTemplate">Template to select</param>
	Public Sub SelectTemplate(ByVal sTemplate As String, ByVal bForceSelection As Boolean)
		tdbPlans.SelectedRows.Clear()

		If Not sTemplate Is Nothing AndAlso sTemplate.Length > 0 Then
			Dim oDR As DataRowView

			For nIndex As Integer = 0 To mdvPlans.Count - 1
				oDR = mdvPlans.Item(nIndex)
				' The match ignores case and stops at the first matching row. With no match and
				' bForceSelection off, nothing stays selected.
				If StrComp(CStr(oDR.Item("Template")), sTemplate, CompareMethod.Text) = 0 Then
					moGridPlans.SelectRow(nIndex)
					Exit Sub
				End If
			Next
		End If

		'nothing was selected....should we force selection?  If so, select the first
		'record in the grid
		If bForceSelection Then moGridPlans.SelectRow(0)
	End Sub

	Public Sub GetSymbolPC(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As CallaRo.enuSymbolType, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)
		With moDP
			sSymbol = .Symbol
			sCountry = .Country
			sExchange = .Exchange
			nSymbolType = .SymbolType

			nPeriodicity = .Periodicity
			nCompression = .Compression
		End With
	End Sub

	Public Function SymbolMatch(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) As Boolean
		Dim bMatch As Boolean

		With moDP
			' String.CompareTo is case-sensitive and culture-aware. All four parts must match.
			bMatch = .Symbol.CompareTo(sSymbol) = 0
			bMatch = bMatch And .Country.CompareTo(sCountry) = 0
			bMatch = bMatch And .Exchange.CompareTo(sExchange) = 0
			bMatch = bMatch And CType(.SymbolType, System.Enum).CompareTo(nSymbolType) = 0
		End With

		Return bMatch
	End Function

	Public Function SymbolPCMatch(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
		Dim bMatch As Boolean = SymbolMatch(sSymbol, sCountry, sExchange, nSymbolType)

		With moDP
			' Periodicity and compression are checked only after the symbol parts match.
			bMatch = bMatch AndAlso CType(.Periodicity, System.Enum).CompareTo(nPeriodicity) = 0
			bMatch = bMatch AndAlso .Compression.CompareTo(nCompression) = 0
		End With

		Return bMatch
	End Function
#End Region
#Region "Public Properties"
	Public ReadOnly Property Symbol() As String
		Get
			Return moDP.Symbol
		End Get
	End Property

	Public ReadOnly Property Country() As String
		Get
			Return moDP.Country
		End Get
	End Property

	Public ReadOnly Property Exchange() As String
		Get
			Return moDP.Exchange
		End Get
	End Property

	Public ReadOnly Property SymbolType() As enuSymbolType
		Get
			Return moDP.SymbolType
		End Get
	End Property

	Public ReadOnly Property AutoDirection() As Boolean
		Get
			Return mbAutoDirection
		End Get
	End Property

	Public ReadOnly Property Direction() As IOptionFinderSettings.enuOptionFinderDirection
		Get
			Return mnDirection
		End Get
	End Property

	Public ReadOnly Property CurrentRecord() As Integer
		Get
			Return CTradePlanUtils.GetLastRec(moDP)
		End Get
	End Property

	Public Property UpdatingGraph() As Boolean
		Get
			Return mbUpdatingGraph
		End Get
		Set(ByVal Value As Boolean)
			mbUpdatingGraph = Value
		End Set
	End Property

	Public Property UpdatingLossLevel() As Boolean
		Get
			Return mbUpdatingLossLevel
		End Get
		Set(ByVal Value As Boolean)
			mbUpdatingLossLevel = Value
		End Set
	End Property

	Public Property Graph() As CallaRo.IOTGraph
		Get
			Return moGraph
		End Get
		Set(ByVal Value As CallaRo.IOTGraph)
			moGraph = Value
			If Not Value Is Nothing Then
				' A newly attached chart disables the trade buttons until the finder runs again.
				EnableFinderUI(False)

				'update the graph UI (new chart selected actions)
				With moDP
					moOTUtility.SelectGraph(.Symbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression, moGraph)
				End With
			End If
		End Set
	End Property

	Public ReadOnly Property AutoRun() As Boolean
		Get
			Return chkAutoRun.Checked
		End Get
	End Property

	Public ReadOnly Property RunningFinder() As Boolean
		Get
			Return mbRunningFinder
		End Get
	End Property
#End Region
#Region "Private Methods"
	Private Function ValidateControls() As Boolean
		'make sure if the value is there, it is thru properly
		If txtMaxMargin.Text.Length > 0 AndAlso Not IsNumeric(txtMaxMargin.Text) Then
			MsgBox(TL("Max Margin must be in numeric format.", modUtilityMain.enuLocalizeType.Client), MsgBoxStyle.Information, TL("Option Finder Setup Validation", modUtilityMain.enuLocalizeType.Client))
			Return False
		End If

		' An empty box means no limit: the maximum becomes PositiveInfinity. Non-empty text must
		' pass IsNumeric before CDbl converts it.
		If txtMaxMargin.Text.Length = 0 Then
			moSettings.CalcMarginMax = Double.PositiveInfinity
		Else
			moSettings.CalcMarginMax = CDbl(txtMaxMargin.Text)
		End If

		If txtMaxRisk.Text.Length > 0 AndAlso Not IsNumeric(txtMaxRisk.Text) Then
			MsgBox(TL("Max Risk must be in numeric format.", modUtilityMain.enuLocalizeType.Client), MsgBoxStyle.Information, TL("Option Finder Setup Validation", modUtilityMain.enuLocalizeType.Client))
			Return False
		End If

		If txtMaxRisk.Text.Length = 0 Then
			moSettings.CalcRiskMax = Double.PositiveInfinity
		Else
			moSettings.CalcRiskMax = CDbl(txtMaxRisk.Text)
		End If

		Return True
	End Function

	Private Function GetUserDirection() As IOptionFinderSettings.enuOptionFinderDirection
		Dim nDirection As IOptionFinderSettings.enuOptionFinderDirection

		' If no direction option is checked yet (still loading), the enum's zero value is
		' returned.
		Select Case True
			Case optBullish.Checked
				nDirection = IOptionFinderSettings.enuOptionFinderDirection.Bullish
			Case optBearish.Checked
				nDirection = IOptionFinderSettings.enuOptionFinderDirection.Bearish
			Case optNeutral.Checked
				nDirection = IOptionFinderSettings.enuOptionFinderDirection.Neutral
			Case Else
				'do nothing...we are not done loading up
		End Select

		Return nDirection
	End Function

	Private Sub UpdateTargetGraph()
		' The old graph is removed from the chart before the reference is dropped, then a new one
		' is set up for the current target type.
		If Not moGraph Is Nothing Then moOTUtility.DeleteGraph(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType, moDP.Periodicity, moDP.Compression, moGraph)

		moGraph = Nothing

		InitGraph(moGraph, moSettings.TargetType)
		moOTUtility.RefreshChart(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)
	End Sub

#End Region
End Class
