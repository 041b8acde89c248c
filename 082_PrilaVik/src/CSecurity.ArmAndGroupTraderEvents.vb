' Declares a set of public authorization events on the partial CSecurity class, each typed by its
' own delegate, so handler signatures come from those delegates. Visual Basic lets only code
' inside CSecurity raise them with RaiseEvent, while outside code can only add or remove handlers.
Partial Public Class CSecurity
    Public Event AuthorizeARM4Futures As AuthorizeARM4FuturesEventHandler
    Public Event AuthorizeARM4Funds As AuthorizeARM4FundsEventHandler
    Public Event AuthorizeATM3 As AuthorizeATM3EventHandler
    Public Event AuthorizeBrokerage As AuthorizeBrokerageEventHandler
    Public Event AuthorizeCPRM3 As AuthorizeCPRM3EventHandler
    Public Event AuthorizeCPRM4 As AuthorizeCPRM4EventHandler
    Public Event AuthorizeCPRM5 As AuthorizeCPRM5EventHandler
    Public Event AuthorizeDynamicTarget As AuthorizeDynamicTargetEventHandler
    Public Event AuthorizeEliteTrader As AuthorizeEliteTraderEventHandler
    Public Event AuthorizeETFTrader As AuthorizeETFTraderEventHandler
    Public Event AuthorizeFOLIOfn As AuthorizeFOLIOfnEventHandler
    Public Event AuthorizeFulcrum As AuthorizeFulcrumEventHandler
    ''' <summary>
    ''' Distinct from AuthorizeFulcrum, so a handler attached to one never runs for the other.
    ''' </summary>
    Public Event AuthorizeFulcrumBlock As AuthorizeFulcrumBlockEventHandler
    Public Event AuthorizeFutures As AuthorizeFuturesEventHandler
    Public Event AuthorizeFuturesTradeCalculator As AuthorizeFuturesTradeCalculatorEventHandler
    Public Event AuthorizeGroupTrader As AuthorizeGroupTraderEventHandler
    ''' <summary>
    ''' The numbered GroupTrader events are independent, and each needs its own subscription.
    ''' </summary>
    Public Event AuthorizeGroupTrader3 As AuthorizeGroupTrader3EventHandler
    Public Event AuthorizeGroupTrader4 As AuthorizeGroupTrader4EventHandler
    Public Event AuthorizeGXTrader As AuthorizeGXTraderEventHandler
    Public Event AuthorizeTradeKing As AuthorizeTradeKingEventHandler
    Public Event AuthorizeHotStrategyFinder As AuthorizeHotStrategyFinderEventHandler

End Class
