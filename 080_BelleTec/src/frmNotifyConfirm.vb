' Hosts a notification-and-confirmation control as a form, keeping each item in either an open
' list or a history list, chosen by the bOpen flag passed down to the control. Account and
' order-notification callbacks arrive through the two implemented interfaces and are turned into
' add and remove calls on the control, while the control's own events are re-raised as this form's
' events for the owner to handle. Initialize must run before the form first loads, because Load
' reads the parent handle it stores. A plain close only hides the form; Shutdown is what lets the
' close go through and saves state.
Imports PelviLix
Imports CallaRo
Imports QuariRex

Public Class frmNotifyConfirm
    Inherits frmBase
    Implements IAccountEventsNotify, IOrderNotificationEventsNotify

    Public Event OnReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Public Event OnSubmitOrder(ByVal sOrderNumber As String)
    Public Event OnDeleteOrderNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)
    Public Event OnDeleteOrderConfirmation(ByVal sOrderNumber As String)
    Public Event OnNotificationAcknowledged(ByVal oNotification As IOrderNotification) 'NSB.v1.1.26
    ''' <summary>
    ''' Created with the form, so every list lives in this one control for the form's whole
    ''' lifetime.
    ''' </summary>
    Private WithEvents ctlNotifyConfirm As New ctlNotifyConfirm
    ''' <summary>
    ''' Stays False until Shutdown sets it; the Closing handler reads it to choose between hiding
    ''' and really closing.
    ''' </summary>
    Private mbShutdown As Boolean
    ''' <summary>
    ''' Set by Initialize and read in Load; if Initialize has not run yet, Load passes 0.
    ''' </summary>
    Private mnParentHandle As Integer

#Region " Form Events "

    Private Sub frmNotifyConfirm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The INI object is opened on the brokerage database table only long enough to restore the
        ' position, then disposed.
        Dim oCIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

        oCIni.RestoreFormPosition(Me, Me.Location, Me.Size)
        oCIni.Dispose()

        'Set the owner of this form to that of the main form so alt-tab works and can see the form
        CFormUtils.SetParentWindow(mnParentHandle, Me.Handle.ToInt32)

    End Sub

    ''' <summary>
    ''' Cancelling every close that is not part of Shutdown keeps the form instance and its lists
    ''' alive, so it can be shown again later. Only a real close terminates the control and saves
    ''' the position.
    ''' </summary>
    Private Sub frmNotifyConfirm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' we need to intercept a regular close, it should be hidden
        e.Cancel = Not mbShutdown
        If Not e.Cancel Then
            Dim oCIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

            Me.ctlNotifyConfirm.Terminate(oCIni)
            oCIni.SaveFormPosition(Me)
            oCIni.Dispose()
        Else
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the control sized against the label on every resize; InitializeNSComponents makes the
    ''' same call once at startup.
    ''' </summary>
    Private Sub frmNotifyConfirm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ctlBase.SetControlSize(Me.ctlNotifyConfirm, Me.lblctlNotificationConfirmation)

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
#End Region
    ''' <summary>
    ''' Rows that are not valid clicks are ignored, so the chart is only replaced for a real row,
    ''' using that row's symbol, periodicity and compression.
    ''' </summary>
    Private Sub ctlNotifyConfirm_OnGridDoubleClick(ByVal sender As Object, ByVal e As ctlNotifyConfirm.GridClickEventArgs) Handles ctlNotifyConfirm.OnGridDoubleClick
        If e.bValidClick Then
            RaiseEvent OnReplaceChart(e.sSymbol, e.sCountry, e.sExchange, e.nSymbolType, e.nPeriodicity, e.nCompression)
        End If
    End Sub
    Private Sub ctlNotifyConfirm_OnNotificationAcknowledged(ByVal oNotification As IOrderNotification) Handles ctlNotifyConfirm.OnNotificationAcknowledged 'NSB.v1.1.26
        RaiseEvent OnNotificationAcknowledged(oNotification) 'NSB.v1.1.26
    End Sub 'NSB.v1.1.26
    ''' <summary>
    ''' The control's OnConfirmOrder is re-raised under the name OnSubmitOrder.
    ''' </summary>
    Private Sub ctlNotifyConfirm_OnSubmitOrder(ByVal sOrderNumber As String) Handles ctlNotifyConfirm.OnConfirmOrder
        RaiseEvent OnSubmitOrder(sOrderNumber)
    End Sub
    Private Sub ctlNotifyConfirm_OnDeleteOrderConfirmation(ByVal sOrderNumber As String) Handles ctlNotifyConfirm.OnDeleteOrderConfirmation
        RaiseEvent OnDeleteOrderConfirmation(sOrderNumber)
    End Sub
    Private Sub ctlNotifyConfirm_OnDeleteOrderNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) Handles ctlNotifyConfirm.OnDeleteOrderNotification
        RaiseEvent OnDeleteOrderNotification(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
    End Sub
#Region " Public Methods "

    ''' <summary>
    ''' The handle is only stored here; Load uses it later, so call this before the form is shown.
    ''' </summary>
    Public Sub Initialize(ByVal oDefaultAccount As IAccount, ByVal nParentHandle As Integer)
        mnParentHandle = nParentHandle
        Me.ctlNotifyConfirm.Initialize(oDefaultAccount)
    End Sub

    ''' <summary>
    ''' The flag is set only after Terminate so that the following Close is not cancelled and turned
    ''' into a hide.
    ''' </summary>
    Public Sub Shutdown()
        Terminate()
        mbShutdown = True ' so the close actually works this time

        Me.Close()
    End Sub


#End Region

#Region " Private Methods "


    Private Sub Terminate()
        Dim oCIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

        Me.ctlNotifyConfirm.Terminate(oCIni)
        oCIni.SaveFormPosition(Me)
        oCIni.Dispose()
    End Sub

#End Region

#Region " IOrderNotificationEventsNotify "
    ''' <summary>
    ''' Every notification in the collection goes into the same list, open or history, as chosen by
    ''' bOpen.
    ''' </summary>
    Public Sub AddNotifications(ByVal colNotifications As IOrderNotificationCollection, ByVal bOpen As Boolean)
        Dim oNotification As IOrderNotification

        For Each oNotification In colNotifications.Notifications
            Me.ctlNotifyConfirm.AddNotification(oNotification, bOpen)
        Next

    End Sub
    ''' <summary>
    ''' Only orders whose account exists and requires notification confirmation are added. Orders
    ''' whose account name is not found are skipped.
    ''' </summary>
    Public Sub AddConfirmations(ByVal colOpenOrders As IOrderCollection, ByVal colAccounts As IAccountCollection, ByVal bOpen As Boolean)
        Dim oOrder As IOrder
        Dim oAccount As IAccount

        For Each oOrder In colOpenOrders.Orders
            oAccount = colAccounts.Account(oOrder.AccountName)
            If oAccount IsNot Nothing Then
                If oAccount.RequireNotificationConfirmation Then
                    ' Instead just show orders that were not submitted
                    If IIf(bOpen, Not oOrder.Submitted, True) Then
                        Me.AddConfirmation(oOrder, bOpen)
                    End If
                End If
            End If
        Next

    End Sub

    Public Sub AddNotification(ByVal oNotification As IOrderNotification, ByVal bOpen As Boolean)
        Me.ctlNotifyConfirm.AddNotification(oNotification, bOpen)
    End Sub


    Public Sub AddConfirmation(ByVal oConfirmation As IOrder, ByVal bOpen As Boolean)
        Me.ctlNotifyConfirm.AddConfirmation(oConfirmation, bOpen)
    End Sub

    Public Sub RemoveNotification(ByVal oNotification As IOrderNotification, ByVal bOpen As Boolean)
        Me.ctlNotifyConfirm.RemoveNotification(oNotification, bOpen)
    End Sub


    Public Sub RemoveConfirmation(ByVal oConfirmation As IOrder, ByVal bopen As Boolean)
        Me.ctlNotifyConfirm.RemoveConfirmation(oConfirmation, bopen)
    End Sub

    ''' <summary>
    ''' Both interfaces report the form's Name.
    ''' </summary>
    Private ReadOnly Property IOrderNotificationEventsNotify_Name() As String Implements IOrderNotificationEventsNotify.Name
        Get
            Return (Me.Name)
        End Get
    End Property

    ''' <summary>
    ''' Moves the order from the open list into history: first it is removed from open, then added
    ''' to history.
    ''' </summary>
    Private Sub OrderNotificationSubmitted(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationSubmitted
        Me.ctlNotifyConfirm.RemoveConfirmation(oOrder, True)
        Me.ctlNotifyConfirm.AddConfirmation(oOrder, False)
    End Sub
    ''' <summary>
    ''' An acknowledged order goes into the open list.
    ''' </summary>
    Private Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationAcknowledged
        Me.ctlNotifyConfirm.AddConfirmation(oOrder, True)
    End Sub
    ''' <summary>
    ''' Only the open list is touched; history entries for the order remain.
    ''' </summary>
    Private Sub OrderNotificationRemoved(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationRemoved
        Me.ctlNotifyConfirm.RemoveConfirmation(oOrder, True)
    End Sub

    ''' <summary>
    ''' These history callbacks touch only the history list.
    ''' </summary>
    Private Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationHistoryAdded
        Me.ctlNotifyConfirm.AddConfirmation(oOrder, False)
    End Sub
    Private Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationHistoryDeleted
        Me.ctlNotifyConfirm.RemoveConfirmation(oOrder, False)
    End Sub
#End Region

#Region " IAccountEventsNotify "
    ''' <summary>
    ''' Clears the account's notifications and confirmations from both the open and history lists,
    ''' matched by account name.
    ''' </summary>
    Private Sub AccountRemoved(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountRemoved
        Me.ctlNotifyConfirm.RemoveNotificationsByAccount(oAccount.AccountName, True)
        Me.ctlNotifyConfirm.RemoveNotificationsByAccount(oAccount.AccountName, False)
        Me.ctlNotifyConfirm.RemoveConfirmationsByAccount(oAccount.AccountName, True)
        Me.ctlNotifyConfirm.RemoveConfirmationsByAccount(oAccount.AccountName, False)
    End Sub
    ''' <summary>
    ''' Adding, changing, equity-curve and update events need no action in this form.
    ''' </summary>
    Private Sub AccountAdded(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountAdded
    End Sub
    Private Sub AccountChanged(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountChanged
    End Sub
    Private Sub EquityCurveUpdated(ByVal oAccount As IAccount) Implements IAccountEventsNotify.EquityCurveUpdated
    End Sub
    ''' <summary>
    ''' The new default account is passed on to the control.
    ''' </summary>
    Private Sub AccountDefaultChanged(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountDefaultChanged
        Me.ctlNotifyConfirm.DefaultAccountChanged(oAccount)
    End Sub
    Private Sub AccountUpdated(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountUpdated
    End Sub

    Private ReadOnly Property IAccountEventsNotify_Name() As String Implements IAccountEventsNotify.Name
        Get
            Return (Me.Name)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Caption, button text and tooltip are all passed through TL so they follow the current
    ''' language.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Current Order Confirmations")
        Me.cmdClose.Text = TL("&Close")
        Me.ttMain.SetToolTip(Me.cmdClose, TL("Close Current Order Confirmations List."))
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ctlBase.SetControlSize(Me.ctlNotifyConfirm, Me.lblctlNotificationConfirmation)
    End Sub

End Class
