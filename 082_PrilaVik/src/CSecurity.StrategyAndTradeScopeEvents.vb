' Declares one authorization event per named feature on CSecurity. Callers subscribe with
' AddHandler or a WithEvents field, and the class notifies them by raising the matching event.
Partial Public Class CSecurity

    ''' <summary>
    ''' Each event takes its arguments from its own delegate type, so a handler must match that
    ''' delegate's signature. Raising an event that has no subscribers does nothing in Visual Basic.
    ''' </summary>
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
    ''' TradeScope2 is separate from TradeScope, so a handler on one is not called when the other is
    ''' raised.
    ''' </summary>
    Public Event AuthorizeTradeScope2 As AuthorizeTradeScope2EventHandler
    Public Event AuthorizeTradeProcessorClient As AuthorizeTradeProcessorClientEventHandler
    Public Event AuthorizeTradeProcessorServer As AuthorizeTradeProcessorServerEventHandler
    Public Event AuthorizeTradeThrottle As AuthorizeTradeThrottleEventHandler
    Public Event AuthorizeMVX15 As AuthorizeMVX15EventHandler
    Public Event AuthorizeXPress As AuthorizeXPressEventHandler
    Public Event AuthorizeXPS As AuthorizeXPSEventHandler
    Public Event AuthorizeXLS19 As AuthorizeXLS19EventHandler
    Public Event AuthorizeConnorsRSI As AuthorizeConnorsRSIEventHandler
    Public Event AuthorizeMarketVision As AuthorizeMarketVisionEventHandler
    ''' <summary>
    ''' AllIndicators is its own event, so raising it does not call handlers attached to ConnorsRSI
    ''' or MarketVision.
    ''' </summary>
    Public Event AuthorizeAllIndicators As AuthorizeAllIndicatorsEventHandler

End Class
