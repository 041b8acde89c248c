Option Strict Off
Option Explicit On

''' <summary>
''' The brokerage screens (080_BelleTec) opened as the platform's paper broker opened them: on the
''' default broker of the brokerage engine (079, modBrokerEngine), the paper broker (stubs/PaperBroker),
''' with the accounts, orders, positions, confirmations and notifications that the brokerage database
''' (081's, UserAppPath\Brokerage) holds for it. A window prints each event it raises (what the
''' broker did in answer is not rebuilt); a dialog prints what it gives back on OK.
''' </summary>
Public Module modBrokerage

    Private moBrokerageDB As dao.Database
    Private moBroker As CallaRo.IBrokerClient

    ''' <summary>The brokerage engine's default broker (the engine made at its first use), and the brokerage database its notifications are read from</summary>
    Public Function Broker() As CallaRo.IBrokerClient
        If moBroker Is Nothing Then
            moBrokerageDB = PelviLix.modUtility.goDBEngine().OpenDatabase(QuariRex.CDBUtils.BrokerageDBPath())
            moBroker = modBrokerEngine.BrokerManager().DefaultBroker
        End If
        Return moBroker
    End Function

    ''' <summary>Closes the database and ends the engine: the next use starts it again</summary>
    Public Sub Disconnect()
        If moBrokerageDB IsNot Nothing Then moBrokerageDB.Close()
        moBrokerageDB = Nothing
        moBroker = Nothing
        modBrokerEngine.Shutdown()
    End Sub

    ''' <summary>Opens a brokerage screen until it is closed; False for a class that is not one of them</summary>
    Public Function Show(ByVal sClass As String, ByVal oOut As IO.TextWriter) As Boolean
        Dim oForm As Form

        Select Case sClass
            Case "BelleTec.frmBrokerManager" : oForm = BrokerManager()
            Case "BelleTec.frmNotifyConfirm" : oForm = NotifyConfirm()
            Case "BelleTec.frmAlert"
                ' The alert manager's alert of the default account's first open position, counting down 30 seconds
                Dim oAlert As New BelleTec.frmAlert
                oAlert.ShowAlert("Alert", Position().Symbol & " " & Position().LastPrice, 30)
                Application.Run(oAlert)
                Return True
            Case Else
                oForm = Dialog(sClass)
                If oForm Is Nothing Then Return False
                If oForm.ShowDialog() = DialogResult.OK Then oOut.WriteLine(Values(oForm))
                Return True
        End Select
        PrintEvents(oForm, oOut)
        ' Closed, the window hides, as the broker kept it; then it is shut down, which ends the start
        AddHandler oForm.VisibleChanged, Sub(oSender, e) If Not oForm.Visible Then CObj(oForm).Shutdown()
        Application.Run(oForm)
        Return True
    End Function

    ''' <summary>The portfolio window with the broker's accounts, orders and positions</summary>
    Public Function BrokerManager() As BelleTec.frmBrokerManager
        Dim oForm As New BelleTec.frmBrokerManager

        oForm.Initialize(False, False, False, False, Broker(), Broker().TradePlanManager, Nothing, 0)
        oForm.AccountsAdded(Broker().AccountCollection)
        oForm.OpenOrdersAdded(Broker().OpenOrderCollection)
        oForm.HistOrdersAdded(Broker().HistOrderCollection)
        oForm.OpenPositionsAdded(Broker().OpenPositionCollection)
        oForm.HistPositionsAdded(Broker().HistPositionCollection)
        Return oForm
    End Function

    ''' <summary>The notifications window with the broker's notifications and the confirmations its accounts ask for</summary>
    Public Function NotifyConfirm() As BelleTec.frmNotifyConfirm
        Dim oForm As New BelleTec.frmNotifyConfirm

        oForm.Initialize(Broker().DefaultAccount, 0)
        oForm.AddNotifications(PaperBroker.Notifications(moBrokerageDB, False), True)
        oForm.AddNotifications(PaperBroker.Notifications(moBrokerageDB, True), False)
        oForm.AddConfirmations(Broker().OpenConfirmationCollection, Broker().AccountCollection, True)
        oForm.AddConfirmations(Broker().HistConfirmationCollection, Broker().AccountCollection, False)
        Return oForm
    End Function

    ''' <summary>
    ''' A dialog with which the broker answered the portfolio window, set up on the broker's data: the
    ''' default account edited, a cash transaction added to it, its first open position closed or
    ''' edited, its first open order filled or edited
    ''' </summary>
    Public Function Dialog(ByVal sClass As String) As Form
        Select Case sClass
            Case "BelleTec.frmAccountSetup"
                Dim asNames() As String = Nothing
                Broker().AccountCollection.GetAccountNames(asNames)
                Dim oForm As New BelleTec.frmAccountSetup
                oForm.Initialize(asNames, asNames.Select(Function(s) Broker().AccountCollection.Account(s).AccountNumber).ToArray(), Broker().DefaultAccount, False)
                Return oForm
            Case "BelleTec.frmCash"
                Dim oForm As New BelleTec.frmCash
                oForm.Initialize(New CallaRo.IAccount.TypeAccountTransaction, Broker().DefaultAccount.CurrentCash, False, False, Broker().DefaultAccount.Transaction(0).dTransDate)
                Return oForm
            Case "BelleTec.frmClosePosition"
                Dim oForm As New BelleTec.frmClosePosition
                oForm.Initialize(Position(), Now)
                Return oForm
            Case "BelleTec.frmNewPosition"
                Dim oForm As New BelleTec.frmNewPosition
                oForm.PaperClient = True
                oForm.Initialize(Position(), Nothing, Nothing, False, True)
                Return oForm
            Case "BelleTec.frmOrderConfirm"
                Dim oForm As New BelleTec.frmOrderConfirm
                oForm.Initialize(Order().Symbol, Order().OrderDate)
                Return oForm
            Case "BelleTec.frmOrderSetup"
                Dim oForm As New BelleTec.frmOrderSetup
                oForm.Initialize(Order(), Broker().OrderSupport, True, False, False)
                Return oForm
            Case "BelleTec.frmAccountSelect"
                ' The import's choice of account and folio: the broker's accounts, each with its number as its folio
                Dim asNames() As String = Nothing
                Broker().AccountCollection.GetAccountNames(asNames)
                Dim oForm As New BelleTec.frmAccountSelect
                oForm.Initialize(asNames, asNames.Select(Function(s) Broker().AccountCollection.Account(s).AccountNumber).ToArray())
                Return oForm
        End Select
        Return Nothing
    End Function

    ''' <summary>What a dialog gives back (GetValues), as the broker took it</summary>
    Public Function Values(ByVal oForm As Form) As String
        If TypeOf oForm Is BelleTec.frmAccountSetup Then
            Dim oAccount As CallaRo.IAccount = Broker().DefaultAccount.Clone()
            CType(oForm, BelleTec.frmAccountSetup).GetValues(oAccount)
            Return String.Format("{0} {1} opening {2} cash {3} equity {4} buying power {5} margin {6} tax type {7}", oAccount.AccountName, oAccount.AccountNumber, oAccount.OpeningBalance, oAccount.CurrentCash, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.Margin, CInt(oAccount.TaxType))
        ElseIf TypeOf oForm Is BelleTec.frmCash Then
            Dim tTransaction As CallaRo.IAccount.TypeAccountTransaction
            CType(oForm, BelleTec.frmCash).GetValues(tTransaction)
            Return String.Format("{0:yyyy-MM-dd HH:mm} {1} {2} {3}", tTransaction.dTransDate, QuariRex.CAccountUtils.TransactionTypeToString(tTransaction.nTransType), tTransaction.dAmount, tTransaction.sMemo)
        ElseIf TypeOf oForm Is BelleTec.frmOrderConfirm Then
            Dim dDate As Date, dPrice As Double
            CType(oForm, BelleTec.frmOrderConfirm).GetValues(dDate, dPrice)
            Return String.Format("{0:yyyy-MM-dd HH:mm} {1}", dDate, dPrice)
        ElseIf TypeOf oForm Is BelleTec.frmAccountSelect Then
            Dim sAccount As String = Nothing, sFolio As String = Nothing
            CType(oForm, BelleTec.frmAccountSelect).GetValues(sAccount, sFolio)
            Return sAccount & " " & sFolio
        ElseIf TypeOf oForm Is BelleTec.frmOrderSetup Then
            Dim oOrder As CallaRo.IOrder = Order().Clone()
            CType(oForm, BelleTec.frmOrderSetup).GetValues(oOrder)
            Return String.Format("{0} {1} {2} {3} limit {4} stop {5} {6}", oOrder.Symbol, PelviLix.COrderUtils.OrderActionToString(oOrder.OrderAction), PelviLix.COrderUtils.OrderTypeToString(oOrder.OrderType), oOrder.Quantity, oOrder.LimitPrice, oOrder.StopPrice, PelviLix.COrderUtils.OrderTIFToString(oOrder.TimeInForce))
        End If
        Dim oPosition As CallaRo.IPosition = Position().Clone()
        CObj(oForm).GetValues(oPosition)
        Return String.Format("{0} entry {1:yyyy-MM-dd} {2} exit {3:yyyy-MM-dd} {4} quantity {5} realized {6} commission {7} {8}", oPosition.Symbol, oPosition.EntryDate, oPosition.EntryPrice, oPosition.ExitDate, oPosition.ExitPrice, oPosition.AggregateQuantity, oPosition.RealizedPL, oPosition.CurrentCommission, oPosition.Memo)
    End Function

    ' The default account's first open position, and the first open order
    Private Function Position() As CallaRo.IPosition
        Dim colPositions As List(Of CallaRo.IPosition) = Broker().OpenPositionCollection.SubPositionsByAccount(Broker().DefaultAccount.AccountName)
        If colPositions.Count = 0 Then Throw New ArgumentException("the brokerage database holds no open position of the default account")
        Return colPositions(0)
    End Function

    Private Function Order() As CallaRo.IOrder
        If Broker().OpenOrderCollection.NumOrders = 0 Then Throw New ArgumentException("the brokerage database holds no open order")
        Return Broker().OpenOrderCollection.Orders(0)
    End Function

    ''' <summary>Prints each event that the object raises, with its arguments</summary>
    Public Sub PrintEvents(ByVal oObject As Object, ByVal oOut As IO.TextWriter)
        For Each oEvent As Reflection.EventInfo In oObject.GetType().GetEvents().Where(Function(o) o.DeclaringType Is oObject.GetType())
            Dim aoParameters() As Linq.Expressions.ParameterExpression = oEvent.EventHandlerType.GetMethod("Invoke").GetParameters().Select(Function(o) Linq.Expressions.Expression.Parameter(o.ParameterType, o.Name)).ToArray()
            Dim oCall As Linq.Expressions.Expression = Linq.Expressions.Expression.Call(GetType(modBrokerage).GetMethod("PrintEvent"), Linq.Expressions.Expression.Constant(oOut), Linq.Expressions.Expression.Constant(oEvent.Name),
                Linq.Expressions.Expression.NewArrayInit(GetType(Object), aoParameters.Select(Function(o) Linq.Expressions.Expression.Convert(o, GetType(Object)))))
            oEvent.AddEventHandler(oObject, Linq.Expressions.Expression.Lambda(oEvent.EventHandlerType, oCall, aoParameters).Compile())
        Next
    End Sub

    Public Sub PrintEvent(ByVal oOut As IO.TextWriter, ByVal sEvent As String, ByVal aoArguments() As Object)
        oOut.WriteLine(sEvent & String.Concat(aoArguments.Select(Function(o) " " & If(TypeOf o Is CallaRo.IPosition, CType(o, CallaRo.IPosition).AccountName & " " & CType(o, CallaRo.IPosition).Symbol, If(TypeOf o Is CallaRo.IOrderNotification, CType(o, CallaRo.IOrderNotification).Symbol, If(TypeOf o Is [Enum], Convert.ToString(CInt(o)), Convert.ToString(o)))))))
    End Sub

End Module
