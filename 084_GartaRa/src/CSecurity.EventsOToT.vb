' Declares the public events of the CSecurity class, each named for a feature and typed by its own
' delegate. Other code can attach handlers with AddHandler or WithEvents.
Imports PelviLix.Tools
Imports CallaRo
Imports CallaRo.Tools

Partial Public Class CSecurity
#Region "Options variables"
    ''' <summary>
    ''' CSecurity is a Partial class, so these events belong to the same type as its other parts,
    ''' and code in any of those parts can raise them with RaiseEvent.
    ''' </summary>
    Public Event AuthorizeOptionsModule4 As AuthorizeOptionsModule4EventHandler
    Public Event AuthorizeOptionsModule5 As AuthorizeOptionsModule5EventHandler
#End Region

#Region "PRO Variables"
    ''' <summary>
    ''' Raising an event that has no attached handlers does nothing, so a listener must attach
    ''' before the event is raised in order to receive it.
    ''' </summary>
    Public Event AuthorizePairTrader As AuthorizePairTraderEventHandler
    Public Event AuthorizePatternRecognition As AuthorizePatternRecognitionEventHandler
    Public Event AuthorizePRO As AuthorizePROEventHandler
    Public Event AuthorizeProfitView As AuthorizeProfitViewEventHandler
    Public Event AuthorizeRecurring As AuthorizeRecurringEventHandler
    Public Event AuthorizeRT As AuthorizeRTEventHandler
    Public Event AuthorizeRTM7 As AuthorizeRTM7EventHandler
    Public Event AuthorizeRTX3 As AuthorizeRTX3EventHandler
    Public Event AuthorizeSeasonality As AuthorizeSeasonalityEventHandler
    Public Event AuthorizeSeasonality2 As AuthorizeSeasonality2EventHandler
    Public Event AuthorizeStrategyBuilder As AuthorizeStrategyBuilderEventHandler
    Public Event AuthorizeStrategyWizard3 As AuthorizeStrategyWizard3EventHandler
    Public Event AuthorizeStrategyWizard4 As AuthorizeStrategyWizard4EventHandler
    Public Event AuthorizeTradeAdvancedChartTypes As AuthorizeTradeAdvancedChartTypesEventHandler
    Public Event AuthorizeTradeScope As AuthorizeTradeScopeEventHandler
    ''' <summary>
    ''' TradeScope and TradeScope2 are separate events, so a handler attached to one is not called
    ''' when the other is raised.
    ''' </summary>
    Public Event AuthorizeTradeScope2 As AuthorizeTradeScope2EventHandler
    ''' <summary>
    ''' Client and server have separate events, so a listener that needs both must attach to each
    ''' one.
    ''' </summary>
    Public Event AuthorizeTradeProcessorClient As AuthorizeTradeProcessorClientEventHandler
    Public Event AuthorizeTradeProcessorServer As AuthorizeTradeProcessorServerEventHandler
#End Region
End Class
