' Keeps the application's value, trendline, signal, indicator and pattern alerts in memory, stores
' them through CAlertData, and decides when each one fires. At construction the stored alerts are
' loaded into two caches: one maps alert ID to alert, the other maps a symbol key to a list of
' IDs. AddAlertToCache and RemoveAlertFromCache keep these two caches in step, and they also
' subscribe or unsubscribe symbols with the data manager. Ticks, analyzer votes and pattern
' notifications go through ProcessAlerts or ProcessAlertsForPatterns into CheckAlert. CheckAlert
' evaluates the condition, updates the status, runs the chosen notifications and rearms recurring
' kinds by storing a hit copy. User changes arrive through modal edit dialogs and viewer events
' and are written back to storage and the viewer.
#Region " Imports "

Imports System
Imports System.Collections
Imports System.Drawing

Imports CallaRo

Imports BelleTec
Imports QuariRex

Imports PelviLix
Imports CALMEVIA
#End Region

#Region " PridaTia "

''' <summary>
''' Serves as the alert manager and also as the listener given to both the data manager and the
''' analyze manager, so user edits and incoming notifications work on the same caches.
''' </summary>
Public Class CAlertManager
    Implements CallaRo.IAlertManager
    Implements CallaRo.IOTDataNotify
    Implements CallaRo.INSAnalyzeNotify

#Region " Variables "

    'class references
    Private moDataManager As IDataManager
    Private moAnalyzeManager As IAnalyzeManager
    Private moOTUtility As IOTUtility

    'local variables
    Private mcolSignalAlert As Generic.SortedList(Of String, String)
    ''' <summary>
    ''' Both lists are keyed by CAlertUtil.SignalKey. The signal list holds the last signal value
    ''' plus trade date that raised alerts; this one holds only the last trade date text. NotifyVote
    ''' uses them to skip repeats within one trade period.
    ''' </summary>
    Private mcolIndicatorAlert As Generic.SortedList(Of String, String)
    ''' <summary>
    ''' Storage for alert rows; adds, updates and removals are written here and mirrored in the
    ''' caches below.
    ''' </summary>
    Private moAlertData As CAlertData
    ''' <summary>
    ''' Maps a CollectionKey built from symbol, country, exchange and symbol type to an ArrayList of
    ''' alert IDs. All Symbols alerts sit under the key built from the CAlertUtil defaults, which
    ''' ProcessAlerts looks up for implied and indicator checks.
    ''' </summary>
    Private mcolAlertTracker As Collections.SortedList
    ''' <summary>
    ''' Maps alert ID to IAlert. Keys are always added as Integer AlertID values, which SortedList
    ''' needs because it compares keys with each other, and lookups also pass Integers.
    ''' </summary>
    Private mcolAlerts As Collections.SortedList

    'ui components
    Private WithEvents moAlertsViewer As frmAlertsViewer

#End Region   'Variables

#Region " Construction"

    ''' <summary>
    ''' Order matters here. The viewer must exist before the cache is filled, because
    ''' AddAlertToCache adds every alert to it, and alerts are compiled only after they are cached.
    ''' </summary>
    Public Sub New(ByVal oDataManager As IDataManager, _
                   ByVal oAnalyzeManager As IAnalyzeManager, _
                   ByVal oOTUtility As IOTUtility, _
                   ByVal sDBPath As String)

        Dim colAlerts As Collections.ArrayList
        Dim oWindowInfo As IWindowInfo

        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moOTUtility = oOTUtility
        moAlertData = New CAlertData(sDBPath)
        mcolAlertTracker = New Collections.SortedList
        mcolAlerts = New Collections.SortedList

        mcolSignalAlert = New Generic.SortedList(Of String, String)
        mcolIndicatorAlert = New Generic.SortedList(Of String, String)

        moAlertsViewer = New frmAlertsViewer
        ' MainWindowDetails fills oWindowInfo by reference; its Handle ties the viewer to the main
        ' window.
        moOTUtility.MainWindowDetails(oWindowInfo)
        moAlertsViewer.Initialize(oWindowInfo.Handle)

        ' Registers this object as a listener with both managers; Dispose undoes both
        ' registrations.
        moDataManager.AddNotify(Me)
        moAnalyzeManager.Notify(Me)

        ' Cleanup runs on the store before loading, so the cache is built from the cleaned rows.
        moAlertData.CleanupAlerts()

        ' When LoadAlerts reports failure, the caches stay empty. InitializeCache also leaves them
        ' untouched for an empty list.
        If moAlertData.LoadAlerts(colAlerts) = True Then
            InitializeCache(colAlerts)
        End If

        ' Compiles each cached Active alert, then refreshes the strategy delegates.
        Me.Compile()

    End Sub


#End Region   'Construction

#Region " Dispose "

    ' Purpose : Dispose
    Public Sub Dispose() Implements System.IDisposable.Dispose

        ' Unregisters first, so no tick or vote reaches CheckAlert while the viewer and store
        ' below are being shut down.
        moDataManager.RemoveNotify(Me)
        moAnalyzeManager.UnNotify(Me)

        moAlertsViewer.Shutdown()
        moAlertData.Dispose()

        moDataManager = Nothing
        moAnalyzeManager = Nothing

        moAlertsViewer = Nothing
        moAlertData = Nothing

        moOTUtility = Nothing

        ' Finalization is suppressed because the references are released here.
        GC.SuppressFinalize(Me)

    End Sub

    ' Purpose : Arrays can't be disposed so manually remove them from the collection
    Private Sub RemoveCollection(ByVal ncolGroupSymbols As Microsoft.VisualBasic.Collection)

        ' A Nothing collection is ignored.
        If IsNothing(ncolGroupSymbols) = False Then
            While ncolGroupSymbols.Count > 0
                ' Microsoft.VisualBasic.Collection is 1-based, so removing item 1 until Count
                ' reaches zero empties it from the front.
                ncolGroupSymbols.Remove(1)
            End While
        End If

    End Sub

#End Region

#Region " IAlertManager "

    ' Purpose : Add a Group alert (not implemented)
    Private Function AddGroupAlert(ByVal sGroup As String, _
                                   ByRef asSymbol() As String, _
                                   ByRef asCountry() As String, _
                                   ByRef asExchange() As String, _
                                   ByRef anSymbolType() As CallaRo.enuSymbolType, _
                                   ByRef nAlertID As Integer) As Boolean Implements CallaRo.IAlertManager.AddGroupAlert

        Return False

    End Function

    ' Purpose : Add an alert.  If the alert is on this symbol, still add a new one.
    Private Function AddRegularAlert(ByVal oSymbol As CallaRo.LandeBex, ByVal fPrice As Single, bChart As Boolean, _
                                     ByRef nAlertID As Integer) As Boolean Implements CallaRo.IAlertManager.AddRegularAlert

        ' Returns False without a dialog when LoadedPCs reports zero loaded
        ' periodicity/compression pairs. The arrays it fills become the pairs the edit dialog
        ' offers.
        Dim oAlert As IAlert
        Dim oEditAlert As frmEditAlert
        Dim eResult As DialogResult
        Dim anPeriodicities() As CallaRo.enuPeriodicity
        Dim anPCCompressions() As Short

        'check if we have periodicity/compressions loaded
        If moOTUtility.LoadedPCs(anPeriodicities, anPCCompressions) = 0 Then Return False

        'Check if this alert already exists
        If oSymbol Is Nothing = False Then
            ' check all symbol information here
            Dim bRTAlert As Boolean
            ' Duplicate guard for a known symbol: only an Active value alert with the same symbol
            ' identity and the same limit blocks the add. Alerts of other kinds on the symbol
            ' never prevent a new one.
            For nIdx = 0 To mcolAlerts.Count - 1
                oAlert = mcolAlerts.GetByIndex(nIdx)
                ' bRTAlert is True for every RTField outside the pattern, group and signal kinds,
                ' meaning alerts that compare a field value against Limit.
                bRTAlert = Not (oAlert.RTField = CallaRo.IAlertManager.enuAlertType.PatternsIndividual _
                            Or oAlert.RTField = CallaRo.IAlertManager.enuAlertType.PatternsAll _
                            Or oAlert.RTField = CallaRo.IAlertManager.enuAlertType.PatternsGroup _
                            Or oAlert.RTField = CallaRo.IAlertManager.enuAlertType.GroupReference _
                            Or oAlert.RTField = CallaRo.IAlertManager.enuAlertType.Signals _
                            Or oAlert.RTField = CallaRo.IAlertManager.enuAlertType.GroupIndividual)

                ' Symbol, country and exchange are compared with vbTextCompare, so case
                ' differences still count as the same symbol. The symbol type must match exactly.
                If StrComp(oAlert.Symbol, oSymbol.Symbol, vbTextCompare) = 0 _
                AndAlso StrComp(oAlert.Country, oSymbol.Country, vbTextCompare) = 0 _
                AndAlso StrComp(oAlert.Exchange, oSymbol.Exchange, vbTextCompare) = 0 _
                AndAlso oAlert.SymbolType = oSymbol.SymbolType Then
                    If bRTAlert Then
                        ' The price is turned into text with Format and parsed back before it is
                        ' compared with the stored Limit. The comparison therefore uses the value
                        ' as it reads back from its default text form; for example, 12.5 goes to
                        ' "12.5" and back to 12.5.
                        If oAlert.Limit = CSng(Format(fPrice)) _
                        AndAlso oAlert.Status = CallaRo.IAlertManager.enuAlertStatus.Active Then Return False
                    End If
                End If
            Next
        End If

        oAlert = New CVTAlert
        oEditAlert = New frmEditAlert()

        Dim sSymbol As String
        If oSymbol Is Nothing = False Then
            sSymbol = oSymbol.Symbol
        Else
            ' With no symbol, as when the viewer's add button calls in with Nothing and price 0,
            ' the dialog opens with an empty symbol and the duplicate guard above is skipped.
            sSymbol = String.Empty
        End If

        oEditAlert.Initialize(sSymbol, anPeriodicities, anPCCompressions, moOTUtility)
        oEditAlert.InitRegularAlert(sSymbol, fPrice)

        ' Modal: the call blocks until the user closes the dialog.
        eResult = oEditAlert.ShowDialog

        'check if alert should be added
        AddRegularAlert = eResult = DialogResult.OK

        ' The function's result is whether the user pressed OK, even if the store then rejects the
        ' alert. nAlertID is written only when AddAlert succeeds; otherwise it keeps the caller's
        ' value.
        If AddRegularAlert = True Then
            oEditAlert.GetValues(oAlert)
            If moAlertData.AddAlert(oAlert) = True Then
                AddAlertToCache(oAlert)
                ' Compiled once it is cached, as the constructor's Compile does for loaded Active
                ' alerts.
                oAlert.Compile()
                nAlertID = oAlert.AlertID
            End If
        End If

        ' The dialog is disposed on every path that created it, whether or not the user pressed
        ' OK.
        oEditAlert.Dispose()

    End Function


    ' Purpose : add a trendline alert
    Public Sub AddTrendlineAlert(ByVal oSymbol As CallaRo.LandeBex, _
                                 ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                 ByVal nCompression As Short, _
                                 ByVal dCreateDate As Date, _
                                 ByVal dX1 As Date, _
                                 ByVal fY1 As Single, _
                                 ByVal dX2 As Date, _
                                 ByVal fY2 As Single, _
                                 ByRef nAlertID As Integer, _
                                 ByRef nRTField As CallaRo.IAlertManager.enuAlertType) Implements CallaRo.IAlertManager.AddTrendlineAlert

        ' oSymbol must not be Nothing, because it is read in the duplicate loop and in the
        ' direction calculation without a check. When no periodicity/compression pairs are loaded,
        ' the method exits with both ByRef outputs untouched.
        Dim oAlert As IAlert
        Dim oEditAlert As frmEditAlert
        Dim eResult As DialogResult
        Dim anPeriodicities() As CallaRo.enuPeriodicity
        Dim anPCCompressions() As Short

        'check if we have periodicity/compressions loaded
        If moOTUtility.LoadedPCs(anPeriodicities, anPCCompressions) = 0 Then Exit Sub

        'Check if this alert already exists
        Dim bPriceAbove As Boolean
        For nIdx = 0 To mcolAlerts.Count - 1
            oAlert = mcolAlerts.GetByIndex(nIdx)

            ' Unlike AddRegularAlert, the identity fields here are compared with =, which follows
            ' the file's Option Compare setting rather than vbTextCompare. The pair, both
            ' trendline points and Active status must all match.
            If oAlert.Symbol = oSymbol.Symbol _
            AndAlso oAlert.SymbolType = oSymbol.SymbolType _
            AndAlso oAlert.Country = oSymbol.Country _
            AndAlso oAlert.Exchange = oSymbol.Exchange _
            AndAlso oAlert.Periodicity = nPeriodicity _
            AndAlso oAlert.Compression = nCompression _
            AndAlso oAlert.TrendlineDate1 = dX1 _
            AndAlso oAlert.TrendlineDate2 = dX2 _
            AndAlso oAlert.TrendlinePrice1 = fY1 _
            AndAlso oAlert.TrendlinePrice2 = fY2 _
            AndAlso oAlert.Status = CallaRo.IAlertManager.enuAlertStatus.Active Then

                ' An existing Active match is returned through the ByRef outputs and no dialog is
                ' shown, so the same line on the same chart pair does not get a second alert.
                nAlertID = oAlert.AlertID
                nRTField = oAlert.RTField
                Exit Sub
            End If
        Next

        oAlert = New CVTAlert
        oEditAlert = New frmEditAlert()

        ' The returned Boolean is ignored. If the direction cannot be computed, bPriceAbove stays
        ' False and the dialog starts from that.
        CalculateTrendlineDirection(oSymbol, nPeriodicity, nCompression, dCreateDate, dX1, fY1, dX2, fY2, bPriceAbove)

        oEditAlert.Initialize(oSymbol.Symbol, anPeriodicities, anPCCompressions, moOTUtility)
        oEditAlert.InitTrendlineAlert(oSymbol.Symbol, nPeriodicity, nCompression, dCreateDate, dX1, fY1, dX2, fY2, bPriceAbove)

        eResult = oEditAlert.ShowDialog()

        ' Cancel leaves nAlertID and nRTField untouched. On OK, both are set only when the store
        ' accepts the alert.
        If eResult = DialogResult.OK Then
            oEditAlert.GetValues(oAlert)

            If moAlertData.AddAlert(oAlert) = True Then
                AddAlertToCache(oAlert)

                nAlertID = oAlert.AlertID

                nRTField = oAlert.RTField
            End If
        End If

        oEditAlert.Dispose()

    End Sub

    ' Purpose : Calculate the direction of the trendlines price and set it
    Private Function CalculateTrendlineDirection(ByVal oSymbol As CallaRo.LandeBex, _
                                                 ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                                 ByVal nCompression As Short, _
                                                 ByVal dCreateDate As Date, _
                                                 ByVal dX1 As Date, _
                                                 ByVal fY1 As Single, _
                                                 ByVal dX2 As Date, _
                                                 ByVal fY2 As Single, _
                                                 ByRef bPriceAbove As Boolean) As Boolean

        Dim nBarNumber As Integer
        Dim dLastBarDate As Date
        Dim dLastBarValue As Double
        Dim oDP As CallaRo.COTDPBase
        Dim fClosingValue As Single
        Dim oRTData As CallaRo.IOTRTData
        Dim bMustFreeDO As Boolean = False

        ' If no data object for the symbol is held yet, one is obtained just for this calculation
        ' and flagged, so the Finally block releases it. An object that is already held is left
        ' alone.
        If moDataManager.ContainsDataObject(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType) = False Then
            moDataManager.ObtainDataObject(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType)
            bMustFreeDO = True
        End If

        ' The Finally block also runs on each early Return inside the Try, so an obtained object
        ' is freed on every exit.
        Try
            oRTData = moDataManager.GetDataObject(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType)
            If oRTData Is Nothing Then Return False


            oDP = oRTData.DP(nPeriodicity, nCompression)
            If oDP Is Nothing Then Return False


            ' Only the last bar's value is used; the bar number and date outputs are ignored.
            moDataManager.GetLastBarInfo(oDP, False, nBarNumber, dLastBarDate, dLastBarValue)
            ' bPriceAbove means the trendline's value at the creation date lies above the last
            ' bar's value; for example, a line value of 105 against a last value of 100 gives
            ' True. A last value of zero or less leaves bPriceAbove unchanged, yet the method
            ' still returns True.
            If CalcTrendlineLimit(oRTData, nPeriodicity, nCompression, dCreateDate, dX1, fY1, dX2, fY2, fClosingValue) = True Then
                If dLastBarValue > 0 Then
                    bPriceAbove = fClosingValue > dLastBarValue
                End If
                Return True
            End If

        Finally
            If bMustFreeDO Then moDataManager.FreeDataObject(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType)
        End Try

        ' Reached when CalcTrendlineLimit cannot compute a value at the creation date.
        Return False

    End Function

    ' Purpose : edit an alert
    Private Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As CallaRo.IAlertManager.enuAlertType, _
                         ByVal oSymbol As CallaRo.LandeBex) Implements CallaRo.IAlertManager.EditAlert

        Dim anPeriodicities() As CallaRo.enuPeriodicity
        Dim anPCCompressions() As Short
        Dim oAlert As IAlert
        Dim oEditAlert As frmEditAlert
        Dim eResult As DialogResult

        'check if we have periodicity/compressions loaded
        If moOTUtility.LoadedPCs(anPeriodicities, anPCCompressions) = 0 Then Exit Sub

        ' An ID that is not cached is ignored, as are calls made while no pairs are loaded.
        If mcolAlerts.Contains(nAlertID) = False Then Exit Sub

        oAlert = CType(mcolAlerts(nAlertID), IAlert)
        oEditAlert = New frmEditAlert()
        oEditAlert.Initialize(oAlert.Symbol, anPeriodicities, anPCCompressions, moOTUtility)
        ' The dialog is prefilled from the cached alert itself, and GetValues later writes back
        ' into that same object.
        oEditAlert.InitData(oAlert)

        eResult = oEditAlert.ShowDialog()

        If eResult = DialogResult.OK Then
            ' Removed from the cache before GetValues because the tracker key is built from the
            ' alert's symbol fields. Removing after an edit that changed the symbol would look
            ' under the new key and leave the old entry behind.
            RemoveAlertFromCache(nAlertID)
            oEditAlert.GetValues(oAlert)
            moAlertData.UpdateAlert(oAlert)
            ' Re-added under the possibly new key. AddAlertToCache also re-subscribes the symbol
            ' for ticks when the alert is Active.
            AddAlertToCache(oAlert)
            moAlertsViewer.UpdateAlert(oAlert)

            ' Recompiled so the edited settings apply; nRTField reports the possibly changed alert
            ' type to the caller.
            oAlert.Compile()

            nRTField = oAlert.RTField
        End If

        oEditAlert.Dispose()

    End Sub

    ' Purpose : update an alert's value (ie the trendline's)
    Public Sub UpdateAlert(ByVal nAlertID As Integer, _
                                ByVal dX1 As Date, _
                                ByVal fY1 As Single, _
                                ByVal dX2 As Date, _
                                ByVal fY2 As Single) Implements CallaRo.IAlertManager.UpdateAlert
        Dim oAlert As IAlert

        If mcolAlerts.Contains(nAlertID) = False Then
            Exit Sub
        End If

        oAlert = CType(mcolAlerts(nAlertID), IAlert)

        If oAlert Is Nothing = False Then

            ' Trendline alerts take both new points. Any other alert takes only fY1 as its new
            ' Limit and ignores the dates and fY2. The cache key is not touched, since no symbol
            ' field changes.
            If oAlert.Trendline = True Then
                oAlert.TrendlineDate1 = dX1
                oAlert.TrendlineDate2 = dX2
                oAlert.TrendlinePrice1 = fY1
                oAlert.TrendlinePrice2 = fY2
            Else
                oAlert.Limit = fY1
            End If

            ' Written to the store and the viewer only; an unknown ID or a Nothing entry changes
            ' nothing.
            moAlertData.UpdateAlert(oAlert)
            moAlertsViewer.UpdateAlert(oAlert)

        End If

    End Sub

    ' Purpose : remove the alert
    Private Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean) Implements CallaRo.IAlertManager.RemoveAlert

        Dim oAlert As IAlert

        If mcolAlerts.Contains(nAlertID) Then
            oAlert = CType(mcolAlerts(nAlertID), IAlert)
            ' A trendline alert also has its chart-side alert removed through the utility, with
            ' bRemoveChart passed through unchanged.
            If oAlert.Trendline Then
                moOTUtility.RemoveTrendlineAlert(oAlert.Symbol, oAlert.Country, oAlert.Exchange, _
                                                 oAlert.SymbolType, oAlert.AlertID, bRemoveChart)
            End If
            RemoveAlertFromCache(nAlertID)
        End If
        ' The store removal runs even when the ID is not cached, so a row missing from the cache
        ' is still deleted.
        moAlertData.RemoveAlert(nAlertID)

    End Sub

    ' Purpose : view the alerts
    Private Sub ViewAlerts() Implements CallaRo.IAlertManager.ViewAlerts

        If moAlertsViewer Is Nothing Then Exit Sub

        ' Setting Normal first makes a minimized viewer visible before it is shown and raised.
        moAlertsViewer.WindowState = FormWindowState.Normal
        moAlertsViewer.Show()
        moAlertsViewer.BringToFront()
    End Sub

    ' Purpose : hide the alerts
    Private Sub HideAlerts() Implements CallaRo.IAlertManager.HideAlerts

        If moAlertsViewer Is Nothing Then Exit Sub
        ' Hides without disposing, so ViewAlerts can show the same form again.
        moAlertsViewer.Hide()

    End Sub

    ' Purpose : Import all alerts from an alert database (old version 1)
    Private Sub ImportAlerts(ByVal sPortfolioDBPath As String, _
                             ByVal sOTDBPath As String) Implements CallaRo.IAlertManager.ImportAlerts

        Dim oDBEngine As dao.Database
        Dim oAlertList As dao.Recordset
        Dim oSymbol As CallaRo.LandeBex
        Dim oAlert As CallaRo.IAlert
        Dim sSQL As String

        ' The database is opened before the Try, so a failing OpenDatabase leaves nothing to
        ' close. Once inside the Try, the Finally closes the recordset, if one was opened, and
        ' then the database.
        oDBEngine = goDBEngine.OpenDatabase(sPortfolioDBPath)
        Try
        sSQL = "Select * From [Alerts]"
        ' Forward-only recordset: every row of the Alerts table is read once, in order.
        oAlertList = oDBEngine.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly)

        While oAlertList.EOF = False

            'fill in the new object
            oAlert = New CVTAlert
            ' Each field is read through ScreenForNull with a per-field fallback: an empty string,
            ' zero, False, Weekly or a fixed default date.
            oAlert.Symbol = ScreenForNull(oAlertList.Fields("Symbol").Value, "")

            ' The symbol is looked up with an empty country. Rows whose symbol is found, or whose
            ' symbol is the All Symbols marker, are imported; all others are dropped.
            Call moOTUtility.GetSymbolInfo(oAlert.Symbol, "", oSymbol)
            'If we found an import-able symbol or it was an "All Symbols" alert
            If StrComp(oAlert.Symbol, CAlertUtil.AllSymbols, vbTextCompare) = 0 _
            Or Not oSymbol Is Nothing Then

                ' All Symbols alerts take the CAlertUtil default country, exchange and type, which
                ' is also the key ProcessAlerts uses to find them.
                If StrComp(oAlert.Symbol, CAlertUtil.AllSymbols, vbTextCompare) = 0 Then
                    oAlert.Country = CAlertUtil.DefaultCountry
                    oAlert.Exchange = CAlertUtil.DefaultExchange
                    oAlert.SymbolType = CAlertUtil.DefaultSymbolType
                Else
                    oAlert.Country = oSymbol.Country
                    oAlert.Exchange = oSymbol.Exchange
                    oAlert.SymbolType = oSymbol.SymbolType
                End If

                oAlert.DirectionBelow = ScreenForNull(oAlertList.Fields("Direction_Below").Value, "")
                oAlert.RTField = ScreenForNull(oAlertList.Fields("RTField").Value, 0)
                oAlert.Status = ScreenForNull(oAlertList.Fields("Status").Value, 0)
                oAlert.GTC = ScreenForNull(oAlertList.Fields("GTC").Value, False)
                oAlert.DateCreated = ScreenForNull(oAlertList.Fields("DateCreated").Value, #1/1/1970#)
                oAlert.AlertType = ScreenForNull(oAlertList.Fields("AlertType").Value, 0)
                oAlert.WAVPath = ScreenForNull(oAlertList.Fields("WAV Path").Value, "")
                oAlert.DateHit = ScreenForNull(oAlertList.Fields("DateHit").Value, #1/1/1970#)
                oAlert.RTValueHit = ScreenForNull(oAlertList.Fields("RTValueHit").Value, 0.0F)
                oAlert.Periodicity = CType(ScreenForNull(oAlertList.Fields("Periodicity").Value, CallaRo.enuPeriodicity.Weekly), CallaRo.enuPeriodicity)
                oAlert.Compression = ScreenForNull(oAlertList.Fields("Compression").Value, 0S)
                oAlert.Trendline = ScreenForNull(oAlertList.Fields("Trendline").Value, False)
                oAlert.TrendlineDate1 = ScreenForNull(oAlertList.Fields("TrendlineDate1").Value, #1/1/1970#)
                oAlert.TrendlineDate2 = ScreenForNull(oAlertList.Fields("TrendlineDate2").Value, #1/1/1970#)
                oAlert.TrendlinePrice1 = ScreenForNull(oAlertList.Fields("TrendlinePrice1").Value, 0.0F)
                oAlert.TrendlinePrice2 = ScreenForNull(oAlertList.Fields("TrendlinePrice2").Value, 0.0F)

                ' The store result is ignored, so the alert enters the cache and the viewer even
                ' if AddAlert reports failure.
                Call moAlertData.AddAlert(oAlert)
                Call AddAlertToCache(oAlert)

                ' Trendline alerts have their graphical objects copied from the chart database.
                ' This repeats for every trendline alert on the same symbol.
                If oAlert.Trendline Then
                    'move the corresponding graphical objects too
                    Call ImportGOs(sOTDBPath, oAlert.Symbol, oAlert.Country, oAlert.Exchange, _
                                   oAlert.SymbolType)
                End If
            Else
                'you get here only if the symbol was not found in the symbol database
                oAlert = Nothing
            End If
            ' Advances the forward-only cursor; without it the loop would never reach EOF.
            oAlertList.MoveNext()
        End While

        Finally
            If oAlertList IsNot Nothing Then oAlertList.Close()
            oDBEngine.Close()
            oAlertList = Nothing
            oDBEngine = Nothing
        End Try

    End Sub

    ' Purpose : Import Graphical Objects
    Private Sub ImportGOs(ByVal sDBPath As String, _
                          ByVal sSymbol As String, _
                          ByVal sCountry As String, _
                          ByVal sExchange As String, _
                          ByVal nSymbolType As CallaRo.enuSymbolType)

        Dim oCon As PelviLix.CADOConnection
        Dim sSQL As String

        oCon = New PelviLix.CADOConnection
        ' Opens an OLE DB connection to OT.otd under the user application path, which is the
        ' destination of the copy.
        oCon.Open("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & UserAppPath() & "\OT.otd")

        'purge the objects from the destination database
        sSQL = _
        "Delete From [GraphicalObjects] " & _
        "Where [Symbol] = '" & SQLFixup(sSymbol) & "' AND " & _
        "      [Country] = '" & SQLFixup(sCountry) & "' AND " & _
        "      [Exchange] = '" & SQLFixup(sExchange) & "' AND " & _
        "      [SymbolType] = " & nSymbolType

        ' Deletes any graphical objects already stored for this symbol identity before copying, so
        ' repeated imports for one symbol end with a single copy instead of piling up duplicates.
        ' Strings pass through SQLFixup, and the symbol type is written as a number.
        oCon.ExecuteNonQuery(sSQL)
        oCon.Close()


        'copy the objects
        oCon.Open("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPath)

        ' The same connection object is reopened on the source database. The Insert names OT.otd
        ' in an IN clause, so matching rows flow from the source into the destination in one
        ' statement, filtered by the same four fields as the delete.
        sSQL = _
        "Insert Into [GraphicalObjects] In '" & UserAppPath() & "\OT.otd' " & _
        "Select [GraphicalObjects].* " & _
        "From [GraphicalObjects] " & _
        "Where [Symbol] = '" & SQLFixup(sSymbol) & "' AND " & _
        "      [Country] = '" & SQLFixup(sCountry) & "' AND " & _
        "      [Exchange] = '" & SQLFixup(sExchange) & "' AND " & _
        "      [SymbolType] = " & nSymbolType

        oCon.ExecuteNonQuery(sSQL)
        oCon.Close()
        oCon = Nothing

    End Sub

    Public Function AddTrendlineAlertEx(ByVal sSymbol As String, _
                                        ByVal sCountry As String, _
                                        ByVal sExchange As String, _
                                        ByVal nSymbolType As CallaRo.enuSymbolType, _
                                        ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                        ByVal nCompression As Short, _
                                        ByVal dCreationDate As Date, _
                                        ByVal dX1 As Date, _
                                        ByVal fY1 As Single, _
                                        ByVal dX2 As Date, _
                                        ByVal fY2 As Single, _
                                        ByVal nNumBands As Short, _
                                        ByRef nAlertBand As Short, _
                                        ByRef bPriceAbove As Boolean) As Integer _
                                        Implements CallaRo.IAlertManager.AddTrendlineAlertEx


    End Function

    Public Sub EditTrendlineAlert(ByVal nAlertID As Integer, _
                              ByVal dX1 As Date, _
                              ByVal fY1 As Single, _
                              ByVal dX2 As Date, _
                              ByVal fY2 As Single, _
                              ByVal nNumBands As Short, _
                              ByRef nAlertBand As Short, _
                              ByVal bAutoPriceCalc As Boolean, _
                              ByRef bPriceAbove As Boolean) Implements CallaRo.IAlertManager.EditTrendlineAlert

    End Sub

#End Region   'IAlertManager

#Region " IOTDataNotify "

    ' Purpose : return a code to describe the notify
    Private ReadOnly Property sName() As String Implements CallaRo.IOTDataNotify.Name
        Get
            ' The same name is returned for the analyze interface below.
            Return "AlertManager"
        End Get

    End Property

    ' Purpose : is this a chart instance
    Private ReadOnly Property bIsChart() As Boolean Implements CallaRo.IOTDataNotify.IsChart
        Get
            Return False  'should not get called as the class is not a chart

        End Get
    End Property

    ' Purpose : notification of new bars
    Private Sub NotifyBars(ByVal oRTData As IOTRTData, _
                           ByVal nPeriodicity As enuPeriodicity, _
                           ByVal nCompression As Short, _
                           ByVal nNumBars As Integer) Implements CallaRo.IOTDataNotify.NotifyBars

        'do nothing - unless you commence to use historical data for alerts

    End Sub

    ' Purpose : datastate change
    Private Sub NotifyChange(ByVal oRTData As IOTRTData, _
                             ByVal nMessage As enuDataChangedType, _
                             ByVal nPeriodicity As enuPeriodicity, _
                             ByVal nCompression As Short) Implements CallaRo.IOTDataNotify.NotifyChange

        ' do nothing

    End Sub

    'Purpose : data change notification
    Private Sub NotifyTick(ByVal oRTData As IOTRTData, _
                           ByVal bTrade As Boolean, _
                           ByVal bLastTick As Boolean) Implements CallaRo.IOTDataNotify.NotifyTick

        ' Ticks are evaluated only in RealTime mode. The tick's own data object selects the
        ' symbol's alert list, with no signal and no indicator check.
        If moOTUtility.Mode <> enuMode.RealTime Then Exit Sub

        'Check the alerts !!!!
        Call ProcessAlerts(oRTData, True, False, Nothing, Nothing, Nothing, "", False)

    End Sub

#End Region

#Region " IAnalyzeNotify "

    ' Purpose : Return a code to describe the notify
    Private ReadOnly Property sName1() As String Implements CallaRo.INSAnalyzeNotify.Name
        Get
            Return "AlertManager"
        End Get
    End Property

    ' Purpose : Receive analyze notification of a signal
    Private Sub NotifyVote(ByVal sSymbol As String, _
                           ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, _
                           ByVal nPeriodicity As enuPeriodicity, _
                           ByVal nCompression As Short, _
                           ByVal sProfile As String, _
                           ByVal sStrategy As String, _
                           ByVal nCurrentSignal As Integer, _
                           ByVal nCurrentAdv As Short, _
                           ByVal nPreviousSignal As Integer, _
                           ByVal nPreviousAdv As Short, _
                           ByVal nCurrentSignalUnMasked As Integer, _
                           ByVal nPreviousSignalUnMasked As Integer, _
                           ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals) Implements CallaRo.INSAnalyzeNotify.NotifyVote

        Dim oRTData As CallaRo.IOTRTData = Nothing
        Dim sSignalKey As String
        Dim bNewSignal As Boolean = True
        Dim bNewInd As Boolean = True
        Dim sSignalAlertKey As String
        Dim sIndicatorAlertKey As String
        Dim dtTradeDate As Date
        Dim oTradePeriod As CallaRo.INSTradePeriodPC
        Dim oPeriod As CPeriod
        Dim bMustFreeDO As Boolean = False


        ' Votes are acted on only in RealTime or EndOfDay mode.
        If moOTUtility.Mode <> enuMode.RealTime _
        And moOTUtility.Mode <> enuMode.EndOfDay Then Exit Sub

        ' Three branches choose the GetReferenceEx arguments. Intraday periods pair the requested
        ' pair with Daily 1, calculated time-based periods use their base pair for both, and all
        ' others pair the requested pair with its base. The resulting trade date drives the
        ' duplicate checks below.
        oPeriod = CProfile.GetPeriod(nPeriodicity, nCompression)

        'Trendline alerts working on 1 min don't trigger on 5 min bars 
        If oPeriod.BasePeriodicity = enuPeriodicity.Intraday Then
            oTradePeriod = goTradePeriodMgr.GetReferenceEx(sSymbol, sCountry, sExchange, _
                                                    nPeriodicity, nCompression, _
                                                    CallaRo.enuPeriodicity.Daily, 1, _
                                                    CallaRo.enuNSTimeZone.enuNSTimeZone_Exchange, _
                                                    0, CallaRo.enuPeriodicity.UnDefined, False, Nothing)
        ElseIf oPeriod.TimeBased AndAlso oPeriod.Calculated Then
            oTradePeriod = goTradePeriodMgr.GetReferenceEx(sSymbol, sCountry, sExchange, _
                                                        oPeriod.BasePeriodicity, oPeriod.BaseCompression, _
                                                        oPeriod.BasePeriodicity, oPeriod.BaseCompression, _
                                                        CallaRo.enuNSTimeZone.enuNSTimeZone_Exchange, _
                                                        0, CallaRo.enuPeriodicity.UnDefined, False, Nothing)
        Else
            oTradePeriod = goTradePeriodMgr.GetReferenceEx(sSymbol, sCountry, sExchange, _
                                                            nPeriodicity, nCompression, _
                                                            oPeriod.BasePeriodicity, oPeriod.BaseCompression, _
                                                            CallaRo.enuNSTimeZone.enuNSTimeZone_Exchange, _
                                                            0, enuPeriodicity.UnDefined, _
                                                            False, Nothing)

        End If

        ' The trade date of the current time is the dedupe stamp. Its ToString text is what gets
        ' stored, so the comparisons below are by text.
        dtTradeDate = oTradePeriod.MakeTradeDate(Now)

        ' One key per symbol identity and chart pair, shared by both dedupe lists.
        sSignalKey = CAlertUtil.SignalKey(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

        'find last alerted signals
        If mcolSignalAlert.ContainsKey(sSignalKey) Then
            'if it's the same signal id and the same day then don't repeat it, as we could already have alerted it
            sSignalAlertKey = CStr(nCurrentSignalEnum) + "_" + dtTradeDate.ToString
            ' A vote is skipped only if the same signal value was already stored for the same
            ' trade date. For example, a second Long on one trade date is skipped, while a Short
            ' that day, or a Long on the next trade date, is new. The first vote for a key is
            ' always new.
            bNewSignal = mcolSignalAlert(sSignalKey) <> sSignalAlertKey
        End If

        If mcolIndicatorAlert.ContainsKey(sSignalKey) Then
            sIndicatorAlertKey = dtTradeDate.ToString
            ' Indicator checks repeat only when the trade date text changes, whatever the signal
            ' value.
            bNewInd = mcolIndicatorAlert(sSignalKey) <> sIndicatorAlertKey
        End If

        ' A data object is obtained if not already held and freed in the Finally block. The second
        ' Contains check below guards against ObtainDataObject not producing one.
        If moDataManager.ContainsDataObject(sSymbol, sCountry, sExchange, nSymbolType) = False Then
            moDataManager.ObtainDataObject(sSymbol, sCountry, sExchange, nSymbolType)
            bMustFreeDO = True
        End If

        Try
            If moDataManager.ContainsDataObject(sSymbol, sCountry, sExchange, nSymbolType) = True Then
                oRTData = moDataManager.GetDataObject(sSymbol, sCountry, sExchange, nSymbolType)
            End If

            'Check the alerts !!!!
            If bNewSignal Then

                ' The later pass passes Nothing, which makes ProcessAlerts use the All Symbols
                ' list. That pass runs even when no data object could be obtained.
                If oRTData Is Nothing = False Then
                    'if this signal is on the same symbol/chart as displayed
                    Call ProcessAlerts(oRTData, True, True, nPeriodicity, nCompression, nCurrentSignalEnum, sSymbol, False)
                End If
                'still need to check for implied alerts etc
                Call ProcessAlerts(Nothing, False, True, nPeriodicity, nCompression, nCurrentSignalEnum, sSymbol, False)

                'store the most recent notified signal
                If mcolSignalAlert.ContainsKey(sSignalKey) Then
                    ' Stored after both passes, so the signal is recorded even when neither pass
                    ' found a matching alert.
                    mcolSignalAlert.Item(sSignalKey) = CStr(nCurrentSignalEnum) + "_" + dtTradeDate.ToString
                Else
                    mcolSignalAlert.Add(sSignalKey, CStr(nCurrentSignalEnum) + "_" + dtTradeDate.ToString)
                End If
            End If


            ' Relies on enum order: periodicities numerically at or above Weekly also run a
            ' non-realtime value check on the symbol's alerts. With no data object, ProcessAlerts
            ' returns at once, since bNewSignal is False there.
            If nPeriodicity >= enuPeriodicity.Weekly Then
                'Check the Sub-VT Daily charts alerts.
                Call ProcessAlerts(oRTData, False, False, Nothing, Nothing, Nothing, "", False)
            End If

            ' Indicator alerts are deduped separately, by trade date and time, so a new trade period
            ' re-checks them even when the signal is unchanged.
            If bNewInd Then
                ' The indicator pass needs data. With bIndicatorAlert True, ProcessAlerts looks in
                ' the All Symbols list and keeps only Indicators alerts.
                If oRTData Is Nothing = False Then
                    'if this signal is on the same symbol/chart as displayed
                    Call ProcessAlerts(oRTData, True, False, nPeriodicity, nCompression, nCurrentSignalEnum, sSymbol, True)
                End If
                'store the most recent notified Ind
                If mcolIndicatorAlert.ContainsKey(sSignalKey) Then
                    ' The trade date is recorded even when no data object was available, so that
                    ' trade period is not checked again.
                    mcolIndicatorAlert.Item(sSignalKey) = dtTradeDate.ToString
                Else
                    mcolIndicatorAlert.Add(sSignalKey, dtTradeDate.ToString)
                End If
            End If

        Finally
            ' Runs on every exit from the Try and frees only an object obtained by this call.
            If bMustFreeDO Then moDataManager.FreeDataObject(sSymbol, sCountry, sExchange, nSymbolType)
        End Try

    End Sub

    ' Purpose : Notify of a pattern detected
    Private Sub NotifyPattern(ByVal sSymbol As String, _
                              ByVal sCountry As String, _
                              ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType, _
                              ByVal nPeriodicity As enuPeriodicity, _
                              ByVal nCompression As Short, _
                              ByVal sProfile As String, _
                              ByRef atPatternInfo() As TypePatternInfo) Implements CallaRo.INSAnalyzeNotify.NotifyPattern

        Dim oRTData As CallaRo.IOTRTData = Nothing

        ' Pattern alerts use a reference from goIDataServer rather than the data manager, released
        ' in the Finally block below.
        oRTData = goIDataServer.GetDataReference(sSymbol, sCountry, sExchange, nSymbolType, Nothing, Nothing)
        If oRTData Is Nothing Then
            'Not sure how a symbol could be delayed from this process that is sent here.
            'Basically does not matter because we already built the alert.
            Call modOTError.Log("AlertManager - check pattern alerts: {0};{1};{2};{3} - data object not found.", sSymbol, sCountry, sExchange, nSymbolType)
        Else
            Try
                Dim tSymbolInfo As New tSymbol
                tSymbolInfo.sSymbol = sSymbol
                tSymbolInfo.sCountry = sCountry
                tSymbolInfo.sExchange = sExchange
                tSymbolInfo.nSymbolType = nSymbolType
                ' The group comes from the data object; PatternsGroup alerts compare their Symbol
                ' field against it.
                tSymbolInfo.sGroup = oRTData.Group

                ProcessAlertsForPatterns(oRTData, tSymbolInfo, atPatternInfo, nPeriodicity, nCompression)
            Finally
                goIDataServer.FreeDataReference(oRTData, Nothing, Nothing)
            End Try
        End If

    End Sub

    Private Sub NotifyThrottle() Implements CallaRo.INSAnalyzeNotify.NotifyThrottle


    End Sub

#End Region   'IAnalyzeNotify

#Region " Form Events "

    ' Purpose : replace the chart with the alert's symbol
    Private Sub moOrderNotifyMgr_OnReplaceChart(ByVal sSymbol As String, _
                                                ByVal sCountry As String, _
                                                ByVal sExchange As String, _
                                                ByVal nSymbolType As enuSymbolType, _
                                                ByVal nPeriodicity As enuPeriodicity, _
                                                ByVal nCompression As Short) Handles moAlertsViewer.OnReplaceChart

        ' A periodicity of -100 from the viewer is replaced with the current chart's periodicity
        ' and compression before the chart is switched.
        If CShort(nPeriodicity) = -100 Then moOTUtility.GetCurrentPC(nPeriodicity, nCompression)

        moOTUtility.ReplaceChart(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, False)

    End Sub

    ' Purpose : the add alert has been hit
    Private Sub moAlertsViewer_OnAddAlert() Handles moAlertsViewer.OnAddAlert

        Dim nAlertID As Integer

        ' No symbol and a zero price, so the dialog opens blank; the new alert ID is discarded.
        AddRegularAlert(Nothing, 0.0, False, nAlertID)

    End Sub

    ' Purpose : edit the alert
    Private Sub moAlertsViewer_OnEditAlert(ByVal nAlertID As Integer) Handles moAlertsViewer.OnEditAlert

        Dim oAlert As IAlert
        Dim oSymbol As CallaRo.LandeBex
        Dim nRTField As CallaRo.IAlertManager.enuAlertType

        If mcolAlerts.Contains(nAlertID) Then
            oAlert = CType(mcolAlerts(nAlertID), IAlert)
            ' Looks up symbol info by symbol and country and passes it to EditAlert; the alert
            ' type reported back is discarded.
            moOTUtility.GetSymbolInfo(oAlert.Symbol, oAlert.Country, oSymbol)
            EditAlert(nAlertID, nRTField, oSymbol)
        End If

    End Sub

    Private Sub moAlertsViewer_OnDeleteAlert(ByVal nAlertID As Integer) Handles moAlertsViewer.OnDeleteAlert

        ' Deleting from the viewer also removes the chart-side trendline alert.
        RemoveAlert(nAlertID, True)

    End Sub


#End Region   'Form Events

#Region " Private "

    ' Purpose : Compile the alerts
    Private Sub Compile()

        ' Only Active alerts are compiled; Pending and Hit ones are left as they are.
        For Each oAlert As IAlert In mcolAlerts.Values
            If oAlert.Status = CallaRo.IAlertManager.enuAlertStatus.Active Then
                oAlert.Compile()
            End If
        Next

        ' Delegates are refreshed once after the loop rather than once per alert.
        goIDE.UpdateDelegates(enuVBACompileProject.CompileProject_Strategy)

    End Sub

    ' since the alert cares about this symbol, get the symbol DO and check alert rules to decide if alert applies
    Private Sub ProcessAlerts(ByVal oData As CallaRo.IOTRTData, ByVal bRealTime As Boolean, ByVal bNewSignal As Boolean, _
                              ByVal nSignalPeriodicity As CallaRo.enuPeriodicity, _
                              ByVal nSignalCompression As Short, _
                              ByVal nSignal As CallaRo.enuSignals, _
                              ByVal sNewSignalSymbol As String, _
                              ByVal bIndicatorAlert As Boolean)

        Dim colAlerts As System.Collections.ArrayList
        Dim oAlert As IAlert
        Dim nAlertID As Integer
        Dim nIndex As Integer
        Dim sCollectionKey As String

        ' Without a data object there is nothing to read values from, so only a new signal lets
        ' the call continue.
        If oData Is Nothing And bNewSignal = False Then Exit Sub

        ' Either no data object or an indicator check routes to the All Symbols list; otherwise
        ' the data object's own identity selects the list.
        If oData Is Nothing OrElse bIndicatorAlert = True Then
            sCollectionKey = CAlertUtil.CollectionKey(CAlertUtil.AllSymbols, CAlertUtil.DefaultCountry, _
                                                      CAlertUtil.DefaultExchange, CAlertUtil.DefaultSymbolType)
        Else
            sCollectionKey = CAlertUtil.CollectionKey(oData.Symbol, oData.Country, oData.Exchange, oData.SymbolType)
        End If

        ' A missing key, or a key mapped to Nothing, means no alerts are watching and the call
        ' ends.
        If mcolAlertTracker.Contains(sCollectionKey) Then
            If mcolAlertTracker(sCollectionKey) Is Nothing Then
                Exit Sub
            Else
                colAlerts = mcolAlertTracker(sCollectionKey)
                ' The loop bound is fixed at entry, so IDs appended to this list by a rearm inside
                ' CheckAlert are not visited in the same pass. AddAlertToCache and
                ' RemoveAlertFromCache keep every listed ID present in mcolAlerts, which the
                ' lookup below relies on.
                For nIndex = 0 To colAlerts.Count - 1
                    nAlertID = colAlerts(nIndex)
                    oAlert = mcolAlerts(nAlertID)

                    If oAlert.Status = IAlertManager.enuAlertStatus.Active Then
                        ' Indicator passes keep only Indicators alerts and all other passes skip
                        ' them, so an Indicators alert is only ever checked through the indicator
                        ' route.
                        If CBool(IIf(bIndicatorAlert, oAlert.RTField = IAlertManager.enuAlertType.Indicators, oAlert.RTField <> IAlertManager.enuAlertType.Indicators)) Then
                            Me.CheckAlert(oAlert, oData, bRealTime, bNewSignal, _
                                          nSignalPeriodicity, nSignalCompression, nSignal, _
                                          sNewSignalSymbol, False, "")
                        End If
                    End If
                Next
            End If
        End If

    End Sub

    ' Purpose: Here you get the list of all patterns in the server, and the historic flag 
    '          Then go through alerts and check if the symbol/group is the same. For group alerts or alerts on all symbols 
    '          but pattern selections.
    '          Then check is the pattern is in the list of alert patterns.
    '          Then check the date of the pattern, to know if it is new. (on daily build)
    '          Check the historic flag ... no historic then go ahead in alert.
    Private Sub ProcessAlertsForPatterns(ByVal oData As CallaRo.IOTRTData, ByVal tSymbolInfo As CallaRo.tSymbol, ByVal atPatternInfo() As CallaRo.TypePatternInfo, ByVal nPeriod As enuPeriodicity, ByVal nCompression As Short)

        Dim oAlert As IAlert
        Dim nIndex As Integer
        Dim nAlertsCount As Integer
        Dim tPatternInfo As New TypePatternInfo
        Dim bHistoricFlag As Boolean

        If oData Is Nothing Then Exit Sub
        ' Nothing is checked when pattern power is NONE or when no alerts are cached.
        If goOTProcessCallback.GetPatternPower = enuPatternPower.enuPatternPower_NONE Then Exit Sub

        If mcolAlerts.Count = 0 Then Exit Sub

        nAlertsCount = mcolAlerts.Count

        Dim dTimeStamp As Date
        ' One timestamp for this symbol and pair is taken before the loop and used to tell new
        ' patterns from ones already seen.
        dTimeStamp = CAlertUtil.GetTimeStampPatternChecked(tSymbolInfo.sSymbol, mcolAlerts, nPeriod, nCompression)

        For nIndex = 0 To nAlertsCount - 1
            oAlert = CType(mcolAlerts.GetByIndex(nIndex), CVTAlert)
            ' Only Active, non-trendline alerts of the three pattern kinds take part.
            If oAlert.Status = IAlertManager.enuAlertStatus.Active AndAlso Not oAlert.Trendline _
                AndAlso (oAlert.RTField = IAlertManager.enuAlertType.PatternsIndividual _
                OrElse oAlert.RTField = IAlertManager.enuAlertType.PatternsAll _
                OrElse oAlert.RTField = IAlertManager.enuAlertType.PatternsGroup) Then

                ' Individual alerts need the same symbol, and group alerts need their Symbol to
                ' equal the data's group name, both compared without regard to case. PatternsAll
                ' alerts match any symbol.
                If oAlert.RTField = IAlertManager.enuAlertType.PatternsIndividual _
                AndAlso StrComp(oAlert.Symbol, tSymbolInfo.sSymbol, vbTextCompare) <> 0 Then
                    'Same symbol ?
                    Continue For
                ElseIf oAlert.RTField = IAlertManager.enuAlertType.PatternsGroup _
                AndAlso StrComp(oAlert.Symbol, tSymbolInfo.sGroup, vbTextCompare) <> 0 Then
                    Continue For
                Else
                    'All patterns.
                End If

                ' GetPattern receives the same array on each iteration, so its arguments do not
                ' depend on the alert being checked.
                tPatternInfo = CAlertUtil.GetPattern(atPatternInfo, bHistoricFlag)

                ' An alert without a pattern list, or whose list lacks this pattern's short name,
                ' is skipped.
                If oAlert.AlertPatterns Is Nothing OrElse Not oAlert.AlertPatterns.Contains(tPatternInfo.sShortName) Then
                    Continue For
                End If

                ' A historic pattern ends the whole method rather than skipping one alert, so
                ' later alerts are not checked in this call. The same happens for a pattern dated
                ' before the checked timestamp, unless that timestamp equals the fixed date
                ' literal.
                If bHistoricFlag OrElse (dTimeStamp <> #1/2/1970# AndAlso tPatternInfo.dDate < dTimeStamp) Then
                    Exit Sub
                End If

                ' Checked as a non-realtime, non-signal event with bNewPattern True, so it fires
                ' only when the alert's pair equals the notified pair.
                Me.CheckAlert(oAlert, oData, False, False, nPeriod, nCompression, 0, tSymbolInfo.sSymbol, True, tPatternInfo.sShortName)
            End If
        Next

    End Sub

    ' Purpose : Check if this alert should fire
    Private Sub CheckAlert(ByVal oAlert As IAlert, ByVal oData As CallaRo.IOTRTData, _
                           ByVal bRealTime As Boolean, ByVal bNewSignal As Boolean, _
                           ByVal nAlertPeriodicity As CallaRo.enuPeriodicity, _
                           ByVal nAlertCompression As Short, _
                           ByVal nSignal As CallaRo.enuSignals, _
                           ByVal sAlertSymbol As String, _
                           ByVal bNewPattern As Boolean, _
                           ByVal sPatternName As String)

        Dim fValue As Single

        Dim dTimeStamp As Date

        Dim nFieldID As CallaRo.enuField

        Dim oAlert2 As IAlert

        Dim bIgnoreTimeStamp As Boolean
        Dim bTrigger As Boolean

        Dim bOpen As Boolean
        Dim bFired As Boolean

        Dim bIndCondition As Boolean

        Dim sndCondition As String

        ' A Nothing alert is ignored.
        If oAlert Is Nothing Then Exit Sub

        ' bIgnoreTimeStamp is True only for value alerts, the kinds outside this list, and only
        ' these read a live field value. For the others fValue stays 0 and dTimeStamp keeps its
        ' default, so the value branch of bTrigger cannot fire.
        bIgnoreTimeStamp = (oAlert.RTField <> IAlertManager.enuAlertType.GroupReference _
                            And oAlert.RTField <> IAlertManager.enuAlertType.Signals _
                            And oAlert.RTField <> IAlertManager.enuAlertType.GroupIndividual _
                            And oAlert.RTField <> IAlertManager.enuAlertType.PatternsIndividual _
                            And oAlert.RTField <> IAlertManager.enuAlertType.PatternsAll _
                            And oAlert.RTField <> IAlertManager.enuAlertType.PatternsGroup _
                            And oAlert.RTField <> IAlertManager.enuAlertType.Votes _
                            And oAlert.RTField <> IAlertManager.enuAlertType.Indicators _
                            And oAlert.RTField <> IAlertManager.enuAlertType.LeadingVotes)

        'If it is a regular alert - grab the value of rtfield and time stamp
        If bIgnoreTimeStamp Then
            nFieldID = CAlertUtil.TranslateAlertToRTField(oAlert.RTField)

            ' The alert type is mapped to a data field. GetRTFieldValueEx returns its value and
            ' fills dTimeStamp by reference; bRealTime is passed straight through.
            fValue = moDataManager.GetRTFieldValueEx(oData, nFieldID, bRealTime, dTimeStamp)
        End If

        'store the value in the alert so it can be written to the database (regularly)
        oAlert.RTValueHit = fValue

        If oAlert.Trendline Then
            ' Trendline alerts recompute Limit as the line's value at the tick's timestamp. If
            ' that cannot be computed, Limit is set to the current value, so both direction tests
            ' hold with equality. A nonzero value at or after creation then triggers.
            If Not CalcTrendlineLimit(oData, oAlert.Periodicity, oAlert.Compression, dTimeStamp, oAlert.TrendlineDate1, oAlert.TrendlinePrice1, oAlert.TrendlineDate2, oAlert.TrendlinePrice2, oAlert.Limit) Then
                oAlert.Limit = fValue
            End If
        End If

        ' bOpen marks an Active alert without GTC that was created on an earlier calendar day,
        ' compared in whole OADate days. For example, an alert created yesterday at 15:00 and
        ' checked today at 09:00 gives bOpen True.
        bOpen = oAlert.GTC = False _
                    AndAlso CLng(Fix(oAlert.DateCreated.ToOADate)) < CLng(Fix(Now.ToOADate)) _
                    AndAlso oAlert.Status = IAlertManager.enuAlertStatus.Active

        ' Signal-type alerts fire only on a new signal whose value passes the alert's direction
        ' and signal-type filters in CheckNewSignal.
        bFired = ((oAlert.RTField = IAlertManager.enuAlertType.GroupReference _
                      Or oAlert.RTField = IAlertManager.enuAlertType.Signals _
                      Or oAlert.RTField = IAlertManager.enuAlertType.GroupIndividual) _
                    AndAlso (bNewSignal = True) _
                    AndAlso CheckNewSignal(oAlert, nSignal))

        ' Vote, indicator and leading-vote alerts test their conditions on the data object's
        ' series for the alert's own pair, and only when data was supplied.
        If oData IsNot Nothing AndAlso (oAlert.RTField = IAlertManager.enuAlertType.Votes _
                                        OrElse oAlert.RTField = IAlertManager.enuAlertType.Indicators _
                                        OrElse (oAlert.RTField = IAlertManager.enuAlertType.LeadingVotes)) Then

            ' The long condition is tested unless the alert is SellOnly. The short condition is
            ' tried only if the long one did not hold and the alert is not BuyOnly. sndCondition
            ' keeps the text of the last condition tested, which the dialog shows.
            If oAlert.AlertSignalDirection <> enuSignalAlertDirections.SellOnly Then
                bIndCondition = oAlert.IndicatorTriggered(True, oData.DP(oAlert.Periodicity, oAlert.Compression), moOTUtility.IndicatorLib)
                sndCondition = oAlert.LongIndicator
            End If

            If Not bIndCondition AndAlso oAlert.AlertSignalDirection <> enuSignalAlertDirections.BuyOnly Then
                bIndCondition = oAlert.IndicatorTriggered(False, oData.DP(oAlert.Periodicity, oAlert.Compression), moOTUtility.IndicatorLib)
                sndCondition = oAlert.ShortIndicator
            End If

        End If

        ' Event triggers count only when the alert's pair equals the notified pair. Value triggers
        ' need a nonzero value, Active status, a timestamp at or after creation and a non-negative
        ' RTField. For example, with DirectionBelow False and Limit 50, a value of 50.2 triggers
        ' and 49.8 does not.
        bTrigger = ((bFired OrElse bNewPattern OrElse bIndCondition) _
                    AndAlso oAlert.Periodicity = nAlertPeriodicity _
                    AndAlso oAlert.Compression = nAlertCompression) _
                    OrElse (fValue <> 0 AndAlso oAlert.Status = IAlertManager.enuAlertStatus.Active _
                    AndAlso dTimeStamp >= oAlert.DateCreated _
                    AndAlso oAlert.RTField >= 0 _
                    AndAlso ((oAlert.DirectionBelow AndAlso fValue <= oAlert.Limit) _
                    OrElse (oAlert.DirectionBelow = False AndAlso fValue >= oAlert.Limit)))

        'if the alert was going to trigger this time or it's already open and it's past its create date
        If oAlert.Trendline Then
            ' Either outcome disables the chart-side trendline alert before the status change
            ' below.
            If bTrigger OrElse bOpen Then
                'stop listening for it if it already triggered or it's value is already obviously violated
                Call moOTUtility.EnableTrendlineAlert(oAlert.Symbol, oAlert.Country, oAlert.Exchange, _
                                                      oAlert.SymbolType, oAlert.AlertID, False, -1)
            End If

        End If

        ' Expiry takes precedence: an open alert becomes Pending even when bTrigger is also True,
        ' and none of the notifications below run.
        If bOpen Then
            oAlert.Status = IAlertManager.enuAlertStatus.Pending
        ElseIf bTrigger Then

            'set the hit values
            If oAlert.RTField <> IAlertManager.enuAlertType.Signals _
            AndAlso oAlert.RTField <> IAlertManager.enuAlertType.PatternsAll _
            AndAlso oAlert.RTField <> IAlertManager.enuAlertType.GroupIndividual _
            AndAlso oAlert.RTField <> IAlertManager.enuAlertType.PatternsGroup _
            AndAlso oAlert.RTField <> IAlertManager.enuAlertType.Indicators _
            AndAlso oAlert.RTField <> IAlertManager.enuAlertType.LeadingVotes Then

                ' Kinds that rearm below keep Active status here. The remaining kinds, including
                ' PatternsIndividual, Votes and GroupReference, are marked Hit with the current
                ' time. A GroupReference alert that rearms is marked Hit here and reset to Active
                ' below.
                oAlert.Status = IAlertManager.enuAlertStatus.Hit
                oAlert.DateHit = Now

            End If

            'Raise Event to the OTUtility, in order to gather all signals for the VT Rules.
            ' And to send the signal to the server.
            moOTUtility.AlertFired(oAlert)

            'Check if the alert viewer should be raised
            If oAlert.AlertType \ 4 Mod 2 = 1 And moOTUtility.Mode <> enuMode.MultiThreadEOD Then
                'make sure the AlertsViewer is visible and top-most
                moAlertsViewer.Show()
                ' Bit value 4 of AlertType raises the viewer. Like the dialog, this is skipped in
                ' MultiThreadEOD mode; the sound is not skipped.
                moAlertsViewer.WindowState = FormWindowState.Normal
            End If

            'Play a WAV file if selected
            If oAlert.AlertType Mod 2 = 1 Then PlayAlertSound(oAlert.WAVPath)

            'Raise a dialog alert if selected
            If oAlert.AlertType \ 2 Mod 2 = 1 And moOTUtility.Mode <> enuMode.MultiThreadEOD Then
                ' AlertType is a bit set: value 1 plays the WAV, 2 shows this dialog and 4 raises
                ' the viewer. For example, AlertType 5 plays the sound and raises the viewer but
                ' shows no dialog.
                Call ShowAlert(oAlert, bNewSignal, nAlertPeriodicity, nAlertCompression, nSignal, fValue, sAlertSymbol, bNewPattern, sPatternName, bIndCondition, sndCondition)
            End If

            ' The chart switches to the data's symbol at the alert's pair. With no data object, as
            ' on an All Symbols signal pass, nothing is replaced.
            If oAlert.ShowChart AndAlso oData IsNot Nothing Then
                moOTUtility.ReplaceChart(oData.Symbol, oData.Country, oData.Exchange, _
                                         oData.SymbolType, oAlert.Periodicity, oAlert.Compression, False)
            End If

            ' Recurring kinds are rearmed: a Hit copy records this firing while the original goes
            ' back to Active. A GroupReference alert rearms only when AlertAlwaysActive is set.
            If oAlert.RTField = IAlertManager.enuAlertType.Signals _
                OrElse oAlert.RTField = IAlertManager.enuAlertType.PatternsAll _
                OrElse oAlert.RTField = IAlertManager.enuAlertType.Indicators _
                OrElse oAlert.RTField = IAlertManager.enuAlertType.GroupIndividual _
                OrElse oAlert.RTField = IAlertManager.enuAlertType.PatternsGroup _
                OrElse oAlert.RTField = IAlertManager.enuAlertType.LeadingVotes _
                OrElse (oAlert.RTField = IAlertManager.enuAlertType.GroupReference AndAlso oAlert.AlertAlwaysActive) Then 'Always Active = Rearm alert.

                ' The copy takes sAlertSymbol, so an All Symbols or group alert leaves an entry
                ' naming the symbol that fired.
                oAlert2 = oAlert.Clone

                ' Signal - Arm - Reset
                oAlert2.Symbol = sAlertSymbol
                oAlert2.Status = IAlertManager.enuAlertStatus.Hit
                oAlert2.DateHit = Now

                ' Fire - Rearm alert
                oAlert.Status = IAlertManager.enuAlertStatus.Active

                ' The copy enters the cache only if the store accepts it, but it is added to the
                ' viewer either way.
                If moAlertData.AddAlert(oAlert2) Then
                    AddAlertToCache(oAlert2)
                End If

                moAlertsViewer.AddAlert(oAlert2)
            End If

        End If

        ' The original is written and refreshed on every call that gets this far, triggered or
        ' not, which also stores the latest RTValueHit.
        moAlertData.UpdateAlert(oAlert)
        moAlertsViewer.UpdateAlert(oAlert)

    End Sub

    ' Purpose : Check for a new Signal.  
    Private Function CheckNewSignal(ByVal oAlert As IAlert, ByVal nSignal As CallaRo.enuSignals) As Boolean

        'Logic to validate and add alerts based on their set signal direction.
        If oAlert.AlertSignalDirection = enuSignalAlertDirections.BuyAndSell Then
            ' Maps the alert's direction to long and short permissions; any other direction value
            ' leaves the result False.
            CheckNewSignal = CheckNewSignal(oAlert, nSignal, True, True)
        ElseIf oAlert.AlertSignalDirection = enuSignalAlertDirections.BuyOnly Then
            CheckNewSignal = CheckNewSignal(oAlert, nSignal, True, False)
        ElseIf oAlert.AlertSignalDirection = enuSignalAlertDirections.SellOnly Then
            CheckNewSignal = CheckNewSignal(oAlert, nSignal, False, True)
        End If

    End Function

    ''' <summary>
    ''' AlertSignalType is a bit set: 16 is pending long/short, 1 long/short, 2 reinforced
    ''' long/short, 4 pending exit and 8 exit. Entry signals also need the matching long or short
    ''' permission; exits do not. For example, type 3 with BuyOnly accepts Long and ReinforcedLong
    ''' but not Short or Exit.
    ''' </summary>
    Private Function CheckNewSignal(ByVal oAlert As IAlert, ByVal nSignal As CallaRo.enuSignals, ByVal bLong As Boolean, ByVal bShort As Boolean) As Boolean

        Dim bAlertCriteriaMet As Boolean

        'Pending Long & Short
        If (oAlert.AlertSignalType And 16) = 16 Then
            If nSignal = CallaRo.enuSignals.PendingLong AndAlso bLong Then bAlertCriteriaMet = True
            If nSignal = CallaRo.enuSignals.PendingShort AndAlso bShort Then bAlertCriteriaMet = True
        End If

        'Long & Short
        If (oAlert.AlertSignalType And 1) = 1 Then
            If nSignal = CallaRo.enuSignals.Long AndAlso bLong Then bAlertCriteriaMet = True
            If nSignal = CallaRo.enuSignals.Short AndAlso bShort Then bAlertCriteriaMet = True
        End If

        'Long Reinforce & Short Reinforce
        If (oAlert.AlertSignalType And 2) = 2 Then
            If nSignal = CallaRo.enuSignals.ReinforcedLong AndAlso bLong Then bAlertCriteriaMet = True
            If nSignal = CallaRo.enuSignals.ReinforcedShort AndAlso bShort Then bAlertCriteriaMet = True
        End If

        'Pending exits
        If (oAlert.AlertSignalType And 4) = 4 Then
            If nSignal = CallaRo.enuSignals.PendingExit Then bAlertCriteriaMet = True
        End If

        'Exit Signals (All)
        If (oAlert.AlertSignalType And 8) = 8 Then
            If nSignal = CallaRo.enuSignals.Exit Then bAlertCriteriaMet = True
        End If

        Return bAlertCriteriaMet

    End Function

    ' Purpose : Play the WAV file at the path.
    Friend Shared Sub PlayAlertSound(ByVal sWAVPath As String)

        ' The WAV path is relative to the WAV folder under the user application path.
        CUtility.PlaySound(UserAppPath() + "\WAV\" + sWAVPath)

    End Sub

    ' Purpose : Show the alert and set the look of the alert
    Friend Shared Sub ShowAlert(ByVal oAlert As IAlert, ByVal bNewSignal As Boolean, _
                                ByVal nSignalPeriodicity As CallaRo.enuPeriodicity, _
                                ByVal nSignalCompression As Short, _
                                ByVal nSignal As CallaRo.enuSignals, _
                                ByVal fRTData As Single, _
                                ByVal sNewSignalSymbol As String, _
                                ByVal bNewPattern As Boolean, _
                                ByVal sPatternName As String, _
                                ByVal bIndicator As Boolean, _
                                ByVal sIndicator As String)

        Dim oEditForm As BelleTec.frmAlert = New BelleTec.frmAlert()
        Dim sText As String
        Dim sTitle As String
        Dim oPeriod As New CPeriod

        ' The period's short description labels the message; it comes from the alert's own pair,
        ' not the notified one.
        oPeriod = CProfile.GetPeriod(oAlert.Periodicity, oAlert.Compression)

        'Setup the text of the message to be displayed
        If bIndicator Then
            ' When several flags are set, the indicator message takes precedence over signal and
            ' pattern text.
            sText = sNewSignalSymbol + " has reached the condition " + sIndicator + " - Indicator condition for " + oPeriod.XShortDescription
            sTitle = CallaRo.modLocalize.TL(oAlert.Symbol + " - Indicator Alert Triggered")
        ElseIf bNewSignal Then
            Select Case True
                ' Any signal sharing a bit with the mask 496 is labeled Exit before the
                ' single-value cases are tried, so those cases apply only to signals outside that
                ' mask.
                Case ((CInt(nSignal) And 496) <> 0)
                    sText = "Exit"
                Case nSignal = CallaRo.enuSignals.Exit
                    sText = "Exit"
                Case nSignal = CallaRo.enuSignals.Long
                    sText = "Long"
                Case nSignal = CallaRo.enuSignals.Short
                    sText = "Short"
                Case nSignal = CallaRo.enuSignals.PendingLong
                    sText = "Pending Long"
                Case nSignal = CallaRo.enuSignals.PendingShort
                    sText = "Pending Short"
                Case nSignal = CallaRo.enuSignals.PendingExit
                    sText = "Pending Exit"
                Case nSignal = CallaRo.enuSignals.ReinforcedLong
                    sText = "Reinforced Long"
                Case nSignal = CallaRo.enuSignals.ReinforcedShort
                    sText = "Reinforced Short"
                Case Else
                    sText = "Unknown"
            End Select

            ' Only the title passes through TL; the message body is built from plain English text.
            sText = sNewSignalSymbol + " has a new " + sText + " - Signal for " + oPeriod.XShortDescription
            sTitle = CallaRo.modLocalize.TL(oAlert.Symbol + " - New Signal Alert Triggered")

        ElseIf bNewPattern Then
            sText = sNewSignalSymbol + " has a new " + sPatternName + " - Pattern for " + oPeriod.XShortDescription
            sTitle = CallaRo.modLocalize.TL(oAlert.Symbol + " - New Pattern Alert Triggered")
        Else
            ' Value alerts fall through to here. The wording follows DirectionBelow, and both the
            ' limit and the current value are shown through Format.
            sText = _
            sNewSignalSymbol + " has reached, or " + _
            CStr(IIf(oAlert.DirectionBelow, "violated", "exceeded")) + " " + _
            "the alert-limit of " & Format(oAlert.Limit) & "." + vbCrLf + vbCrLf + _
            "The current '" & CAlertUtil.AlertTypeName(oAlert.RTField) & "' value is: " & Format(fRTData)
            sTitle = CallaRo.modLocalize.TL(oAlert.Symbol + " - Alert Triggered")
        End If

        ' The alert's Timeout goes to the form along with the title and text.
        oEditForm.ShowAlert(sTitle, sText, oAlert.Timeout)

    End Sub

    ''' <summary>
    ''' Evaluates the straight line through two dated points at a third date, with dates measured in
    ''' the trade period's ConvertDateToTBO units; fLimit is written only on success.
    ''' </summary>
    Private Function CalcTrendlineLimit(ByVal oData As CallaRo.IOTRTData, ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                        ByVal nCompression As Short, _
                                        ByVal dTimeStamp As Date, ByVal dX1 As Date, _
                                        ByVal fY1 As Single, ByVal dX2 As Date, _
                                        ByVal fY2 As Single, ByRef fLimit As Single) As Boolean

        Dim lTrend1 As Long
        Dim lTrend2 As Long
        Dim lTrend As Long
        Dim fTrue As Single
        Dim oTradePeriod As CallaRo.INSTradePeriodPC


        If oData Is Nothing Then Return False

        ' Returns False when there is no data or no trade period for the pair.
        oTradePeriod = oData.TradePeriodPC(nPeriodicity, nCompression)
        If oTradePeriod Is Nothing Then Return False

        lTrend1 = oTradePeriod.ConvertDateToTBO(dX1)
        lTrend2 = oTradePeriod.ConvertDateToTBO(dX2)
        lTrend = oTradePeriod.ConvertDateToTBO(dTimeStamp)

        'prevent divide by 0 error
        If (lTrend2 - lTrend1 = 0) Or lTrend1 <= 0 Or lTrend2 <= 0 Or lTrend <= 0 Then
            ' Besides the zero-width case, this also rejects any conversion that came back zero or
            ' negative.
            Return False
        End If
        fTrue = (fY2 - fY1) / (lTrend2 - lTrend1)

        ' Linear extrapolation from the first point. For example, points (100, 10) and (110, 15)
        ' give slope 0.5, so at 120 the limit is 0.5 × 20 + 10 = 20. Dates past the second point
        ' extend the line.
        fLimit = fTrue * (lTrend - lTrend1) + fY1
        Return True

    End Function

    ' Purpose : Initialize the alerts cache for faster processing
    Private Sub InitializeCache(ByVal colAlerts As Collections.ArrayList)

        ' A Nothing or empty list returns before clearing, so the current caches are kept.
        If colAlerts Is Nothing OrElse colAlerts.Count = 0 Then Exit Sub
        mcolAlertTracker.Clear()
        mcolAlerts.Clear()

        For Each oAlert As CallaRo.IAlert In colAlerts
            Me.AddAlertToCache(oAlert)
        Next

    End Sub

    ' Purpose : add the alert to the cache
    Private Sub AddAlertToCache(ByVal oAlert As IAlert)

        Dim colAlerts As Collections.ArrayList
        Dim sCollectionKey As String

        ' The key comes from the alert's current symbol fields, so callers that change those
        ' fields must remove the alert first.
        sCollectionKey = CAlertUtil.CollectionKey(oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType)

        If mcolAlertTracker.Contains(sCollectionKey) Then
            'add object to the list
            If mcolAlertTracker(sCollectionKey) Is Nothing = False Then
                colAlerts = CType(mcolAlertTracker(sCollectionKey), Collections.ArrayList)
            Else
                colAlerts = New Collections.ArrayList
            End If
        Else
            colAlerts = New Collections.ArrayList
            ' The first alert for a key creates and registers its ID list.
            mcolAlertTracker.Add(sCollectionKey, colAlerts)
        End If

        ' An ID is listed at most once per key.
        If colAlerts.Contains(oAlert.AlertID) = False Then
            colAlerts.Add(oAlert.AlertID)
        End If

        ' Re-adding an ID replaces the cached object, because SortedList.Add throws on an existing
        ' key.
        If mcolAlerts.Contains(oAlert.AlertID) Then
            mcolAlerts.Remove(oAlert.AlertID)
        End If

        mcolAlerts.Add(oAlert.AlertID, oAlert)
        moAlertsViewer.AddAlert(oAlert)

        ' Only Active alerts subscribe their symbol for tick notifications from the data manager.
        If oAlert.Status = IAlertManager.enuAlertStatus.Active Then
            moDataManager.Notify(oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType, Me)
        End If

    End Sub

    ' Purpose : Remove alert from the cache
    Private Sub RemoveAlertFromCache(ByVal nAlertID As Integer)

        Dim colAlerts As Collections.ArrayList
        Dim oAlert As IAlert
        Dim sKey As String

        ' Unknown IDs and Nothing entries are ignored.
        If mcolAlerts.Contains(nAlertID) = False Then Exit Sub

        oAlert = CType(mcolAlerts(nAlertID), IAlert)
        If oAlert Is Nothing Then Exit Sub

        ' Uses the alert's current fields to find the tracker entry, so they must still match the
        ' fields used when it was added.
        sKey = CAlertUtil.CollectionKey(oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType)

        If mcolAlertTracker.Contains(sKey) Then
            If mcolAlertTracker(sKey) Is Nothing = False Then
                colAlerts = CType(mcolAlertTracker(sKey), Collections.ArrayList)
                colAlerts.Remove(nAlertID)
                ' An emptied list is dropped, so ProcessAlerts and AddAlertToCache treat the key
                ' as new.
                If colAlerts.Count = 0 Then
                    mcolAlertTracker.Remove(sKey)
                End If
            Else
                mcolAlertTracker.Remove(sKey)
            End If
        End If

        ' Ticks for the symbol are unsubscribed once no list remains for its key, whatever the
        ' removed alert's status.
        If mcolAlertTracker.Contains(sKey) = False Then
            moDataManager.UnNotify(oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType, Me)
        End If

        mcolAlerts.Remove(nAlertID)
        ' The viewer row is removed along with the cache entry.
        moAlertsViewer.RemoveAlert(nAlertID)

    End Sub
#End Region   'Private

End Class

#End Region
