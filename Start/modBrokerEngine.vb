Option Strict Off
Option Explicit On

Imports System.IO
Imports CallaRo

''' <summary>
''' The brokerage engine (079) created as the platform created it at its start: its licence check,
''' CBrokerEngineLib's error log, the broker manager (PelviLix.modUtilityMain.goBrokerManager)
''' initialised on the shell's signal watch and notify sinks (stand-ins, stubs/SignalWatch: the
''' notices are printed) and the start's bar files. It loads the broker clients of SDK\Brokers and
''' connects the default broker. The command `broker` runs its jobs:
'''   broker list | connect Name | import Portfolio.otd | update | sync | accounts | positions | orders | notifications
''' </summary>
Public Module modBrokerEngine

    Public goSignalWatch As SignalWatch.CSignalWatch

    ''' <summary>The shell's signal watch (the stand-in), made at its first use; the shell set it as goGlobals.OTSignalWatch at its start</summary>
    Public Function ShellSignalWatch() As IOTSignalWatch
        If goSignalWatch Is Nothing Then
            goSignalWatch = New SignalWatch.CSignalWatch
            goSignalWatch.IndicatorLib = New GartaRa.CIndicatorLib
            goSignalWatch.CreatePlottable = AddressOf CreateObject
        End If
        Return goSignalWatch.SignalWatch
    End Function

    ''' <summary>The broker manager, created at its first use</summary>
    Public Function BrokerManager() As IBrokerManager
        If PelviLix.modUtilityMain.goBrokerManager Is Nothing Then
            Dim oSecurity As New PridaTia.CSecurity()   ' the licence check, made by the host before the engine (it refuses)
            Dim oEngineLib As New PridaTia.CBrokerEngineLib()
            oEngineLib.InitError(Path.Combine(PelviLix.modAppUtils.AppPath, "Logs"), "OT.log")
            If modMain.goIOTDPMgr Is Nothing Then modMain.goIOTDPMgr = New CBarFileDPMgr(PelviLix.modAppUtils.AppPath)
            PelviLix.modUtilityMain.goBrokerManager = New PridaTia.CBrokerManager()
            PelviLix.modUtilityMain.goBrokerManager.Initialize(ShellSignalWatch(), modMain.goIOTDPMgr, SignalWatch.CShellNotify.Sink(Of IAlertNotify)(Nothing),
                SignalWatch.CShellNotify.Sink(Of IFulcrumNotify)(Nothing), SignalWatch.CShellNotify.Sink(Of IOrderEventsNotify)(Nothing), SignalWatch.CShellNotify.Sink(Of IPositionEventsNotify)(Nothing),
                SignalWatch.CShellNotify.Sink(Of IOrderNotificationEventsNotify)(Nothing), SignalWatch.CShellNotify.Sink(Of IBrokerEventsNotify)(Nothing), 0)
        End If
        Return PelviLix.modUtilityMain.goBrokerManager
    End Function

    ''' <summary>Ends the engine (IBrokerManager.Shutdown), its default broker disconnected from the brokerage database first: the next use creates it again</summary>
    Public Sub Shutdown()
        If PelviLix.modUtilityMain.goBrokerManager Is Nothing Then Exit Sub
        PelviLix.modUtilityMain.goBrokerManager.DefaultBroker?.Disconnect()
        PelviLix.modUtilityMain.goBrokerManager.Shutdown()
        PelviLix.modUtilityMain.goBrokerManager = Nothing
    End Sub

    ''' <summary>Runs a job of the broker manager, then prints the default broker's accounts, positions and orders</summary>
    Public Sub Broker(ByVal asArgs() As String, ByVal oOut As TextWriter)
        Dim oManager As IBrokerManager = BrokerManager()
        Dim sError As String = ""
        Select Case If(asArgs.Length > 0, asArgs(0).ToLowerInvariant(), "")
            Case "list"
                Dim asBrokers() As String = Nothing
                oOut.WriteLine("{0} brokers: {1}", oManager.BrokerList(asBrokers), String.Join(", ", asBrokers))
                Return
            Case "connect"
                oOut.WriteLine("connected: {0} {1}", oManager.SetDefaultBroker(asArgs(1), True, sError), sError)
            Case "import" : oManager.ImportPortfolio(Path.GetFullPath(asArgs(1)), "")
            Case "update" : oManager.UpdatePortfolio()
            Case "sync" : oManager.SynchOpenPositions()
            Case "accounts" : oManager.ShowAccountInfo()
            Case "positions" : oManager.ShowPositionInfo()
            Case "orders" : oManager.ShowOrderInfo()
            Case "notifications" : oManager.ShowNotifications()
            Case Else : Throw New ArgumentException("usage: broker list | connect Name | import Portfolio.otd | update | sync | accounts | positions | orders | notifications")
        End Select
        ' A view the broker opened shows until it is closed (closed, it is hidden, as the broker keeps it)
        If Application.OpenForms.Count > 0 Then modStart.RunUntilHidden(Application.OpenForms(Application.OpenForms.Count - 1))
        Dim oClient As IBrokerClient = oManager.DefaultBroker
        If oClient Is Nothing OrElse Not oClient.Connected Then
            oOut.WriteLine("no broker connected")
            Return
        End If
        oOut.WriteLine("broker {0} ({1}), default account {2}", oClient.Name, oClient.Broker, oClient.DefaultAccount?.AccountName)
        For Each oAccount As IAccount In oClient.AccountCollection.Accounts
            oOut.WriteLine("account {0} cash {1} equity {2}", oAccount.AccountName, oAccount.CurrentCash, oAccount.CurrentEquity)
        Next
        For Each oPosition As IPosition In oClient.OpenPositionCollection.SubPositions
            oOut.WriteLine("position {0} {1} {2} at {3} last {4}", oPosition.AccountName, oPosition.Symbol, oPosition.AggregateQuantity, oPosition.EntryPrice, oPosition.LastPrice)
        Next
        For Each oOrder As IOrder In oClient.OpenOrderCollection.Orders.Concat(oClient.HistOrderCollection.Orders)
            oOut.WriteLine("order {0} {1} {2} {3} {4} {5} filled {6} at {7}", oOrder.OrderNumber, oOrder.AccountName, oOrder.Symbol, PelviLix.COrderUtils.OrderActionToString(oOrder.OrderAction), oOrder.Quantity, PelviLix.COrderUtils.OrderTypeToString(oOrder.OrderType), oOrder.QuantityFilled, oOrder.ExecutionPrice)
        Next
    End Sub

End Module
