' Declares the state of a COM-exposed security class: a set of authorization events, a path
' string, dozens of Boolean flags each named for one feature or module, a Boolean array and an
' initialization flag. Only fields and events appear here. Because the class is Partial, its other
' declarations merge with these into one type, so every member here is shared state for that
' type's methods. Option Explicit On makes any undeclared or misspelled variable a compile error
' instead of an implicit Object.
Option Explicit On


<ComClass("D39FDB14-5869-4109-AF66-4CF1E86EB209", "ECE81A1B-E9A9-4DE4-AFCB-410A468B729F", "814529E8-DEB5-43DE-8CC3-AC7BC30FB822")>
Partial Public Class CSecurity

    ''' <summary>
    ''' The ComClass attribute carries three GUIDs: class, interface and events. Because of that,
    ''' these Public events are raised to COM clients through the event interface, and each
    ''' handler's signature comes from its delegate type.
    ''' </summary>
    Public Event UpdateSystemsAuthorization As UpdateSystemsAuthorizationEventHandler
    Public Event AuthorizeSystem As AuthorizeSystemEventHandler
    ' added to track AdvancedCycleTrader
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Event AuthorizeAdvancedCycleTrader As AuthorizeAdvancedCycleTraderEventHandler
    ''' <summary>
    ''' ARM2 and ARM3 each declare stocks, futures and funds events, while ARM4 declares a stocks
    ''' event. Each event matches an mbAuthorizedARM flag of the same version and market below.
    ''' </summary>
    Public Event AuthorizeARM2Stocks As AuthorizeARM2StocksEventHandler
    Public Event AuthorizeARM2Futures As AuthorizeARM2FuturesEventHandler
    Public Event AuthorizeARM2Funds As AuthorizeARM2FundsEventHandler
    Public Event AuthorizeARM3Stocks As AuthorizeARM3StocksEventHandler
    Public Event AuthorizeARM3Futures As AuthorizeARM3FuturesEventHandler
    Public Event AuthorizeARM3Funds As AuthorizeARM3FundsEventHandler
    Public Event AuthorizeARM4Stocks As AuthorizeARM4StocksEventHandler

    ''' <summary>
    ''' Every field is Private, so COM clients cannot read or set these values directly; only
    ''' members of the class touch them.
    ''' </summary>
    Private msPath As String
    Private mbOTXpress As Boolean
    Private mbXPS As Boolean
    ''' <summary>
    ''' Boolean fields start as False, so each authorization reads as not granted until class code
    ''' sets it to True.
    ''' </summary>
    Private mbAuthorizedFutures As Boolean
    Private mbAuthorizedRT As Boolean
    Private mbAuthorizedPRO As Boolean
    Private mbAuthorizedGXTrader As Boolean
    Private mbAuthorizedTradeKing As Boolean
    Private mbAuthorizedStrategyBuilder As Boolean
    Private mbAuthorizedPatterns As Boolean
    Private mbAuthorizedCPRM3 As Boolean
    Private mbAuthorizedCPRM4 As Boolean
    Private mbAuthorizedCPRM5 As Boolean
    Private mbAuthorizedAdvancedCycleTrader As Boolean
    Private mbAuthorizedARM2Stocks As Boolean
    Private mbAuthorizedARM2Futures As Boolean
    Private mbAuthorizedARM2Funds As Boolean
    Private mbAuthorizedARM3Stocks As Boolean
    Private mbAuthorizedARM3Futures As Boolean
    Private mbAuthorizedARM3Funds As Boolean
    Private mbAuthorizedARM4Stocks As Boolean
	Private mbAuthorizedARM4Futures As Boolean
	Private mbAuthorizedARM4Funds As Boolean
	Private mbAuthorizedATM3 As Boolean
    Private mbAuthorizedDynamicTarget As Boolean
    Private mbAuthorizedGroupTrader As Boolean
    Private mbAuthorizedGroupTrader3 As Boolean
    Private mbAuthorizedGroupTrader4 As Boolean
    Private mbAuthorizedBrokerage As Boolean
    Private mbAuthorizedEliteTrader As Boolean
    Private mbAuthorizedETFrader As Boolean
    Private mbAuthorizedFuturesTradeCalculator As Boolean
    Private mbAuthorizedFOLIOfn As Boolean
    Private mbAuthorizedFulcrum As Boolean
    Private mbAuthorizedFulcrumBlock As Boolean
    Private mbAuthorizedHotStrategyFinder As Boolean
    Private mbAuthorizedITS As Boolean
    Private mbAuthorizedMoneyZone As Boolean
    Private mbAuthorizedMoneyZone2 As Boolean
	Private mbAuthorizedDalrizaInternal As Boolean
    Private mbAuthorizedNSP31 As Boolean
    Private mbAuthorizedNSP33 As Boolean
    Private mbAuthorizedNSP35 As Boolean
    Private mbAuthorizedNSP41 As Boolean
    Private mbAuthorizedOmniFunds As Boolean
    Private mbAuthorizedTradeEqualizer As Boolean
    Private mbAuthorizedOptionsModule As Boolean
    Private mbAuthorizedOptionsModule2 As Boolean
    Private mbAuthorizedOptionsModule3 As Boolean
    Private mbAuthorizedOptionsModule4 As Boolean
    Private mbAuthorizedOptionsModule5 As Boolean
    Private mbAuthorizedPairTrader As Boolean
    Private mbAuthorizedProfitView As Boolean
    Private mbAuthorizedRecurring As Boolean
    Private mbAuthorizedRTM7 As Boolean
    Private mbAuthorizedRTX3 As Boolean
    Private mbAuthorizedSeasonality As Boolean
    Private mbAuthorizedSeasonality2 As Boolean
    Private mbAuthorizedStrategyWizard3 As Boolean
    Private mbAuthorizedStrategyWizard4 As Boolean
    Private mbAuthorizedStrategyWizard5 As Boolean
    Private mbAuthorizedTradeOnAdvancedChartTypes As Boolean
    Private mbAuthorizedTradeScope As Boolean
    Private mbAuthorizedTradeScope2 As Boolean
    Private mbAuthorizedTradeProcessorClient As Boolean
    Private mbAuthorizedTradeProcessorServer As Boolean
    Private mbAuthorizedTradeThrottle As Boolean
    Private mbAuthorizedMVX15 As Boolean
    Private mbAuthorizedXLS19 As Boolean
    Private mbAuthorizedConnorsRSI As Boolean
    Private mbAuthorizedMarketVision As Boolean
	Private mbAuthorizedAllIndicators As Boolean
    ''' <summary>
    ''' Declared without bounds, this array is Nothing until it is sized with ReDim or assigned.
    ''' Indexing it before then throws a NullReferenceException.
    ''' </summary>
    Private mabSystemAuthorized() As Boolean
    ''' <summary>
    ''' This flag also starts as False when an instance is created.
    ''' </summary>
    Private mbInitialized As Boolean

End Class
