' A form that wraps the ctlAlerts grid. It passes add, update and remove calls from its owner down
' to the grid, and re-raises the grid's add, edit, delete and double-click events upward.
' Initialize must run before the form is shown, because it stores the parent window handle that
' Load uses. Closing the form normally only hides it. Only Shutdown saves the settings and lets
' the form really close.
Option Strict Off
Option Explicit On


Imports System.ComponentModel
Imports CallaRo
Imports PelviLix
Imports EvmeRen
Imports QuariRex

Friend Class frmAlertsViewer
	
	Private WithEvents ctlAlerts As New ctlAlerts
	
	''' <summary>
	''' mbShutdown is False until Shutdown runs, and Closing checks it to choose between hiding and
	''' closing.
	''' </summary>
	Private mbShutdown, mbHookInstalled As Boolean
	''' <summary>
	''' This is set in Initialize and read in Load to attach the form to its parent window.
	''' </summary>
	Private mnParentHandle As Integer

    Friend Event OnReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Friend Event OnAddAlert()
    Friend Event OnEditAlert(ByVal nAlertID As Integer)
    Friend Event OnDeleteAlert(ByVal nAlertID As Integer)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Current Alerts")
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        Me.ctlAlerts.SetControlSize(lblctlAlerts)
    End Sub

    Private Sub frmAlertsViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oIni As New PelviLix.CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

        oIni.RestoreFormPosition(Me, Me.Location, Me.Size)
        oIni.Dispose()

        CFormUtils.SetParentWindow(mnParentHandle, Me.Handle.ToInt32)
    End Sub

    Private Sub frmAlertsViewer_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' If Shutdown has not run, the close is cancelled and the form is hidden, so the form
        ' keeps its alerts and can be shown again.
        If Not mbShutdown Then
            Me.Hide()
            e.Cancel = True
        End If

    End Sub

    Private Sub ctlAlerts_OnGridDoubleClick(ByVal sender As Object, ByVal e As ctlAlerts.GridClickEventArgs) Handles ctlAlerts.OnGridDoubleClick
        ' Double-clicks the grid does not mark as valid raise no event.
        If e.bValidClick Then
            RaiseEvent OnReplaceChart(e.sSymbol, e.sCountry, e.sExchange, e.nSymbolType, e.nPeriodicity, e.nCompression)
        End If
    End Sub

    Private Sub ctlAlerts_OnAddAlert() Handles ctlAlerts.OnAddAlert
        RaiseEvent OnAddAlert()
    End Sub

    Private Sub ctlAlerts_OnEditAlert(ByVal nAlertID As Integer) Handles ctlAlerts.OnEditAlert
        RaiseEvent OnEditAlert(nAlertID)
    End Sub

    Private Sub ctlAlerts_OnDeleteAlert(ByVal nAlertID As Integer) Handles ctlAlerts.OnDeleteAlert
        RaiseEvent OnDeleteAlert(nAlertID)
    End Sub

    Friend Sub Initialize(ByVal nParentHandle As Integer)
        Dim oIni As New PelviLix.CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

        mnParentHandle = nParentHandle
        ctlAlerts.Initialize(oIni)

        oIni.Dispose()
    End Sub

    Friend Sub AddAlert(ByVal oAlert As IAlert)
        ctlAlerts.AddAlert(oAlert)
    End Sub

    Friend Sub UpdateAlert(ByVal oAlert As IAlert)
        ctlAlerts.UpdateAlert(oAlert)
    End Sub

    Friend Sub RemoveAlert(ByVal nAlertID As Integer)
        ctlAlerts.RemoveAlert(nAlertID)
    End Sub

    Friend Sub Shutdown()
        Dim oIni As New PelviLix.CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

        ' The grid writes its own settings to the same store before that store is disposed.
        ctlAlerts.Terminate(oIni)

        oIni.SaveFormPosition(Me)
        oIni.Dispose()

        ' The flag must be set before Close is called, or Closing would cancel the close and only
        ' hide the form.
        mbShutdown = True
        Me.Close()
    End Sub

End Class
