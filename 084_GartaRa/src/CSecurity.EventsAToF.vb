' Declares a group of public events on the partial class CSecurity, each typed by its own
' delegate, so outside code can subscribe with AddHandler or WithEvents. In Visual Basic only code
' inside CSecurity can fire them through RaiseEvent. Option Strict Off permits late binding and
' implicit narrowing conversions in this file.
Option Strict Off
Option Explicit On

Partial Public Class CSecurity

#Region "Events"
    ''' <summary>
    ''' A handler must match the signature of the event's delegate type.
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
    ''' <summary>
    ''' RaiseEvent on an event with no attached handlers does nothing, so subscribing is optional.
    ''' </summary>
    Public Event AuthorizeFutures As AuthorizeFuturesEventHandler


#End Region

End Class
