' Declares public authorization events on the partial CSecurity class, one event per feature area,
' each typed by its own handler delegate so listeners subscribe to every area separately.
Partial Public Class CSecurity

#Region " Authorization Submodule "

  ' Declare the event listed in the interface
  Public Event AuthorizePairTrader As AuthorizePairTraderEventHandler
  Public Event AuthorizePatternRecognition As AuthorizePatternRecognitionEventHandler
  Public Event AuthorizePRO As AuthorizePROEventHandler
  Public Event AuthorizeProfitView As AuthorizeProfitViewEventHandler
  Public Event AuthorizeRecurring As AuthorizeRecurringEventHandler
  Public Event AuthorizeRT As AuthorizeRTEventHandler
  Public Event AuthorizeRTM7 As AuthorizeRTM7EventHandler
  Public Event AuthorizeRTX3 As AuthorizeRTX3EventHandler
  Public Event AuthorizeSeasonality As AuthorizeSeasonalityEventHandler
  ''' <summary>
  ''' Seasonality2 is its own event with its own delegate, so a handler attached to
  ''' AuthorizeSeasonality never receives it; the numbered TradeScope and StrategyWizard events are
  ''' separate in the same way.
  ''' </summary>
  Public Event AuthorizeSeasonality2 As AuthorizeSeasonality2EventHandler
  Public Event AuthorizeStrategyBuilder As AuthorizeStrategyBuilderEventHandler
  Public Event AuthorizeStrategyWizard3 As AuthorizeStrategyWizard3EventHandler
  Public Event AuthorizeStrategyWizard4 As AuthorizeStrategyWizard4EventHandler
  Public Event AuthorizeTradeAdvancedChartTypes As AuthorizeTradeAdvancedChartTypesEventHandler
  Public Event AuthorizeTradeScope As AuthorizeTradeScopeEventHandler
  Public Event AuthorizeTradeScope2 As AuthorizeTradeScope2EventHandler
  ''' <summary>
  ''' The client and server variants are distinct events, so a subscriber must attach to each one it
  ''' needs.
  ''' </summary>
  Public Event AuthorizeTradeProcessorClient As AuthorizeTradeProcessorClientEventHandler
  Public Event AuthorizeTradeProcessorServer As AuthorizeTradeProcessorServerEventHandler
  Public Event AuthorizeTradeThrottle As AuthorizeTradeThrottleEventHandler
  Public Event AuthorizeMVX15 As AuthorizeMVX15EventHandler
  Public Event AuthorizeXPress As AuthorizeXPressEventHandler

#End Region

End Class
