Option Strict On
Option Explicit On
<ComClass("4BC133CA-BDFE-4D64-85D2-041020BA2F29", "158B04D7-5CDA-4D4E-AD6A-00E4E36FC8DF", "B6D080B2-B3C8-4825-8A00-E1049BFCC6B9")>
Partial Public Class CSecurity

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

	Dim mbAuthorizedCPRM3 As Boolean
	Dim mbAuthorizedCPRM4 As Boolean
	Dim mbAuthorizedCPRM5 As Boolean
	Dim mbAuthorizedAdvancedCycleTrader As Boolean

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
	Dim mbAuthorizedNSP31 As Boolean
	Dim mbAuthorizedNSP33 As Boolean
	Dim mbAuthorizedNSP35 As Boolean
	Dim mbAuthorizedNSP41 As Boolean
	Dim mbAuthorizedOmniFunds As Boolean
	Dim mbAuthorizedTradeEqualizer As Boolean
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
	Public Event AuthorizeSystem As AuthorizeSystemEventHandler
	Public Event AuthorizeAdvancedCycleTrader As AuthorizeAdvancedCycleTraderEventHandler
	Public Event AuthorizeARM2Stocks As AuthorizeARM2StocksEventHandler

#End Region ' Events

End Class
