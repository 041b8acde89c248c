' Declares a part of the partial CSecurity class that holds only public events, each typed by its
' own named delegate. Subscribers attach with AddHandler or WithEvents, and only code inside
' CSecurity, in any partial part, can fire them with RaiseEvent.
Partial Public Class CSecurity
    ''' <summary>
    ''' Because the event is typed by a named delegate, that delegate fixes the handler signature,
    ''' so changing it affects every subscriber.
    ''' </summary>
    Public Event AuthorizeARM2Futures As AuthorizeARM2FuturesEventHandler

    Public Event AuthorizeARM2Funds As AuthorizeARM2FundsEventHandler

    Public Event AuthorizeARM3Stocks As AuthorizeARM3StocksEventHandler

    Public Event AuthorizeARM3Futures As AuthorizeARM3FuturesEventHandler

    Public Event AuthorizeARM3Funds As AuthorizeARM3FundsEventHandler

    Public Event AuthorizeARM4Stocks As AuthorizeARM4StocksEventHandler

    Public Event AuthorizeARM4Futures As AuthorizeARM4FuturesEventHandler

    Public Event AuthorizeARM4Funds As AuthorizeARM4FundsEventHandler

    Public Event AuthorizeATM3 As AuthorizeATM3EventHandler

    ''' <summary>
    ''' RaiseEvent with no subscribers does nothing, so no null check is needed before raising any
    ''' of these.
    ''' </summary>
    Public Event AuthorizeBrokerage As AuthorizeBrokerageEventHandler

    Public Event AuthorizeCPRM3 As AuthorizeCPRM3EventHandler

    Public Event AuthorizeCPRM4 As AuthorizeCPRM4EventHandler

    Public Event AuthorizeCPRM5 As AuthorizeCPRM5EventHandler

    Public Event AuthorizeDynamicTarget As AuthorizeDynamicTargetEventHandler

    Public Event AuthorizeEliteTrader As AuthorizeEliteTraderEventHandler

    Public Event AuthorizeETFTrader As AuthorizeETFTraderEventHandler

    Public Event AuthorizeFOLIOfn As AuthorizeFOLIOfnEventHandler

    Public Event AuthorizeFulcrum As AuthorizeFulcrumEventHandler

    Public Event AuthorizeFulcrumBlock As AuthorizeFulcrumBlockEventHandler

    Public Event AuthorizeFutures As AuthorizeFuturesEventHandler

    Public Event AuthorizeFuturesTradeCalculator As AuthorizeFuturesTradeCalculatorEventHandler
End Class
