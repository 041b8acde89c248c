Option Strict Off
Option Explicit On

Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports CallaRo

''' <summary>
''' Stand-in for the platform shell's signal watch (078's IOTSignalWatch), written for this project:
''' the shell (charts, watch list, data feed) is not rebuilt. It answers the members that the
''' brokerage engine (079) calls: the mode the start sets, the app folder, the periodicities loaded
''' (the day), the data objects of symbols (CRTData, over the start's bar files), the main window's
''' details (no window), and the shell's notices (charts, watch list, broker connection), which it
''' takes and drops. The brokerage agreement is not signed (False), and no symbol database is open
''' (GetSymbol gives Nothing); its stops are those the host gives it (Stops). Any other member throws. The interface is answered through a
''' transparent proxy, so that only these members are written.
''' </summary>
Public Class CSignalWatch
    Inherits RealProxy

    ''' <summary>The shell's mode, as the start sets it (real time by default: the data feed ticks)</summary>
    Public Mode As enuMode = enuMode.RealTime

    ''' <summary>The creator of plottables by ProgID, the indicator library</summary>
    Public CreatePlottable As Func(Of String, Object)
    Public IndicatorLib As CIndicatorLibBase
    ''' <summary>The stops the shell offers (ProgID, name), as the host gives them (none by default)</summary>
    Public ReadOnly Stops As New SortedList(Of String, String)

    Private ReadOnly moData As New Dictionary(Of String, CRTData)(StringComparer.OrdinalIgnoreCase)

    ' The notices of the shell that the engine sends and that change nothing here
    Private Shared ReadOnly masNotices() As String = {"RefreshChart", "RefreshCharts", "RefreshRowFL", "SetBroker", "BrokerReconnected", "BrokerDisconnected",
        "EliteConnectionUpdate", "SetEliteTraderConnection", "RefreshBrokerList", "PerformDalrizaSubCheck", "NotificationsAlert", "EnableTrendlineAlert",
        "RemoveTrendlineAlert", "RemoveFulcrum", "SubscribeAnalyzeNotification", "UnSubscribeAnalyzeNotification", "PeriodicityCompression", "ReplaceChart", "SwitchSessionsView"}

    Public Sub New()
        MyBase.New(GetType(IOTSignalWatch))
    End Sub

    ''' <summary>The signal watch as the engine takes it</summary>
    Public ReadOnly Property SignalWatch As IOTSignalWatch
        Get
            Return CType(GetTransparentProxy(), IOTSignalWatch)
        End Get
    End Property

    ''' <summary>A symbol's data object (made on first use)</summary>
    Public Function Data(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As CRTData
        Dim oData As CRTData = Nothing
        If Not moData.TryGetValue(sSymbol, oData) Then
            oData = New CRTData(sSymbol, sCountry, sExchange, nSymbolType)
            moData.Add(sSymbol, oData)
        End If
        Return oData
    End Function

    Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
        Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
        Dim aoArgs() As Object = oCall.Args
        Dim oResult As Object = Nothing
        Select Case oCall.MethodName
            Case "get_Mode" : oResult = Mode
            Case "get_AppPath" : oResult = PelviLix.modAppUtils.AppPath
            Case "get_Periodicity" : oResult = enuPeriodicity.Daily
            Case "get_Compression" : oResult = 1S
            Case "IndicatorLib" : oResult = IndicatorLib
            Case "CreatePlottable" : oResult = CreatePlottable(CStr(aoArgs(0)))
            Case "LoadedPCs"
                aoArgs(0) = New enuPeriodicity() {enuPeriodicity.Daily}
                aoArgs(1) = New Short() {1}
                oResult = 1
            Case "GetDataReference", "GetDataReferenceEx"
                Dim oData As CRTData = Data(CStr(aoArgs(0)), CStr(aoArgs(1)), CStr(aoArgs(2)), CType(aoArgs(3), enuSymbolType))
                oData.Advise(TryCast(aoArgs(4), IOTDataNotify))
                oResult = oData.RTData
            Case "GetAllStops"
                aoArgs(0) = Stops.Values.ToArray() : aoArgs(1) = Stops.Keys.ToArray()
                oResult = Stops.Count
            Case "FreeDataReference", "FreeDataReferenceEx"
            Case "MainWindowDetails", "MainChartDetails" : aoArgs(0) = New CWindowInfo
            Case "MainHandle" : oResult = 0
            Case "GetSymbol" : oResult = Nothing
            Case "DoBrokerageAgreementCheck" : oResult = False
            Case "ResetOpenPositions" : oResult = True
            Case "IsCharted" : oResult = False
            Case "get_ProfileName" : oResult = If(PelviLix.modUtilityMain.goProfile Is Nothing, "", PelviLix.modUtilityMain.goProfile.Name)
            Case Else
                If Array.IndexOf(masNotices, oCall.MethodName) < 0 Then Return New ReturnMessage(New NotImplementedException("The signal watch stand-in does not answer " & oCall.MethodName), oCall)
        End Select
        Return New ReturnMessage(oResult, aoArgs, aoArgs.Length, oCall.LogicalCallContext, oCall)
    End Function

    ''' <summary>The main window's details: there is no window</summary>
    Private Class CWindowInfo
        Implements IWindowInfo
        Public ReadOnly Property Handle As Integer Implements IWindowInfo.Handle
        Public ReadOnly Property Left As Integer Implements IWindowInfo.Left
        Public ReadOnly Property Top As Integer Implements IWindowInfo.Top
        Public ReadOnly Property Width As Integer Implements IWindowInfo.Width
        Public ReadOnly Property Height As Integer Implements IWindowInfo.Height
        Public ReadOnly Property ScaleLeft As Integer Implements IWindowInfo.ScaleLeft
        Public ReadOnly Property ScaleTop As Integer Implements IWindowInfo.ScaleTop
        Public ReadOnly Property ScaleWidth As Integer Implements IWindowInfo.ScaleWidth
        Public ReadOnly Property ScaleHeight As Integer Implements IWindowInfo.ScaleHeight
        Public Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) Implements IWindowInfo.MoveIt
        End Sub
        Public Sub Refresh() Implements IWindowInfo.Refresh
        End Sub
        Public Sub Close() Implements IWindowInfo.Close
        End Sub
        Public Property WindowID As Short Implements IWindowInfo.WindowID
        Public Property WindowState As Short Implements IWindowInfo.WindowState
        Public ReadOnly Property IsFormClosed As Boolean = True Implements IWindowInfo.IsFormClosed
    End Class

End Class
