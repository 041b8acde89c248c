' Describes one order route as a name plus read-write capability flags. IsAllowableOrderType and
' IsAllowableTIF answer the same kind of question from IOrder enumeration values.
Imports System
Imports System.Runtime.InteropServices

<Guid("745FD90C-1343-4D8D-8530-A544B64A52FD")> Public Interface IRoute
    Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean

    Property AllowDay() As Boolean
    Property AllowDayPlus() As Boolean
    Property AllowGTC() As Boolean
    Property AllowIOC() As Boolean
    Property AllowMarket() As Boolean
    Property AllowMOC() As Boolean
    Property AllowMOO() As Boolean
    Property AllowOptions() As Boolean
    Property AllowFutures() As Boolean
    Property AllowPref() As Boolean
    Property AllowReplace() As Boolean
    Property AllowStop() As Boolean
    Property AllowStopLimit() As Boolean
    Property AllowTimeTriggered() As Boolean
    Property AllowTrailingStop() As Boolean
    ''' <summary>
    ''' This is only a flag on the route; IRouteCollection.DefaultRoute returns a route object
    ''' instead.
    ''' </summary>
    Property DefaultRoute() As Boolean
    Property Name() As String
End Interface
