' Declares twenty public events on the partial CSecurity class, each typed by its own delegate,
' which fixes the handler signature. Only code inside CSecurity can raise them with RaiseEvent;
' outside code can only subscribe or unsubscribe. Option Strict Off permits late binding and
' implicit narrowing conversions in this part of the class.
Option Strict Off
Option Explicit On

Partial Public Class CSecurity

    ''' <summary>
    ''' If no handler is attached, RaiseEvent does nothing, so raising any of these events is
    ''' harmless.
    ''' </summary>
    Public Event AuthorizeFuturesTradeCalculator As AuthorizeFuturesTradeCalculatorEventHandler
    Public Event AuthorizeGroupTrader As AuthorizeGroupTraderEventHandler
    Public Event AuthorizeGroupTrader3 As AuthorizeGroupTrader3EventHandler
    Public Event AuthorizeGroupTrader4 As AuthorizeGroupTrader4EventHandler
    Public Event AuthorizeGXTrader As AuthorizeGXTraderEventHandler
    Public Event AuthorizeTradeKing As AuthorizeTradeKingEventHandler
    Public Event AuthorizeHotStrategyFinder As AuthorizeHotStrategyFinderEventHandler
    Public Event AuthorizeITS As AuthorizeITSEventHandler
    Public Event AuthorizeMoneyZone As AuthorizeMoneyZoneEventHandler
    ''' <summary>
    ''' Each numbered variant is a separate event, so subscribing to one does not attach a handler
    ''' to the others.
    ''' </summary>
    Public Event AuthorizeMoneyZone2 As AuthorizeMoneyZone2EventHandler
    Public Event AuthorizeDalrizaInternal As AuthorizeDalrizaInternalEventHandler
    Public Event AuthorizeNSP31 As AuthorizeNSP31EventHandler
    Public Event AuthorizeNSP33 As AuthorizeNSP33EventHandler
    Public Event AuthorizeNSP35 As AuthorizeNSP35EventHandler
    Public Event AuthorizeNSP41 As AuthorizeNSP41EventHandler
    Public Event AuthorizeOmniFunds As AuthorizeOmniFundsEventHandler
    Public Event AuthorizeTradeEqualizer As AuthorizeTradeEqualizerEventHandler
    Public Event AuthorizeOptionsModule As AuthorizeOptionsModuleEventHandler
    Public Event AuthorizeOptionsModule2 As AuthorizeOptionsModule2EventHandler
    Public Event AuthorizeOptionsModule3 As AuthorizeOptionsModule3EventHandler

End Class
