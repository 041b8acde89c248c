' Holds one shared real-time data object per symbol and passes its callbacks on to registered
' subscribers, but only to those whose watch list holds that symbol. A subscriber first registers
' under its Name through AddNotify or AddNotifyTicks. It then calls Notify or NotifyTicks for each
' symbol, which records the symbol in its wrapper and makes sure a data object exists in
' mcolDataObjects. Data objects come from moSignalWatch with this manager passed as both notify
' sinks, so NotifyBars, NotifyTick, NotifyChange and NotifyTrades arrive here and are fanned out.
' UnNotify and RemoveNotify drop watched symbols, and KeepDataObjectAlive then releases any data
' object that no subscriber still watches. GetDP, GetRTFieldValue and GetLastBarInfo read bars and
' values from the same shared objects.
Imports CallaRo
Imports PelviLix

Public Class CDataManager
    Implements CallaRo.IDataManager, CallaRo.IOTDataNotify, CallaRo.IOTDataNotifyTicks

    ''' <summary>
    ''' Shared data objects keyed by Key(symbol, country, exchange, type), for example
    ''' "IBM;US;NYSE;1". Each key holds one reference taken from moSignalWatch, which must be handed
    ''' back through FreeDataReferenceEx when the entry is removed.
    ''' </summary>
    Private mcolDataObjects As New Generic.Dictionary(Of String, CallaRo.IOTRTData)
    ''' <summary>
    ''' Bar/tick subscribers keyed by their Name, so two subscriber objects with the same Name share
    ''' one entry.
    ''' </summary>
    Private mcolNotifeesTick As New Generic.Dictionary(Of String, CNotifyTick)
    ''' <summary>
    ''' Tick-array subscribers, keyed and handled the same way as mcolNotifeesTick.
    ''' </summary>
    Private mcolNotifeesTicks As New Generic.Dictionary(Of String, CNotifyTicks)
    Private moSignalWatch As CallaRo.IOTSignalWatch
    Private moDataManager As CallaRo.IOTDPMgr

    ''' <summary>
    ''' moSignalWatch supplies and takes back data references, and moDataManager is used only by
    ''' ResolveSymbol.
    ''' </summary>
    Friend Sub New(ByVal oSignalWatch As CallaRo.IOTSignalWatch, ByVal oDPManager As CallaRo.IOTDPMgr)
        moSignalWatch = oSignalWatch
        moDataManager = oDPManager
    End Sub

#Region "IDataManager"

    ''' <summary>
    ''' After this runs every field is Nothing. From then on only members that test for Nothing
    ''' (FreeDataObject, FreeDataObjects, ObtainDataObjects, ResolveSymbol and GetDP's checks)
    ''' return quietly; other members dereference the cleared fields.
    ''' </summary>
    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        Dim oNotify As CNotifyTick
        Dim oNotifyTicks As CNotifyTicks

        FreeDataObjects()

        For Each oNotify In mcolNotifeesTick.Values
            oNotify.Dispose()
            oNotify = Nothing
        Next

        For Each oNotifyTicks In mcolNotifeesTicks.Values
            oNotifyTicks.Dispose()
            oNotifyTicks = Nothing
        Next

        mcolDataObjects = Nothing
        mcolNotifeesTick = Nothing
        mcolNotifeesTicks = Nothing
        moSignalWatch = Nothing
        moDataManager = Nothing

        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Registration is by Name only, so a later subscriber with an existing Name is ignored and the
    ''' first one keeps receiving callbacks. oDataNotify must not be Nothing, because its Name is
    ''' read without a check.
    ''' </summary>
    Private Sub AddNotify(ByVal oDataNotify As CallaRo.IOTDataNotify) Implements CallaRo.IDataManager.AddNotify
        Dim oNotify As CNotifyTick

        If Not mcolNotifeesTick.ContainsKey(oDataNotify.Name) Then
            oNotify = New CNotifyTick(oDataNotify)
            mcolNotifeesTick.Add(oDataNotify.Name, oNotify)
        End If
    End Sub

    ''' <summary>
    ''' Same registration rule as AddNotify, applied to tick-array subscribers.
    ''' </summary>
    Private Sub AddNotifyTicks(ByVal oDataNotify As CallaRo.IOTDataNotifyTicks) Implements CallaRo.IDataManager.AddNotifyTicks
        Dim oNotifyTicks As CNotifyTicks

        If Not mcolNotifeesTicks.ContainsKey(oDataNotify.Name) Then
            oNotifyTicks = New CNotifyTicks(oDataNotify)
            mcolNotifeesTicks.Add(oDataNotify.Name, oNotifyTicks)
        End If
    End Sub

    ''' <summary>
    ''' Unregisters the subscriber and then releases data objects that only it was watching. If A
    ''' and B both watch "X;US;;0" and A is removed, the object stays; if only A watched it, the
    ''' object is freed.
    ''' </summary>
    Private Sub RemoveNotify(ByVal oDataNotify As CallaRo.IOTDataNotify) Implements CallaRo.IDataManager.RemoveNotify
        Dim oNotify As CNotifyTick
        Dim colKeys As New Generic.List(Of String)
        Dim sKey As String

        If oDataNotify Is Nothing Then Exit Sub
        If oDataNotify.Name Is Nothing Then Exit Sub

        If mcolNotifeesTick.ContainsKey(oDataNotify.Name) Then
            oNotify = mcolNotifeesTick.Item(oDataNotify.Name)
            ' The keys are copied before Dispose, because Dispose sets the wrapper's symbol
            ' dictionary to Nothing.
            colKeys.AddRange(oNotify.Keys)

            oNotify.Dispose()
            oNotify = Nothing
            ' The wrapper is removed before the keys are checked, so KeepDataObjectAlive sees only
            ' the subscribers that remain.
            mcolNotifeesTick.Remove(oDataNotify.Name)

            For Each sKey In colKeys
                KeepDataObjectAlive(sKey)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same steps as RemoveNotify, applied to the tick-array subscriber dictionary.
    ''' </summary>
    Private Sub RemoveNotifyTicks(ByVal oDataNotify As CallaRo.IOTDataNotifyTicks) Implements CallaRo.IDataManager.RemoveNotifyTicks
        Dim oNotifyTicks As CNotifyTicks
        Dim colKeys As New Generic.List(Of String)
        Dim sKey As String

        If oDataNotify Is Nothing Then Exit Sub
        If oDataNotify.Name Is Nothing Then Exit Sub

        If mcolNotifeesTicks.ContainsKey(oDataNotify.Name) Then
            oNotifyTicks = mcolNotifeesTicks.Item(oDataNotify.Name)
            colKeys.AddRange(oNotifyTicks.Keys)

            oNotifyTicks.Dispose()
            oNotifyTicks = Nothing
            mcolNotifeesTicks.Remove(oDataNotify.Name)

            For Each sKey In colKeys
                KeepDataObjectAlive(sKey)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Calls for a Name that was never registered are ignored. Otherwise the symbol joins this
    ''' subscriber's watch list, and the shared data object is created only if no subscriber has
    ''' requested this key before.
    ''' </summary>
    Private Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As CallaRo.IOTDataNotify) Implements CallaRo.IDataManager.Notify
        Dim oNotify As CNotifyTick

        If mcolNotifeesTick.ContainsKey(oDataNotify.Name) Then
            oNotify = mcolNotifeesTick.Item(oDataNotify.Name)
            oNotify.Add(sSymbol, sCountry, sExchange, nSymbolType)
            ObtainDataObject(sSymbol, sCountry, sExchange, nSymbolType)
        End If
    End Sub

    ''' <summary>
    ''' Same as Notify, but the symbol is added to the tick-array subscriber's list.
    ''' </summary>
    Private Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As CallaRo.IOTDataNotifyTicks) Implements CallaRo.IDataManager.NotifyTicks
        Dim oNotifyTicks As CNotifyTicks

        If mcolNotifeesTicks.ContainsKey(oDataNotify.Name) Then
            oNotifyTicks = mcolNotifeesTicks.Item(oDataNotify.Name)
            oNotifyTicks.Add(sSymbol, sCountry, sExchange, nSymbolType)
            ObtainDataObject(sSymbol, sCountry, sExchange, nSymbolType)
        End If
    End Sub

    ''' <summary>
    ''' The key is checked by KeepDataObjectAlive even when the subscriber is unknown, so an
    ''' unwatched data object is freed either way.
    ''' </summary>
    Private Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As CallaRo.IOTDataNotify) Implements CallaRo.IDataManager.UnNotify
        Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)
        Dim oNotify As CNotifyTick

        If mcolNotifeesTick.ContainsKey(oDataNotify.Name) Then
            oNotify = mcolNotifeesTick.Item(oDataNotify.Name)
            oNotify.Remove(sKey)
        End If

        KeepDataObjectAlive(sKey)
    End Sub

    ''' <summary>
    ''' Mirror of UnNotify for tick-array subscribers.
    ''' </summary>
    Private Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As CallaRo.IOTDataNotifyTicks) Implements CallaRo.IDataManager.UnNotifyTicks
        Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)
        Dim oNotifyTicks As CNotifyTicks

        If mcolNotifeesTicks.ContainsKey(oDataNotify.Name) Then
            oNotifyTicks = mcolNotifeesTicks.Item(oDataNotify.Name)
            oNotifyTicks.Remove(sKey)
        End If

        KeepDataObjectAlive(sKey)
    End Sub

    ''' <summary>
    ''' Checks only the shared map and never creates a data object.
    ''' </summary>
    Private Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements CallaRo.IDataManager.ContainsDataObject
        Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)
        Return mcolDataObjects.ContainsKey(sKey)
    End Function

    ''' <summary>
    ''' Returns Nothing for keys not yet obtained and does not create one, unlike GetDP.
    ''' </summary>
    Private Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As CallaRo.IOTRTData Implements CallaRo.IDataManager.GetDataObject
        Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)

        If mcolDataObjects.ContainsKey(sKey) Then
            Return mcolDataObjects.Item(sKey)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when GoWorld and goProfile are both Nothing, after Dispose, or when a
    ''' non-time-based periodicity/compression is not loaded in goIDataServer. Otherwise it gets or
    ''' creates the data object and loads data when needed before returning the requested DP.
    ''' </summary>
    Private Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CallaRo.CNSDPBase Implements CallaRo.IDataManager.GetDP
        Dim oRTData As CallaRo.IOTRTData
        Dim oDP As CNSDPBase
        Dim oSymbol As CallaRo.LandeBex
        Dim sKey As String

        If GoWorld Is Nothing AndAlso goProfile Is Nothing Then
            Return Nothing
        End If

        If mcolDataObjects Is Nothing Then
            Return Nothing
        End If

        If Not CPeriod.IsTimeBased(nPeriodicity) Then
            If Not goIDataServer.PCLoadedEx(nPeriodicity, nCompression) Then
                Return Nothing
            End If
        End If

        ' Objects created here are stored only when not Nothing and, unlike in ObtainDataObject,
        ' get no Book or Stock field interest.
        sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)
        If mcolDataObjects.ContainsKey(sKey) Then
            oRTData = mcolDataObjects.Item(sKey)
        Else
            oRTData = moSignalWatch.GetDataReferenceEx(sSymbol, sCountry, sExchange, nSymbolType, Me, Me)
            If oRTData IsNot Nothing Then
                mcolDataObjects.Add(sKey, oRTData)
            End If
        End If

        If oRTData IsNot Nothing Then
            ' A load is triggered when the requested DP is missing, or the daily DP (period day,
            ' compression 1) is missing or has no records.
            If oRTData.DP(nPeriodicity, nCompression) Is Nothing OrElse _
                        oRTData.DP(enuPeriodicity.pcDay, 1) Is Nothing OrElse _
                        oRTData.DP(enuPeriodicity.pcDay, 1).NumRec = 0 Then
                If GoWorld Is Nothing AndAlso goProfile Is Nothing Then
                    Return Nothing
                End If
                ' Continuous and portfolio symbols load with an empty path and source 0. Other
                ' symbols take "Path" and "source" from the symbol record and load only when a
                ' string Path field exists.
                If nSymbolType = enuSymbolType.stContinuous OrElse nSymbolType = enuSymbolType.stPortfolio Then
                    oRTData.LoadData("", 0)
                Else
                    oSymbol = moSignalWatch.GetSymbol(oRTData.Symbol, oRTData.Country)
                    If oSymbol IsNot Nothing Then
                        If oSymbol.FieldExists("Path", enuFieldType.enuFieldTypeString) Then
                            oRTData.LoadData(oSymbol.GetString("Path"), oSymbol.GetLong("source"))
                        End If
                        ' The symbol record from GetSymbol is disposed here whether or not it had
                        ' a Path.
                        oSymbol.Dispose()
                    End If
                End If
            End If

            ' The DP is read again after any load. If it is still empty, one more LoadData("", 0)
            ' is run and the DP is fetched a second time.
            oDP = oRTData.DP(nPeriodicity, nCompression)
            If oDP IsNot Nothing Then
                If oDP.NumRec = 0 Then
                    oRTData.LoadData("", 0)
                    oDP = oRTData.DP(nPeriodicity, nCompression)
                End If
            End If
            Return oDP
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Uses only an already obtained data object. If none exists, GetRTFieldValueEx returns 0 and
    ''' leaves dTimeStamp as the caller passed it.
    ''' </summary>
    Private Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double Implements CallaRo.IDataManager.GetRTFieldValue
        Dim oRTData As CallaRo.IOTRTData

        oRTData = GetDataObject(sSymbol, sCountry, sExchange, nSymbolType)

        GetRTFieldValue = GetRTFieldValueEx(oRTData, nRTField, bRealTime, dTimeStamp)
    End Function

    ''' <summary>
    ''' With bRealTime, the value comes from the live statistic and the timestamp is one minute
    ''' after now. For data not covering all sessions, that time is mapped through the one-minute
    ''' trade period's MakeTradeDate. Otherwise daily data is loaded if missing and GetEODSingle
    ''' supplies both the value and dTimeStamp.
    ''' </summary>
    Private Function GetRTFieldValueEx(ByVal oRTData As CallaRo.IOTRTData, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double Implements CallaRo.IDataManager.GetRTFieldValueEx
        Dim oSymbol As CallaRo.LandeBex
        Dim dValue As Double

        If oRTData IsNot Nothing Then
            If bRealTime Then
                dValue = CDbl(oRTData.GetRTStatistic(nRTField))
                If oRTData.AllSessions Then
                    dTimeStamp = Now.AddMinutes(1)
                Else
                    dTimeStamp = oRTData.TradePeriodPC(enuPeriodicity.pcMinute, 1).MakeTradeDate(Now.AddMinutes(1))
                End If
            Else
                ' Same Path/source lookup GetDP uses, done only when the daily DP does not exist
                ' yet.
                If oRTData.DP(enuPeriodicity.pcDay, 1) Is Nothing Then
                    oSymbol = moSignalWatch.GetSymbol(oRTData.Symbol, oRTData.Country)
                    If oSymbol IsNot Nothing Then
                        If oSymbol.FieldExists("Path", enuFieldType.enuFieldTypeString) Then
                            oRTData.LoadData(oSymbol.GetString("Path"), oSymbol.GetLong("source"))
                        End If
                        oSymbol.Dispose()
                    End If
                End If

                dValue = oRTData.GetEODSingle(nRTField, dTimeStamp)
            End If
        End If

        ' dValue is still 0 when oRTData is Nothing.
        Return dValue
    End Function

    ''' <summary>
    ''' The ByRef outputs are left untouched when oDP is Nothing or empty, when the base DP is
    ''' missing, or when the mode is none of the listed ones, so callers should set them beforehand.
    ''' For a broker on a calculated period, the close comes from the intraday base-period DP, while
    ''' the record and date come from oDP.
    ''' </summary>
    Private Sub GetLastBarInfo(ByVal oDP As CallaRo.CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double) Implements CallaRo.IDataManager.GetLastBarInfo
        Dim dDate As Date
        Dim oBaseDP As CallaRo.CNSDPBase
        Dim nBaseRec As Integer
        Dim bBaseDP As Boolean

        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
            Exit Sub
        End If

        If bBroker AndAlso oDP.Period.Calculated Then
            oBaseDP = oDP.GetDP(enuDPConfirmation.Intraday, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
            If oBaseDP Is Nothing Then Exit Sub
        Else
            bBaseDP = True
            oBaseDP = oDP
        End If

        ' Modes working on the full series take the last record. With NumRec = 250, nEndRec = 249
        ' and the close is read from the base DP's own last record.
        If goGlobals.Mode = enuMode.nsmLoaded Or goGlobals.Mode = enuMode.nsmHistorical Or goGlobals.Mode = enuMode.nsmChart Or goGlobals.Mode = enuMode.nsmTrading Then
            nEndRec = oDP.NumRec - 1
            dEndDate = oDP.Date(nEndRec)
            dLastClose = oBaseDP.Close(oBaseDP.NumRec - 1)
        ElseIf goGlobals.Mode = enuMode.nsmLab Then
            dDate = goGlobals.LabMarketDate
            If Not oDP.Period.TimeBased Then
                nEndRec = oDP.FindRecordByCloseDate(dDate)
            Else
                nEndRec = oDP.FindRecordByDate(dDate)
            End If
            If nEndRec >= 0 Then
                dEndDate = oDP.Date(nEndRec)
                ' When oBaseDP is oDP, the matched index is reused instead of searching again.
                If bBaseDP Then
                    nBaseRec = nEndRec
                Else
                    If Not oBaseDP.Period.TimeBased Then
                        nBaseRec = oBaseDP.FindRecordByCloseDate(dDate)
                    Else
                        nBaseRec = oBaseDP.FindRecordByDate(dDate)
                    End If
                End If
                If nBaseRec >= 0 Then
                    dLastClose = oBaseDP.Close(nBaseRec)
                End If
            End If
        ElseIf goGlobals.Mode = enuMode.nsmGame Then
            dDate = goGlobals.GameMarketDate
            If Not oDP.Period.TimeBased Then
                nEndRec = oDP.FindRecordByCloseDate(dDate)
            Else
                nEndRec = oDP.FindRecordByDate(dDate)
            End If
            If nEndRec >= 0 Then
                dEndDate = oDP.Date(nEndRec)
                nBaseRec = oBaseDP.FindRecordByDate(dDate)
                If nBaseRec >= 0 Then
                    dLastClose = oBaseDP.Close(nBaseRec)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False when no resolver was given or after Dispose; otherwise the result and
    ''' tSymbolResolved come from moDataManager.
    ''' </summary>
    Private Function ResolveSymbol(ByRef tSymbolToResolve As CallaRo.tSymbol, ByRef tRefSymbol As CallaRo.tSymbol, ByRef tSymbolResolved As CallaRo.tSymbol) As Boolean Implements CallaRo.IDataManager.ResolveSymbol
        If moDataManager Is Nothing Then Return False
        Return moDataManager.ResolveSymbol(tSymbolToResolve, tRefSymbol, tSymbolResolved)
    End Function

    ''' <summary>
    ''' Requests a data object for every symbol of every subscriber. ObtainDataObject skips keys
    ''' already present, so this can rebuild the map after FreeDataObjects without duplicates.
    ''' </summary>
    Private Sub ObtainDataObjects() Implements CallaRo.IDataManager.ObtainDataObjects
        Dim oNotify As CNotifyTick
        Dim oNotifyTicks As CNotifyTicks
        Dim oSymbol As CallaRo.tSymbol

        If mcolNotifeesTick IsNot Nothing Then
            For Each oNotify In mcolNotifeesTick.Values
                For Each oSymbol In oNotify.Symbols
                    ObtainDataObject(oSymbol.sSymbol, oSymbol.sCountry, oSymbol.sExchange, oSymbol.nSymbolType)
                Next
            Next
        End If

        If mcolNotifeesTicks IsNot Nothing Then
            For Each oNotifyTicks In mcolNotifeesTicks.Values
                For Each oSymbol In oNotifyTicks.Symbols
                    ObtainDataObject(oSymbol.sSymbol, oSymbol.sCountry, oSymbol.sExchange, oSymbol.nSymbolType)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each key is requested from moSignalWatch once, with this manager as both notify sinks, and
    ''' Book and Stock field interest is added to a new object.
    ''' </summary>
    Private Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements CallaRo.IDataManager.ObtainDataObject
        Dim oRTData As CallaRo.IOTRTData
        Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)

        If Not mcolDataObjects.ContainsKey(sKey) Then
            oRTData = moSignalWatch.GetDataReferenceEx(sSymbol, sCountry, sExchange, nSymbolType, Me, Me)
            If oRTData IsNot Nothing Then
                oRTData.AddFieldInterest(enuField.Book)
                oRTData.AddFieldInterest(enuField.Stock)
            End If
            mcolDataObjects.Add(sKey, oRTData)
        End If
    End Sub

    ''' <summary>
    ''' Releases the object even if subscribers still watch the key; KeepDataObjectAlive is the path
    ''' that checks for that first. Returns at once after Dispose.
    ''' </summary>
    Private Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements CallaRo.IDataManager.FreeDataObject
        Dim oRTData As CallaRo.IOTRTData
        Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)

        If Me.mcolDataObjects Is Nothing Then Exit Sub

        If mcolDataObjects.ContainsKey(sKey) Then
            oRTData = mcolDataObjects.Item(sKey)
            moSignalWatch.FreeDataReferenceEx(oRTData, Me, Me)
            oRTData = Nothing
            mcolDataObjects.Remove(sKey)
        End If
    End Sub

    ''' <summary>
    ''' Releases every data object but keeps the subscriber watch lists, which ObtainDataObjects can
    ''' use to recreate them.
    ''' </summary>
    Private Sub FreeDataObjects() Implements CallaRo.IDataManager.FreeDataObjects
        Dim oRTData As CallaRo.IOTRTData

        If Me.mcolDataObjects IsNot Nothing Then
            For Each oRTData In mcolDataObjects.Values
                Me.moSignalWatch.FreeDataReferenceEx(oRTData, Me, Me)
                oRTData = Nothing
            Next
            mcolDataObjects.Clear()
        End If
    End Sub

#End Region

#Region "IOTDataNotify"

    ''' <summary>
    ''' The same constant name is returned for both notify interfaces this class implements.
    ''' </summary>
    ReadOnly Property Name() As String Implements CallaRo.IOTDataNotify.Name
        Get
            Return "BrokerageEngine.CDataManager"
        End Get
    End Property

    Private ReadOnly Property IsChart() As Boolean Implements CallaRo.IOTDataNotify.IsChart
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Iterates a ToList snapshot, so subscribers added or removed during a callback do not change
    ''' the dictionary being enumerated. Only subscribers watching this data object's key receive
    ''' the bars.
    ''' </summary>
    Sub NotifyBars(ByVal oRTData As CallaRo.IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements CallaRo.IOTDataNotify.NotifyBars
        Dim oNotify As CNotifyTick
        Dim colNotifiees As Generic.List(Of CNotifyTick)
        Dim sKey As String = Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)

        colNotifiees = mcolNotifeesTick.Values.ToList
        For Each oNotify In colNotifiees
            If oNotify.Contains(sKey) Then
                oNotify.DataNotify.NotifyBars(oRTData, nPeriodicity, nCompression, nNumBars)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike NotifyBars and NotifyTick, change messages go to every tick subscriber whose
    ''' DataNotify is set, whatever symbols it watches.
    ''' </summary>
    Sub NotifyChange(ByVal oRTData As CallaRo.IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements CallaRo.IOTDataNotify.NotifyChange
        Dim oNotify As CNotifyTick

        Dim colNotifiees As Generic.List(Of CNotifyTick) = mcolNotifeesTick.Values.ToList()
        For Each oNotify In colNotifiees
            If Not oNotify.DataNotify Is Nothing Then
                oNotify.DataNotify.NotifyChange(oRTData, nMessage, nPeriodicity, nCompression)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same snapshot and key filter as NotifyBars.
    ''' </summary>
    Sub NotifyTick(ByVal oRTData As CallaRo.IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements CallaRo.IOTDataNotify.NotifyTick
        Dim oNotify As CNotifyTick
        Dim colNotifiees As Generic.List(Of CNotifyTick)
        Dim sKey As String = Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)

        colNotifiees = mcolNotifeesTick.Values.ToList
        For Each oNotify In colNotifiees
            If oNotify.Contains(sKey) Then
                oNotify.DataNotify.NotifyTick(oRTData, bTrade, bLastTick)
            End If
        Next
    End Sub

#End Region

#Region "IOTDataNotifyTicks"

    ''' <summary>
    ''' Returns the same name as Name, for the IOTDataNotifyTicks interface.
    ''' </summary>
    Private ReadOnly Property Name1() As String Implements CallaRo.IOTDataNotifyTicks.Name
        Get
            Return "BrokerageEngine.CDataManager"
        End Get
    End Property

    ''' <summary>
    ''' The tick and time arrays are passed ByRef straight through, so each matching subscriber
    ''' receives the same array references.
    ''' </summary>
    Sub NotifyTrades(ByVal oRTData As CallaRo.IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date) Implements CallaRo.IOTDataNotifyTicks.NotifyTrades
        Dim oNotifyTicks As CNotifyTicks
        Dim sKey As String = Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)

        For Each oNotifyTicks In mcolNotifeesTicks.Values.ToList
            If oNotifyTicks.Contains(sKey) Then
                oNotifyTicks.DataNotify.NotifyTrades(oRTData, afTicks, adTimes)
            End If
        Next
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Frees the data object for sKey only when no subscriber in either dictionary still watches
    ''' it; the first match exits. The live value collections are enumerated, so Contains must not
    ''' change them. Contains returns False for disposed wrappers.
    ''' </summary>
    Private Sub KeepDataObjectAlive(ByVal sKey As String)
        Dim oNotifyTicks As CNotifyTicks
        Dim oNotify As CNotifyTick

        Dim colNotifiees1 As Generic.Dictionary(Of String, CNotifyTick).ValueCollection = mcolNotifeesTick.Values
        For Each oNotify In colNotifiees1
            If oNotify.Contains(sKey) Then
                Exit Sub
            End If
        Next

        Dim colNotifiees2 As Generic.Dictionary(Of String, CNotifyTicks).ValueCollection = mcolNotifeesTicks.Values
        For Each oNotifyTicks In colNotifiees2
            If oNotifyTicks.Contains(sKey) Then
                Exit Sub
            End If
        Next

        If mcolDataObjects.ContainsKey(sKey) Then
            moSignalWatch.FreeDataReferenceEx(mcolDataObjects(sKey), Me, Me)
            mcolDataObjects.Remove(sKey)
        End If
    End Sub

    ''' <summary>
    ''' Joins the parts with ";" and uses the numeric symbol type. Symbol "ABC", country "US", empty
    ''' exchange and a type whose integer value is 2 gives "ABC;US;;2".
    ''' </summary>
    Private Shared Function Key( _
                ByVal sSymbol As String, _
                ByVal sCountry As String, _
                ByVal sExchange As String, _
                ByVal nSymbolType As enuSymbolType) As String

        Return sSymbol & ";" & sCountry & ";" & sExchange & ";" & CInt(nSymbolType).ToString
    End Function

    ''' <summary>
    ''' Adds periodicity and compression to the key. The enums are formatted with ToString (member
    ''' names), so these strings never equal Key's numeric form for the same symbol.
    ''' </summary>
    Private Shared Function KeyPC( _
                ByVal sSymbol As String, _
                ByVal sCountry As String, _
                ByVal sExchange As String, _
                ByVal nSymbolType As enuSymbolType, _
                ByVal nPeriodicity As enuPeriodicity, _
                ByVal nCompression As Short) As String

        Return sSymbol & ";" & sCountry & ";" & _
            sExchange & ";" & _
            nSymbolType.ToString & ";" & _
            nPeriodicity.ToString & ";" & _
            nCompression.ToString
    End Function

#End Region

#Region "CNotifyTick"

    ''' <summary>
    ''' Pairs one bar/tick subscriber with the symbols it watches, keyed with CDataManager.Key so
    ''' the manager's key lookups match.
    ''' </summary>
    Private Class CNotifyTick
        Implements IDisposable

        Private moNotify As CallaRo.IOTDataNotify
        Private mcolSymbols As Generic.Dictionary(Of String, CallaRo.tSymbol)

        Friend Sub New(ByVal oNotify As IOTDataNotify)
            moNotify = oNotify
            mcolSymbols = New Generic.Dictionary(Of String, CallaRo.tSymbol)
        End Sub

        ''' <summary>
        ''' Clears the subscriber and symbol dictionary. Afterwards only Contains tolerates the
        ''' instance; Add, Remove, Keys and Symbols dereference the cleared dictionary.
        ''' </summary>
        Friend Sub Dispose()
            moNotify = Nothing
            mcolSymbols = Nothing
            GC.SuppressFinalize(Me)
        End Sub

        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            Dispose()
        End Sub

        Friend Sub Add( _
                    ByVal sSymbol As String, _
                    ByVal sCountry As String, _
                    ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType)

            Dim sKey As String = CDataManager.Key(sSymbol, sCountry, sExchange, nSymbolType)
            Dim tSymbol As New tSymbol

            ' A duplicate key is ignored, and the first stored tSymbol is kept.
            If Not mcolSymbols.ContainsKey(sKey) Then
                tSymbol.sSymbol = sSymbol
                tSymbol.sCountry = sCountry
                tSymbol.sExchange = sExchange
                tSymbol.nSymbolType = nSymbolType
                mcolSymbols.Add(sKey, tSymbol)
            End If
        End Sub

        Friend Sub Remove(ByVal sKey As String)
            If mcolSymbols.ContainsKey(sKey) Then
                mcolSymbols.Remove(sKey)
            End If
        End Sub

        Friend Function Contains(ByVal sKey As String) As Boolean
            Return mcolSymbols IsNot Nothing AndAlso mcolSymbols.ContainsKey(sKey)
        End Function

        ''' <summary>
        ''' Keys and Symbols return new lists, so callers can iterate them while the watch set
        ''' changes or is disposed.
        ''' </summary>
        Friend ReadOnly Property Keys() As Generic.List(Of String)
            Get
                Return mcolSymbols.Keys.ToList
            End Get
        End Property

        Friend ReadOnly Property Symbols() As Generic.List(Of CallaRo.tSymbol)
            Get
                Return mcolSymbols.Values.ToList
            End Get
        End Property

        Friend ReadOnly Property DataNotify() As CallaRo.IOTDataNotify
            Get
                Return moNotify
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same structure and rules as CNotifyTick, for subscribers that receive tick arrays through
    ''' NotifyTrades.
    ''' </summary>
    Private Class CNotifyTicks
        Implements IDisposable

        Private moNotify As CallaRo.IOTDataNotifyTicks
        Private mcolSymbols As Generic.Dictionary(Of String, CallaRo.tSymbol)

        Friend Sub New(ByVal oNotify As IOTDataNotifyTicks)
            moNotify = oNotify
            mcolSymbols = New Generic.Dictionary(Of String, CallaRo.tSymbol)
        End Sub

        Friend Sub Dispose()
            moNotify = Nothing
            mcolSymbols = Nothing
            GC.SuppressFinalize(Me)
        End Sub

        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            Dispose()
        End Sub

        Friend Sub Add( _
                    ByVal sSymbol As String, _
                    ByVal sCountry As String, _
                    ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType)

            Dim sKey As String = CDataManager.Key(sSymbol, sCountry, sExchange, nSymbolType)
            Dim tSymbol As New tSymbol

            If Not mcolSymbols.ContainsKey(sKey) Then
                tSymbol.sSymbol = sSymbol
                tSymbol.sCountry = sCountry
                tSymbol.sExchange = sExchange
                tSymbol.nSymbolType = nSymbolType
                mcolSymbols.Add(sKey, tSymbol)
            End If
        End Sub

        Friend Sub Remove(ByVal sKey As String)
            If mcolSymbols.ContainsKey(sKey) Then
                mcolSymbols.Remove(sKey)
            End If
        End Sub

        Friend Function Contains(ByVal sKey As String) As Boolean
            Return mcolSymbols IsNot Nothing AndAlso mcolSymbols.ContainsKey(sKey)
        End Function

        Friend ReadOnly Property Keys() As Generic.List(Of String)
            Get
                Return mcolSymbols.Keys.ToList
            End Get
        End Property

        Friend ReadOnly Property Symbols() As Generic.List(Of CallaRo.tSymbol)
            Get
                Return mcolSymbols.Values.ToList
            End Get
        End Property

        Friend ReadOnly Property DataNotify() As CallaRo.IOTDataNotifyTicks
            Get
                Return moNotify
            End Get
        End Property
    End Class

#End Region

End Class
