' Stand-in, written for this project, for the platform's paper broker ("Paper", a broker client of
' the platform that lay outside this repository): the client (CPaperClient.vb), which 079's broker
' manager loads from SDK\Brokers, and here its data: the accounts, open and historical orders,
' confirmations, positions and notifications that the brokerage database holds for the broker
' ("Paper", or its lab-mode twin "Paper-LabMode"), read through 081's storage classes.

Public Module modPaperBroker

    Public Const BROKER As String = "Paper"

    ''' <summary>
    ''' The paper broker, connected to the brokerage database: its collections as the database holds
    ''' them, its order support the platform's paper support (098's COrderUtils.GetBaseOrderSupport).
    ''' </summary>
    Public Function Connect(ByVal oBrokerageDB As dao.Database, Optional ByVal sBroker As String = BROKER) As CallaRo.IBrokerClient
        Dim colAccounts As CallaRo.IAccountCollection = New QuariRex.CAccountCollection
        Dim colOpenOrders As CallaRo.IOrderCollection = New QuariRex.COrderCollection
        Dim colHistOrders As CallaRo.IOrderCollection = New QuariRex.COrderCollection
        Dim colOpenConfirmations As CallaRo.IOrderCollection = New QuariRex.COrderCollection
        Dim colHistConfirmations As CallaRo.IOrderCollection = New QuariRex.COrderCollection
        Dim colOpenPositions As CallaRo.IPositionCollection = New QuariRex.CPositionCollection
        Dim colHistPositions As CallaRo.IPositionHistCollection = New QuariRex.CPositionHistCollection

        Call New QuariRex.CAccountDatabase(sBroker, oBrokerageDB).Load(colAccounts)
        Call New QuariRex.COrderDatabase(sBroker, oBrokerageDB).LoadOpenOrders(colOpenOrders)
        Call New QuariRex.COrderDatabase(sBroker, oBrokerageDB).LoadHistOrders(colHistOrders)
        Call New QuariRex.CConfirmationData(sBroker, oBrokerageDB).LoadOpenConfirmations(colOpenConfirmations)
        Call New QuariRex.CConfirmationData(sBroker, oBrokerageDB).LoadHistConfirmations(colHistConfirmations)
        Call New QuariRex.CPositionDatabase(sBroker, oBrokerageDB).LoadOpenPositions(colOpenPositions)
        Call New QuariRex.CPositionDatabase(sBroker, oBrokerageDB).LoadHistPositions(colHistPositions)

        Return CStandIn.Create(Of CallaRo.IBrokerClient)(New Dictionary(Of String, Object) From {
            {"Name", sBroker}, {"Broker", sBroker}, {"PaperBased", True}, {"Connected", True},
            {"AccountCollection", colAccounts}, {"DefaultAccount", colAccounts.DefaultAccount},
            {"OpenOrderCollection", colOpenOrders}, {"HistOrderCollection", colHistOrders},
            {"OpenConfirmationCollection", colOpenConfirmations}, {"HistConfirmationCollection", colHistConfirmations},
            {"OpenPositionCollection", colOpenPositions}, {"HistPositionCollection", colHistPositions},
            {"OrderSupport", PelviLix.COrderUtils.GetBaseOrderSupport()}})
    End Function

    ''' <summary>The broker's open and historical notifications, as the brokerage database holds them</summary>
    Public Function Notifications(ByVal oBrokerageDB As dao.Database, ByVal bHistorical As Boolean, Optional ByVal sBroker As String = BROKER) As CallaRo.IOrderNotificationCollection
        Dim colNotifications As CallaRo.IOrderNotificationCollection = New QuariRex.COrderNotificationCollection(True)

        Call New QuariRex.CNotificationData(sBroker, oBrokerageDB).LoadNotifications(colNotifications, bHistorical)
        Return colNotifications
    End Function

End Module
