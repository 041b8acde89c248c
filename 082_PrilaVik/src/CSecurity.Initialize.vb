' Runs the one-time startup pass for CSecurity. It sets up the system authorization array and
' calls InitializeSystem for a fixed list of ids. It then works through a long series of feature
' checks, and each check follows the same steps: fill a 128-byte buffer with Rnd values, wrap it
' in a new PelviLix.CSecurityDescriptor, raise a feature-specific Authorize event with both, and
' copy the descriptor's Authorized result into that feature's field. The NSP initializers run
' partway through the series. mbInitialized is set only once every check has completed.
Option Strict Off
Option Explicit On

Partial Public Class CSecurity

	''' <summary>
	''' Runs straight through with no early exit. Because mbInitialized is the last assignment, any
	''' exception thrown by a handler, by InitializeSystem or by an NSP initializer leaves the flag
	''' unchanged, and any feature fields after that point are not assigned by this call.
	''' </summary>
	Friend Sub Initialize()
		Dim i As Integer
		Dim abDescriptor() As Byte
		' Holds only the descriptor for the block being processed; each block assigns a fresh
		' instance, so the previous block's descriptor is no longer referenced from here.
		Dim oSD As PelviLix.CSecurityDescriptor
		
		' Gives 128 elements, indices 0 through 127. The same array is refilled and reused by
		' every feature block below.
		ReDim abDescriptor(127)
		' Resets the array to a single element, index 0, and sets it True before any
		' InitializeSystem call runs.
		ReDim mabSystemAuthorized(0)
		mabSystemAuthorized(0) = True
		
		' The ids run in ascending order but not as a full range: 216, 261 through 265 and 267 are
		' skipped, so no call is made for them here. If an id is added or removed, keep this list
		' and any code that relies on it in agreement.
		InitializeSystem(200)
		InitializeSystem(201)
		InitializeSystem(202)
		InitializeSystem(203)
		InitializeSystem(204)
		InitializeSystem(205)
		InitializeSystem(206)
		InitializeSystem(207)
		InitializeSystem(208)
		InitializeSystem(209)
		InitializeSystem(210)
		InitializeSystem(211)
		InitializeSystem(212)
		InitializeSystem(213)
		InitializeSystem(214)
		InitializeSystem(215)
		InitializeSystem(217)
		InitializeSystem(218)
		InitializeSystem(219)
		InitializeSystem(220)
		InitializeSystem(221)
		InitializeSystem(222)
		InitializeSystem(223)
		InitializeSystem(224)
		InitializeSystem(225)
		InitializeSystem(226)
		InitializeSystem(227)
		InitializeSystem(228)
		InitializeSystem(229)
		InitializeSystem(230)
		InitializeSystem(231)
		InitializeSystem(232)
		InitializeSystem(233)
		InitializeSystem(234)
		InitializeSystem(235)
		InitializeSystem(236)
		InitializeSystem(237)
		InitializeSystem(238)
		InitializeSystem(239)
		InitializeSystem(240)
		InitializeSystem(241)
		InitializeSystem(242)
		InitializeSystem(243)
		InitializeSystem(244)
		InitializeSystem(245)
		InitializeSystem(246)
		InitializeSystem(247)
		InitializeSystem(248)
		InitializeSystem(249)
		InitializeSystem(250)
		InitializeSystem(251)
		InitializeSystem(252)
		InitializeSystem(253)
		InitializeSystem(254)
		InitializeSystem(255)
		InitializeSystem(256)
		InitializeSystem(257)
		InitializeSystem(258)
		InitializeSystem(259)
		InitializeSystem(260)
		InitializeSystem(266)
		InitializeSystem(268)
		InitializeSystem(269)
		InitializeSystem(270)
		InitializeSystem(271)
		InitializeSystem(272)
		InitializeSystem(273)
		InitializeSystem(274)
		InitializeSystem(275)
		InitializeSystem(276)
		InitializeSystem(277)
		InitializeSystem(278)
		InitializeSystem(279)
		InitializeSystem(280)
		InitializeSystem(281)
		InitializeSystem(282)
		InitializeSystem(283)
		InitializeSystem(284)
		InitializeSystem(285)
		InitializeSystem(286)
		InitializeSystem(287)
		InitializeSystem(288)
		InitializeSystem(289)
		InitializeSystem(290)
		InitializeSystem(291)
		InitializeSystem(292)
		InitializeSystem(293)
		InitializeSystem(294)
		InitializeSystem(295)
		InitializeSystem(296)
		InitializeSystem(297)

		' Uses UBound rather than a literal 127, so every index is overwritten even if the ReDim
		' size above changes.
		For i = 0 To UBound(abDescriptor)
			' Rnd returns a Single in [0, 1), so Rnd * 255 lies in [0, 255). With Option Strict
			' Off it converts implicitly to Byte using banker's rounding: 0.5 gives 127.5, which
			' rounds to 128, and 0.999 gives 254.745, which rounds to 255. The result therefore
			' always fits a Byte.
			abDescriptor(i) = (Rnd * 255)
		Next i
		' A new descriptor is built for each feature instead of reusing the previous one. That
		' way, the Authorized value read after the event comes from an object that no earlier
		' handler was given.
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		' RaiseEvent calls the attached handlers synchronously, in order, and passes both the raw
		' buffer and the descriptor. If no handler is attached, nothing runs, and the next line
		' reads whatever Authorized the freshly built descriptor reports by itself.
		RaiseEvent AuthorizeStrategyBuilder(abDescriptor, oSD)
		' Read only after RaiseEvent returns, so it reflects any change a handler made to the
		' descriptor during the event.
		mbAuthorizedStrategyBuilder = oSD.Authorized

		' Each following block repeats the same refill, build, raise and store sequence. If the
		' refill were dropped, the next event would receive exactly the bytes the previous event
		' received.
		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizePatternRecognition(abDescriptor, oSD)
		mbAuthorizedPatterns = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeCPRM3(abDescriptor, oSD)
		mbAuthorizedCPRM3 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeCPRM4(abDescriptor, oSD)
		mbAuthorizedCPRM4 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeCPRM5(abDescriptor, oSD)
		mbAuthorizedCPRM5 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeAdvancedCycleTrader(abDescriptor, oSD)
		mbAuthorizedAdvancedCycleTrader = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeARM2Stocks(abDescriptor, oSD)
		mbAuthorizedARM2Stocks = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeARM2Futures(abDescriptor, oSD)
		mbAuthorizedARM2Futures = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeARM2Funds(abDescriptor, oSD)
		mbAuthorizedARM2Funds = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeARM3Stocks(abDescriptor, oSD)
		mbAuthorizedARM3Stocks = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeARM3Futures(abDescriptor, oSD)
		mbAuthorizedARM3Futures = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeARM3Funds(abDescriptor, oSD)
		mbAuthorizedARM3Funds = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeARM4Stocks(abDescriptor, oSD)
		mbAuthorizedARM4Stocks = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeARM4Futures(abDescriptor, oSD)
		mbAuthorizedARM4Futures = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeARM4Funds(abDescriptor, oSD)
		mbAuthorizedARM4Funds = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeXPress(abDescriptor, oSD)
		' The field name here does not follow the mbAuthorized plus event-name pattern. The
		' AuthorizeXPress result is stored in mbOTXpress, and the next block stores AuthorizeXPS
		' in mbXPS. Keep these pairings when editing.
		mbOTXpress = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeXPS(abDescriptor, oSD)
		mbXPS = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeFutures(abDescriptor, oSD)
		' The AuthorizeFutures result goes to its own field, separate from the ARM futures fields
		' set earlier. Each event updates only the field assigned directly after it.
		mbAuthorizedFutures = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeRT(abDescriptor, oSD)
		mbAuthorizedRT = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizePRO(abDescriptor, oSD)
		mbAuthorizedPRO = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeGXTrader(abDescriptor, oSD)
		mbAuthorizedGXTrader = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeTradeKing(abDescriptor, oSD)
		mbAuthorizedTradeKing = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeGroupTrader(abDescriptor, oSD)
		mbAuthorizedGroupTrader = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeGroupTrader3(abDescriptor, oSD)
		mbAuthorizedGroupTrader3 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeGroupTrader4(abDescriptor, oSD)
		mbAuthorizedGroupTrader4 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeBrokerage(abDescriptor, oSD)
		' Like every block, this one stores only its own event's result. A handler for
		' AuthorizeBrokerage cannot change any feature field from here; it can only affect what
		' the descriptor reports.
		mbAuthorizedBrokerage = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeFuturesTradeCalculator(abDescriptor, oSD)
		mbAuthorizedFuturesTradeCalculator = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeTradeScope(abDescriptor, oSD)
		mbAuthorizedTradeScope = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeTradeScope2(abDescriptor, oSD)
		mbAuthorizedTradeScope2 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeTradeAdvancedChartTypes(abDescriptor, oSD)
		' The event is AuthorizeTradeAdvancedChartTypes, but the result is stored in
		' mbAuthorizedTradeOnAdvancedChartTypes. The names differ by the word On.
		mbAuthorizedTradeOnAdvancedChartTypes = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeTradeProcessorClient(abDescriptor, oSD)
		mbAuthorizedTradeProcessorClient = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeTradeProcessorServer(abDescriptor, oSD)
		mbAuthorizedTradeProcessorServer = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeEliteTrader(abDescriptor, oSD)
		mbAuthorizedEliteTrader = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeETFTrader(abDescriptor, oSD)
		' AuthorizeETFTrader stores into mbAuthorizedETFrader. The field name is missing a T
		' compared with the event name, so searching for one name will not find the other.
		mbAuthorizedETFrader = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeFOLIOfn(abDescriptor, oSD)
		mbAuthorizedFOLIOfn = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeFulcrum(abDescriptor, oSD)
		mbAuthorizedFulcrum = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeFulcrumBlock(abDescriptor, oSD)
		mbAuthorizedFulcrumBlock = oSD.Authorized

		' These four initializers run after the Fulcrum results are stored and before the
		' remaining feature blocks. They take no arguments and do not use abDescriptor or oSD.
		InitializeNSP31()
		InitializeNSP33()
		InitializeNSP35()
		InitializeNSP41()

		' The feature series resumes after the NSP initializers with the same refill, build, raise
		' and store steps. The buffer still holds the bytes from the Fulcrum block until this loop
		' overwrites them.
		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeHotStrategyFinder(abDescriptor, oSD)
		mbAuthorizedHotStrategyFinder = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeITS(abDescriptor, oSD)
		mbAuthorizedITS = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeATM3(abDescriptor, oSD)
		mbAuthorizedATM3 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeSeasonality(abDescriptor, oSD)
		mbAuthorizedSeasonality = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeMoneyZone(abDescriptor, oSD)
		mbAuthorizedMoneyZone = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeMoneyZone2(abDescriptor, oSD)
		mbAuthorizedMoneyZone2 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeOmniFunds(abDescriptor, oSD)
		mbAuthorizedOmniFunds = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeTradeEqualizer(abDescriptor, oSD)
		mbAuthorizedTradeEqualizer = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeOptionsModule(abDescriptor, oSD)
		' The options module checks are five separate events, each with its own field. A handler
		' for one of them does not set the result for any other.
		mbAuthorizedOptionsModule = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeOptionsModule2(abDescriptor, oSD)
		mbAuthorizedOptionsModule2 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeOptionsModule3(abDescriptor, oSD)
		mbAuthorizedOptionsModule3 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeOptionsModule4(abDescriptor, oSD)
		mbAuthorizedOptionsModule4 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeOptionsModule5(abDescriptor, oSD)
		mbAuthorizedOptionsModule5 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeDalrizaInternal(abDescriptor, oSD)
		' Handled the same way as the other feature blocks. The result depends only on what the
		' AuthorizeDalrizaInternal handlers leave in this block's descriptor.
		mbAuthorizedDalrizaInternal = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizePairTrader(abDescriptor, oSD)
		mbAuthorizedPairTrader = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeDynamicTarget(abDescriptor, oSD)
		mbAuthorizedDynamicTarget = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeProfitView(abDescriptor, oSD)
		mbAuthorizedProfitView = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeRTM7(abDescriptor, oSD)
		mbAuthorizedRTM7 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeRTX3(abDescriptor, oSD)
		mbAuthorizedRTX3 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeSeasonality2(abDescriptor, oSD)
		mbAuthorizedSeasonality2 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeStrategyWizard3(abDescriptor, oSD)
		' The strategy wizard checks for versions 3, 4 and 5 each draw new random bytes and build
		' a new descriptor, so a handler attached to only one of them leaves the other two fields
		' at whatever their own descriptors report.
		mbAuthorizedStrategyWizard3 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeStrategyWizard4(abDescriptor, oSD)
		mbAuthorizedStrategyWizard4 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeStrategyWizard5(abDescriptor, oSD)
		mbAuthorizedStrategyWizard5 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeTradeThrottle(abDescriptor, oSD)
		mbAuthorizedTradeThrottle = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeMVX15(abDescriptor, oSD)
		mbAuthorizedMVX15 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeXLS19(abDescriptor, oSD)
		mbAuthorizedXLS19 = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeConnorsRSI(abDescriptor, oSD)
		mbAuthorizedConnorsRSI = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeMarketVision(abDescriptor, oSD)
		mbAuthorizedMarketVision = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeAllIndicators(abDescriptor, oSD)
		' AuthorizeAllIndicators is raised and stored like every other feature. Nothing in this
		' method makes other fields depend on its result.
		mbAuthorizedAllIndicators = oSD.Authorized

		For i = 0 To UBound(abDescriptor)
			abDescriptor(i) = (Rnd * 255)
		Next i
		oSD = New PelviLix.CSecurityDescriptor(abDescriptor)
		RaiseEvent AuthorizeRecurring(abDescriptor, oSD)
		' This is the final feature block. When this assignment completes, every feature field in
		' this method has been written for this run.
		mbAuthorizedRecurring = oSD.Authorized

		' Set only after every InitializeSystem call, every feature event and the NSP initializers
		' have returned, so True means the whole sequence above has finished.
		mbInitialized = True

	End Sub

End Class
