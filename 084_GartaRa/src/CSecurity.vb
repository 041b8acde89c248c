' Holds authorization state for a COM-visible security object: a path string, one Boolean per
' named module, an array of per-system flags and an initialization flag, all starting as Nothing
' or False. Results come in through events rather than return values. Each handler gets a key byte
' array by reference and a descriptor object, and handlers run synchronously on the raising
' thread, so whatever they leave in those arguments is in place when RaiseEvent returns. The
' delegate types at file level all share that key-plus-descriptor signature except two:
' AuthorizeSystemEventHandler also takes a class ID, and UpdateSystemsAuthorizationEventHandler
' takes a library ID, file and name, all by value.
Option Strict On
Option Explicit On
<ComClass("4BC133CA-BDFE-4D64-85D2-041020BA2F29", "158B04D7-5CDA-4D4E-AD6A-00E4E36FC8DF", "B6D080B2-B3C8-4825-8A00-E1049BFCC6B9")>
Partial Public Class CSecurity

	''' <summary>
	''' As a String field it starts as Nothing, so member calls such as .Length throw
	''' NullReferenceException until it is assigned, while VB functions such as Len treat it as
	''' empty.
	''' </summary>
	Private msPath As String

	''' <summary>
	''' Every flag starts as False, so a new instance treats every module as unlicensed until a flag
	''' is set.
	''' </summary>
	Dim mbOTXpress As Boolean
	Dim mbXPS As Boolean
	Dim mbAuthorizedFutures As Boolean
	Dim mbAuthorizedRT As Boolean
	Dim mbAuthorizedPRO As Boolean
	Dim mbAuthorizedGXTrader As Boolean
	Dim mbAuthorizedTradeKing As Boolean
	Dim mbAuthorizedStrategyBuilder As Boolean
	Dim mbAuthorizedPatterns As Boolean

	''' <summary>
	''' Each CPRM version has its own flag, and nothing in these fields makes a later version imply
	''' an earlier one, so a check for version 4 reads only mbAuthorizedCPRM4.
	''' </summary>
	Dim mbAuthorizedCPRM3 As Boolean
	Dim mbAuthorizedCPRM4 As Boolean
	Dim mbAuthorizedCPRM5 As Boolean
	Dim mbAuthorizedAdvancedCycleTrader As Boolean

	''' <summary>
	''' The ARM flags form a grid of version by market: three versions (2, 3, 4) times three markets
	''' (stocks, futures, funds) gives the nine fields here. Granting ARM3 futures sets only
	''' mbAuthorizedARM3Futures.
	''' </summary>
	Dim mbAuthorizedARM2Stocks As Boolean
	Dim mbAuthorizedARM2Futures As Boolean
	Dim mbAuthorizedARM2Funds As Boolean
	Dim mbAuthorizedARM3Stocks As Boolean
	Dim mbAuthorizedARM3Futures As Boolean
	Dim mbAuthorizedARM3Funds As Boolean
	Dim mbAuthorizedARM4Stocks As Boolean
	Dim mbAuthorizedARM4Futures As Boolean
	Dim mbAuthorizedARM4Funds As Boolean
	Dim mbAuthorizedATM3 As Boolean
	Dim mbAuthorizedDynamicTarget As Boolean
	Dim mbAuthorizedGroupTrader As Boolean
	Dim mbAuthorizedGroupTrader3 As Boolean
	Dim mbAuthorizedGroupTrader4 As Boolean
	Dim mbAuthorizedBrokerage As Boolean
	Dim mbAuthorizedEliteTrader As Boolean
	Dim mbAuthorizedETFrader As Boolean
	Dim mbAuthorizedFuturesTradeCalculator As Boolean
	Dim mbAuthorizedFOLIOfn As Boolean
	Dim mbAuthorizedFulcrum As Boolean
	Dim mbAuthorizedFulcrumBlock As Boolean

	Dim mbAuthorizedHotStrategyFinder As Boolean
	Dim mbAuthorizedITS As Boolean
	Dim mbAuthorizedMoneyZone As Boolean
	Dim mbAuthorizedMoneyZone2 As Boolean
	Dim mbAuthorizedDalrizaInternal As Boolean
	''' <summary>
	''' The four NSP flags (31, 33, 35, 41) are independent Booleans, so one being True says nothing
	''' about the others.
	''' </summary>
	Dim mbAuthorizedNSP31 As Boolean
	Dim mbAuthorizedNSP33 As Boolean
	Dim mbAuthorizedNSP35 As Boolean
	Dim mbAuthorizedNSP41 As Boolean
	Dim mbAuthorizedOmniFunds As Boolean
	Dim mbAuthorizedTradeEqualizer As Boolean
	''' <summary>
	''' The unnumbered flag and the flags numbered 2 to 5 make five separate option-module flags,
	''' each defaulting to False.
	''' </summary>
	Dim mbAuthorizedOptionsModule As Boolean
	Dim mbAuthorizedOptionsModule2 As Boolean
	Dim mbAuthorizedOptionsModule3 As Boolean
	Dim mbAuthorizedOptionsModule4 As Boolean
	Dim mbAuthorizedOptionsModule5 As Boolean
	Dim mbAuthorizedPairTrader As Boolean
	Dim mbAuthorizedProfitView As Boolean
	Dim mbAuthorizedRecurring As Boolean
	Dim mbAuthorizedRTM7 As Boolean
	Dim mbAuthorizedRTX3 As Boolean
	Dim mbAuthorizedSeasonality As Boolean
	Dim mbAuthorizedSeasonality2 As Boolean

	''' <summary>
	''' Wizard versions 3 to 5 each keep their own flag, in the same pattern as the CPRM and
	''' options-module groups.
	''' </summary>
	Dim mbAuthorizedStrategyWizard3 As Boolean
	Dim mbAuthorizedStrategyWizard4 As Boolean
	Dim mbAuthorizedStrategyWizard5 As Boolean
	Dim mbAuthorizedTradeOnAdvancedChartTypes As Boolean
	Dim mbAuthorizedTradeScope As Boolean
	Dim mbAuthorizedTradeScope2 As Boolean
	Dim mbAuthorizedTradeProcessorClient As Boolean
	Dim mbAuthorizedTradeProcessorServer As Boolean
	Dim mbAuthorizedTradeThrottle As Boolean
	Dim mbAuthorizedMVX15 As Boolean
	Dim mbAuthorizedXLS19 As Boolean
	Dim mbAuthorizedConnorsRSI As Boolean
	Dim mbAuthorizedMarketVision As Boolean
	Dim mbAuthorizedAllIndicators As Boolean

	''' <summary>
	''' Declared without bounds, this array is Nothing until it is allocated, so indexing it earlier
	''' throws NullReferenceException.
	''' </summary>
	Dim mabSystemAuthorized() As Boolean
	''' <summary>
	''' Starts as False on every new instance.
	''' </summary>
	Dim mbInitialized As Boolean

#Region "Events"
	''' <summary>
	''' These events are also exposed to COM clients through the event GUID in the ComClass
	''' attribute, so renaming or removing one changes what those clients can handle. RaiseEvent
	''' with no handler attached does nothing.
	''' </summary>
	Public Event UpdateSystemsAuthorization As UpdateSystemsAuthorizationEventHandler
	''' <summary>
	''' With several handlers attached, they are called one after another and share the same ByRef
	''' key. A handler therefore sees any array reference that an earlier handler stored there, and
	''' the raiser sees the last one.
	''' </summary>
	Public Event AuthorizeSystem As AuthorizeSystemEventHandler
	''' <summary>
	''' Typed with AuthorizeAdvancedCycleTraderEventHandler, so handlers get the key and descriptor
	''' but no ID. The event itself already identifies the module.
	''' </summary>
	Public Event AuthorizeAdvancedCycleTrader As AuthorizeAdvancedCycleTraderEventHandler
	''' <summary>
	''' Changing the delegate behind this event changes the parameter list every handler must
	''' accept, and through the event interface in ComClass, the callback COM clients implement.
	''' </summary>
	Public Event AuthorizeARM2Stocks As AuthorizeARM2StocksEventHandler

#End Region ' Events

End Class

''' <summary>
''' Every handler receives the key ByRef, so it may replace the caller's array reference. It
''' reports its result through the descriptor passed with the key.
''' </summary>
Public Delegate Sub AuthorizeARM2FundsEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
''' <summary>
''' These delegates are Subs, so the only way a handler can hand anything back is through the ByRef
''' key or through the descriptor object it is given.
''' </summary>
Public Delegate Sub AuthorizeARM2FuturesEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
''' <summary>
''' AuthorizeARM2Stocks is declared with this type, so its handlers must match this exact (ByRef
''' Byte(), CSecurityDescriptor) signature.
''' </summary>
Public Delegate Sub AuthorizeARM2StocksEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeARM3FundsEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeARM3FuturesEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeARM3StocksEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeARM4FundsEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeARM4FuturesEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeARM4StocksEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeATM3EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
''' <summary>
''' Used by the AuthorizeAdvancedCycleTrader event. Its signature is identical to the ARM and other
''' single-module delegates, but VB treats each delegate type as distinct, so one event cannot be
''' declared with another's handler type.
''' </summary>
Public Delegate Sub AuthorizeAdvancedCycleTraderEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeAllIndicatorsEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeBrokerageEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeCPRM3EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeCPRM4EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeCPRM5EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeConnorsRSIEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeDynamicTargetEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeETFTraderEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeEliteTraderEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeFOLIOfnEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeFulcrumBlockEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeFulcrumEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
''' <summary>
''' Same key-plus-descriptor shape as the rest. A handler for one of these delegates can be written
''' once and attached to another event only through a matching method signature, not by reusing the
''' delegate type.
''' </summary>
Public Delegate Sub AuthorizeFuturesEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeFuturesTradeCalculatorEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeGXTraderEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeGroupTrader3EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeGroupTrader4EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeGroupTraderEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeHotStrategyFinderEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeITSEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeMVX15EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeMarketVisionEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeMoneyZone2EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeMoneyZoneEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeNSP31EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeNSP33EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeNSP35EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeNSP41EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeDalrizaInternalEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeOmniFundsEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeOptionsModule2EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeOptionsModule3EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeOptionsModule4EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeOptionsModule5EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeOptionsModuleEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizePROEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizePairTraderEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizePatternRecognitionEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeProfitViewEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeRTEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeRTM7EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeRTX3EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeRecurringEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeSeasonality2EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeSeasonalityEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeStrategyBuilderEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeStrategyWizard3EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeStrategyWizard4EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
''' <summary>
''' Last of the alphabetical run of single-module delegates. Any new module delegate placed here
''' needs the same two parameters to stay interchangeable in handler code.
''' </summary>
Public Delegate Sub AuthorizeStrategyWizard5EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
''' <summary>
''' The only handler that also takes an ID. nClassID receives the library ID that
''' InitializeSystem is checking.
''' </summary>
Public Delegate Sub AuthorizeSystemEventHandler(ByRef abKey() As Byte, ByVal nClassID As Integer, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
''' <summary>
''' Follows the same pattern as the module delegates: the key may be replaced by the handler, and
''' the descriptor carries the result back.
''' </summary>
Public Delegate Sub AuthorizeTradeAdvancedChartTypesEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeTradeEqualizerEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeTradeKingEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeTradeProcessorClientEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeTradeProcessorServerEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeTradeScope2EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeTradeScopeEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeTradeThrottleEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeXLS19EventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
Public Delegate Sub AuthorizeXPSEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
''' <summary>
''' Because the key is ByRef, a handler that assigns Nothing or a new array to abKey changes the
''' caller's variable. Code raising these events must read the key again afterwards rather than rely
''' on an earlier reference.
''' </summary>
Public Delegate Sub AuthorizeXPressEventHandler(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
''' <summary>
''' Every parameter here is ByVal, so unlike the Authorize delegates, a handler cannot pass anything
''' back to the raiser through its arguments. It only receives the library ID, the file string and
''' the name.
''' </summary>
Public Delegate Sub UpdateSystemsAuthorizationEventHandler(ByVal nLibraryID As Integer, ByVal sSysFile As String, ByVal sName As String)
