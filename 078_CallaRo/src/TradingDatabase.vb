Imports System.Runtime.InteropServices

''' <summary>
''' Maintains the status of an order on submission.
''' </summary>
<Guid("9698801C-2D96-4AE6-81C8-33BA157BF748")> _
Public Interface IOrderNotificationCollection

    Sub ClearNotifications()
    ''' <summary>
    ''' Notifications are keyed by account, symbol, country, exchange, symbol type and date
    ''' together, so the same symbol on another date is a separate entry.
    ''' </summary>
    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, _
                           ByVal sCountry As String, ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)

    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, _
                           ByVal sCountry As String, ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean

    Sub AddNotification(ByVal oNotification As IOrderNotification)


    ''' <summary>
    ''' NotificationsByAccount and Notifications return arrays rather than lists.
    ''' </summary>
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()

    Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, _
                           ByVal sCountry As String, ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification
    ReadOnly Property Notifications() As IOrderNotification()

    ReadOnly Property NumNotifications() As Integer
End Interface

''' <summary>
''' Maintains the status of an order on submission.
''' </summary>
<Guid("0430AD84-575F-4AE9-9D10-CE86B96E88ED")> _
Public Interface IOrderNotification
    Inherits IComparable

    Property AccountName() As String

    Property Symbol() As String

    Property Country() As String

    Property Exchange() As String

    Property SymbolType() As enuSymbolType

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short

    ''' <summary>
    ''' Date is bracketed because it is a Visual Basic keyword; callers still use it as .Date.
    ''' </summary>
    Property [Date]() As Date

    Property ProfitStopLevel() As Double
    Property LossStopLevel() As Double

    Property Acknowledged() As Boolean

End Interface


''' <summary>
''' Provides the notification that something has happened to the order.
''' </summary>
''' <remarks>
''' A minimal class that when seen provides the client with the indication that there has been a state change.
''' </remarks>
<Guid("BBCCE9C8-813F-474F-9983-5BE16623F417")> _
Public Interface IOrderNotificationEventsNotify

    ''' <summary>
    ''' These callbacks receive the IOrder, not an IOrderNotification.
    ''' </summary>
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)

    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)

    ReadOnly Property Name() As String

End Interface
