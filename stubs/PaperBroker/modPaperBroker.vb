' Stand-in, written for this project, for the platform's paper broker ("Paper", a broker client of
' the platform that lay outside this repository and opened 080's brokerage screens) and for the
' objects that it worked with and that no part here provides yet: its trade-plan manager (096's
' CTradePlanManager) and the broker manager (079's CBrokerManager). The broker's accounts, open and
' historical orders, confirmations, positions and notifications are those that the brokerage
' database holds for broker "Paper", read through 081's storage classes; everything else it answers
' plainly (CStandIn): it sends no order, closes no position, holds no trade plan and is the only
' broker.

Public Module modPaperBroker

    Public Const BROKER As String = "Paper"

    ''' <summary>
    ''' The paper broker, connected to the brokerage database: its collections as the database holds
    ''' them, its order support the platform's paper support (098's COrderUtils.GetBaseOrderSupport).
    ''' </summary>
    Public Function Connect(ByVal oBrokerageDB As dao.Database) As CallaRo.IBrokerClient
        Dim colAccounts As CallaRo.IAccountCollection = New QuariRex.CAccountCollection
        Dim colOpenOrders As CallaRo.IOrderCollection = New QuariRex.COrderCollection
        Dim colHistOrders As CallaRo.IOrderCollection = New QuariRex.COrderCollection
        Dim colOpenConfirmations As CallaRo.IOrderCollection = New QuariRex.COrderCollection
        Dim colHistConfirmations As CallaRo.IOrderCollection = New QuariRex.COrderCollection
        Dim colOpenPositions As CallaRo.IPositionCollection = New QuariRex.CPositionCollection
        Dim colHistPositions As CallaRo.IPositionHistCollection = New QuariRex.CPositionHistCollection

        Call New QuariRex.CAccountDatabase(BROKER, oBrokerageDB).Load(colAccounts)
        Call New QuariRex.COrderDatabase(BROKER, oBrokerageDB).LoadOpenOrders(colOpenOrders)
        Call New QuariRex.COrderDatabase(BROKER, oBrokerageDB).LoadHistOrders(colHistOrders)
        Call New QuariRex.CConfirmationData(BROKER, oBrokerageDB).LoadOpenConfirmations(colOpenConfirmations)
        Call New QuariRex.CConfirmationData(BROKER, oBrokerageDB).LoadHistConfirmations(colHistConfirmations)
        Call New QuariRex.CPositionDatabase(BROKER, oBrokerageDB).LoadOpenPositions(colOpenPositions)
        Call New QuariRex.CPositionDatabase(BROKER, oBrokerageDB).LoadHistPositions(colHistPositions)

        Return CStandIn.Create(Of CallaRo.IBrokerClient)(New Dictionary(Of String, Object) From {
            {"Name", BROKER}, {"Broker", BROKER}, {"PaperBased", True}, {"Connected", True},
            {"AccountCollection", colAccounts}, {"DefaultAccount", colAccounts.DefaultAccount},
            {"OpenOrderCollection", colOpenOrders}, {"HistOrderCollection", colHistOrders},
            {"OpenConfirmationCollection", colOpenConfirmations}, {"HistConfirmationCollection", colHistConfirmations},
            {"OpenPositionCollection", colOpenPositions}, {"HistPositionCollection", colHistPositions},
            {"OrderSupport", PelviLix.COrderUtils.GetBaseOrderSupport()},
            {"TradePlanManager", CStandIn.Create(Of CallaRo.ITradePlanManager)(New Dictionary(Of String, Object))}})
    End Function

    ''' <summary>The broker's open and historical notifications, as the brokerage database holds them</summary>
    Public Function Notifications(ByVal oBrokerageDB As dao.Database, ByVal bHistorical As Boolean) As CallaRo.IOrderNotificationCollection
        Dim colNotifications As CallaRo.IOrderNotificationCollection = New QuariRex.COrderNotificationCollection(True)

        Call New QuariRex.CNotificationData(BROKER, oBrokerageDB).LoadNotifications(colNotifications, bHistorical)
        Return colNotifications
    End Function

    ''' <summary>The broker manager, with this broker its default broker</summary>
    Public Function BrokerManager(ByVal oBroker As CallaRo.IBrokerClient) As CallaRo.IBrokerManager
        Return CStandIn.Create(Of CallaRo.IBrokerManager)(New Dictionary(Of String, Object) From {{"DefaultBroker", oBroker}})
    End Function

End Module
