' Keeps order notifications in memory and persists them per broker in a DAO database.
' COrderNotificationCollection stores notifications in a dictionary keyed by account, symbol,
' country, exchange and symbol type, plus the date when the constructor asks for it.
' CNotificationData fills such a collection from the open or historical table, writes single rows
' back, and deletes rows through stored parameterized queries. Its constructor deletes and
' recreates those six queries, and the Remove methods run them later by name. All database rows it
' reads or deletes are limited to its own Brokerage value.
Option Strict On
Option Explicit On

''' <summary>
''' Every interface member is declared Private with Implements, so callers reach the collection only
''' through CallaRo.IOrderNotificationCollection.
''' </summary>
Public Class COrderNotificationCollection
    Inherits DictionaryBase
    Implements CallaRo.IOrderNotificationCollection

    ''' <summary>
    ''' When False, notifications for the same instrument on different dates share one key, so
    ''' adding a second one replaces the first.
    ''' </summary>
    Private mbUseDateInKey As Boolean

    Public Sub New(ByVal bUseDateInKey As Boolean)
        MyBase.New()
        mbUseDateInKey = bUseDateInKey
    End Sub

    ''' <summary>
    ''' The empty hook overrides add no validation, so DictionaryBase accepts any key and value
    ''' without checks.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal oKey As Object, ByVal oValue As Object)
        ' Not Inherited
    End Sub

    Protected Overrides Sub OnSet(ByVal oKey As Object, ByVal oOldValue As Object, ByVal oNewValue As Object)
        ' Not Inherited
    End Sub

    Protected Overrides Sub OnRemove(ByVal oKey As Object, ByVal oValue As Object)
        ' Not Inherited
    End Sub

    ''' <summary>
    ''' Returns the stored value unchanged on every read through Dictionary.
    ''' </summary>
    Protected Overrides Function OnGet(ByVal oKey As Object, ByVal oCurrentValue As Object) As Object
		Return oCurrentValue
	End Function

    Private Sub ClearNotifications() Implements CallaRo.IOrderNotificationCollection.ClearNotifications
		Clear()
	End Sub

    ''' <summary>
    ''' A key that is not present is a no-op. When dates are not part of the key, dDate has no
    ''' effect on which entry is removed.
    ''' </summary>
    Private Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dDate As Date) Implements CallaRo.IOrderNotificationCollection.RemoveNotification
        Dim sKey As String

        sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
        If Dictionary.Contains(sKey) Then Dictionary.Remove(sKey)
    End Sub

    Private Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dDate As Date) As Boolean Implements CallaRo.IOrderNotificationCollection.ContainsNotification
        Dim sKey As String

        sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
        Return Dictionary.Contains(sKey)
    End Function

    ''' <summary>
    ''' This is an upsert. Any entry with the same key is removed first, because Dictionary.Add
    ''' throws ArgumentException on a duplicate key.
    ''' </summary>
    Private Sub AddNotification(ByVal oNotification As CallaRo.IOrderNotification) Implements CallaRo.IOrderNotificationCollection.AddNotification
        Dim sKey As String

        sKey = Key(oNotification.AccountName, oNotification.Symbol, oNotification.Country, oNotification.Exchange, oNotification.SymbolType, oNotification.Date)
        If Dictionary.Contains(sKey) Then Dictionary.Remove(sKey)
        Dictionary.Add(sKey, oNotification)
    End Sub

    ''' <summary>
    ''' Account names are compared case-insensitively through CompareMethod.Text. The result array
    ''' grows by one on each match, so two matches give ReDim(0) and then ReDim(1), a length of 2.
    ''' When nothing matches it returns Nothing, not an empty array. Order follows hashtable
    ''' enumeration, not insertion order.
    ''' </summary>
    Private Function NotificationsByAccount(ByVal sAccountName As String) As CallaRo.IOrderNotification() Implements CallaRo.IOrderNotificationCollection.NotificationsByAccount
        Dim oNotification As CallaRo.IOrderNotification
        Dim oNotifications() As CallaRo.IOrderNotification
        Dim I As Integer

        oNotifications = Nothing
        For Each oNotification In Dictionary.Values
            If StrComp(oNotification.AccountName, sAccountName, CompareMethod.Text) = 0 Then
                ReDim Preserve oNotifications(I)
                oNotifications(I) = oNotification
                I = I + 1
            End If
        Next oNotification
        Return oNotifications
    End Function

    ''' <summary>
    ''' The getter returns Nothing for a missing key. The setter replaces only an existing entry and
    ''' silently ignores a new key, so adding must go through AddNotification. The setter does not
    ''' check that the value's own fields match the key it is stored under.
    ''' </summary>
    Private Property Item(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dDate As Date) As CallaRo.IOrderNotification Implements CallaRo.IOrderNotificationCollection.Notification
        Get
            Dim sKey As String

            sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
            If Dictionary.Contains(sKey) Then
                Return CType(Dictionary.Item(sKey), CallaRo.IOrderNotification)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As CallaRo.IOrderNotification)
            Dim sKey As String

            sKey = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dDate)
            If Dictionary.Contains(sKey) Then
                Dictionary.Item(sKey) = Value
			End If
        End Set
    End Property

	''' <summary>
	''' Returns a new array of the same notification references, sized to Count under a lock on the
	''' Dictionary object. An empty collection gives ReDim to -1, which is a zero-length array, not
	''' Nothing.
	''' </summary>
	Private ReadOnly Property Notifications() As CallaRo.IOrderNotification() Implements CallaRo.IOrderNotificationCollection.Notifications
		Get
			Dim oNotifications() As CallaRo.IOrderNotification
			SyncLock Dictionary
				ReDim oNotifications(Dictionary.Count - 1)
				Dictionary.Values.CopyTo(oNotifications, 0)
			End SyncLock
			Return oNotifications
		End Get

	End Property

	Private ReadOnly Property NumNotifications() As Integer Implements CallaRo.IOrderNotificationCollection.NumNotifications
		Get
			Return Dictionary.Count
		End Get

	End Property

	''' <summary>
	''' Fields are joined with hyphens, so account ACC, symbol IBM, country US, exchange NYSE and
	''' symbol type value 1 give "ACC-IBM-US-NYSE-1". With dates enabled, Date.ToString appends the
	''' date in the current culture's format, so the keys depend on that culture.
	''' </summary>
	Private Function Key(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dDate As Date) As String
		If mbUseDateInKey Then
			Return sAccountName & "-" & sSymbol & "-" & sCountry & "-" & sExchange & "-" & CStr(nSymbolType) & "-" & dDate.ToString
		Else
			Return sAccountName & "-" & sSymbol & "-" & sCountry & "-" & sExchange & "-" & CStr(nSymbolType)
		End If
	End Function

End Class

''' <summary>
''' Reads and writes notification rows for one broker in the OpenNotifications and
''' HistoricalNotifications tables. Every public method picks the table from bHistorical, apart from
''' the bulk deletes, which clear both tables.
''' </summary>
Public Class CNotificationData
	Implements IDisposable

	Private Const OPEN_NOTIFICATIONS_TABLE As String = "OpenNotifications"
	Private Const HIST_NOTIFICATIONS_TABLE As String = "HistoricalNotifications"
	''' <summary>
	''' The table names double as prefixes for the stored query names. Each of the three suffixes is
	''' appended to both table names, giving six queries such as "OpenNotifications_DELETE_ALL".
	''' </summary>
	Private Const QUERYDEF_DELETE As String = "_DELETE"
	Private Const QUERYDEF_DELETE_ALL As String = "_DELETE_ALL"
	Private Const QUERYDEF_DELETE_BY_ACCOUNT As String = "_DELETE_BY_ACCOUNT"

	Private msBroker As String
	''' <summary>
	''' Opened and owned by the caller; Dispose only drops this reference.
	''' </summary>
	Private moBrokerageDB As dao.Database

	<CLSCompliant(False)>
	Public Sub New(ByVal sBroker As String, ByVal oBrokerageDB As dao.Database)
		msBroker = sBroker
		moBrokerageDB = oBrokerageDB
		SetupQueryDefs()
	End Sub

	''' <summary>
	''' Afterwards, methods that test moBrokerageDB for Nothing return without touching the
	''' database.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		moBrokerageDB = Nothing
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' Only this broker's rows are read, through a forward-only recordset in a single pass. Each
	''' row becomes a new COrderNotification added through AddNotification. When the collection's
	''' key leaves out the date, rows for the same instrument overwrite each other and the last one
	''' read wins.
	''' </summary>
	Public Sub LoadNotifications(ByVal colNotifications As CallaRo.IOrderNotificationCollection, ByVal bHistorical As Boolean)
		Dim oRS As dao.Recordset
		Dim oNotification As CallaRo.IOrderNotification
		Dim sSQL As String

		If moBrokerageDB Is Nothing Then Exit Sub
		If colNotifications Is Nothing Then Exit Sub

		' The collection is emptied before the query runs, so if opening the recordset throws, the
		' collection stays empty.
		colNotifications.ClearNotifications()
		sSQL = "Select [AccountName], [Symbol], [Country], [Exchange], [SymbolType]," & _
		 "        [Periodicity], [Compression], [Date], [ProfitStopLevel], [LossStopLevel]," & _
		"        [Acknowledged] From [" & CStr(IIf(bHistorical, HIST_NOTIFICATIONS_TABLE, OPEN_NOTIFICATIONS_TABLE)) & "] Where [Brokerage] = '" & PelviLix.modDBUtils.SQLFixup(msBroker) & "'"
		oRS = moBrokerageDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly)
		Do While Not oRS.EOF
			oNotification = New COrderNotification
			oNotification.AccountName = CStr(oRS.Fields("AccountName").Value)
			oNotification.Symbol = CStr(oRS.Fields("Symbol").Value)
			oNotification.Country = CStr(oRS.Fields("Country").Value)
			oNotification.Exchange = CStr(oRS.Fields("Exchange").Value)
			oNotification.SymbolType = CType(oRS.Fields("SymbolType").Value, CallaRo.enuSymbolType)
			oNotification.Periodicity = CType(oRS.Fields("Periodicity").Value, CallaRo.enuPeriodicity)
			oNotification.Compression = CShort(oRS.Fields("Compression").Value)
			oNotification.Date = CDate(oRS.Fields("Date").Value)
			oNotification.LossStopLevel = CDbl(oRS.Fields("LossStopLevel").Value)
			oNotification.ProfitStopLevel = CDbl(oRS.Fields("ProfitStopLevel").Value)
			oNotification.Acknowledged = CBool(oRS.Fields("Acknowledged").Value)
			colNotifications.AddNotification(oNotification)
			oRS.MoveNext()
		Loop

		oRS.Close()
		oRS = Nothing

	End Sub

	''' <summary>
	''' Dispatches to the historical or open table variant.
	''' </summary>
	Public Sub Insert(ByVal oNotification As CallaRo.IOrderNotification, ByVal bHistorical As Boolean)
		If bHistorical Then
			InsertHistoricalNotification(oNotification)
		Else
			InsertOpenNotification(oNotification)
		End If
	End Sub

	''' <summary>
	''' Dispatches to the historical or open table variant; see the Update methods below for the
	''' no-match behaviour.
	''' </summary>
	Public Sub Update(ByVal oNotification As CallaRo.IOrderNotification, ByVal bHistorical As Boolean)
		If bHistorical Then
			UpdateHistoricalNotification(oNotification)
		Else
			UpdateOpenNotification(oNotification)
		End If
	End Sub

	''' <summary>
	''' Dispatches to the historical or open table variant, which runs the matching stored _DELETE
	''' query.
	''' </summary>
	Public Sub Remove(ByVal oNotification As CallaRo.IOrderNotification, ByVal bHistorical As Boolean)
		If bHistorical Then
			RemoveHistoricalNotification(oNotification)
		Else
			RemoveOpenNotification(oNotification)
		End If
	End Sub

	''' <summary>
	''' Deletes the account's rows for this broker from both tables, open rows first and then
	''' historical.
	''' </summary>
	Public Sub RemoveAllByAccount(ByVal sAccountName As String)
		Dim oQDF As dao.QueryDef

		If moBrokerageDB Is Nothing Then Exit Sub

		oQDF = moBrokerageDB.QueryDefs(OPEN_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT)
		oQDF.Parameters("parBrokerage").Value = msBroker
		oQDF.Parameters("parAccountName").Value = sAccountName
		oQDF.Execute()

		oQDF = moBrokerageDB.QueryDefs(HIST_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT)
		oQDF.Parameters("parBrokerage").Value = msBroker
		oQDF.Parameters("parAccountName").Value = sAccountName
		oQDF.Execute()

	End Sub

	''' <summary>
	''' Deletes every row for this broker in both tables; rows belonging to other brokers are
	''' untouched.
	''' </summary>
	Public Sub RemoveAll()
		Dim oQDF As dao.QueryDef

		If moBrokerageDB Is Nothing Then Exit Sub

		oQDF = moBrokerageDB.QueryDefs(OPEN_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_ALL)
		oQDF.Parameters("parBrokerage").Value = msBroker
		oQDF.Execute()

		oQDF = moBrokerageDB.QueryDefs(HIST_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_ALL)
		oQDF.Parameters("parBrokerage").Value = msBroker
		oQDF.Execute()

	End Sub

	''' <summary>
	''' ClearQueryDefs runs first because DAO raises an error when CreateQueryDef is given a name
	''' that already exists. The parameter names declared here must match the names bound through
	''' Parameters(...) in the Remove methods.
	''' </summary>
	Private Sub SetupQueryDefs()
		Dim sSQL As String

		ClearQueryDefs()

		' The single-row delete matches all seven columns, and Date must be equal exactly, time
		' part included.
		sSQL = "Parameters [parBrokerage] Text, [parAccountName] Text," & _
		 "            [parSymbol] Text, [parCountry] Text," & _
		 "            [parExchange] Text, [parSymbolType] Int," & _
		 "            [parDate] Date;" & _
	" Delete From [" & PelviLix.modDBUtils.SQLFixup(OPEN_NOTIFICATIONS_TABLE) & "]" & _
	 " Where [Brokerage] = [parBrokerage] AND" & _
	 " [AccountName] = [parAccountName] AND" & _
	 "       [Symbol] = [parSymbol] AND [Country] = [parCountry] AND" & _
	 "       [Exchange] = [parExchange] AND [SymbolType] = [parSymbolType] AND" & _
	 "       [Date] = [parDate];"
		moBrokerageDB.CreateQueryDef(OPEN_NOTIFICATIONS_TABLE & QUERYDEF_DELETE, sSQL)

		sSQL = "Parameters [parBrokerage] Text, [parAccountName] Text," & _
		 "            [parSymbol] Text, [parCountry] Text," & _
		 "            [parExchange] Text, [parSymbolType] Int," & _
		 "            [parDate] Date;" & _
		 " Delete From [" & PelviLix.modDBUtils.SQLFixup(HIST_NOTIFICATIONS_TABLE) & "]" & _
		 " Where [Brokerage] = [parBrokerage] AND" & _
		 " [AccountName] = [parAccountName] AND" & _
		 "       [Symbol] = [parSymbol] AND [Country] = [parCountry] AND" & _
		 "       [Exchange] = [parExchange] AND [SymbolType] = [parSymbolType] AND" & _
		 "       [Date] = [parDate];"
		moBrokerageDB.CreateQueryDef(HIST_NOTIFICATIONS_TABLE & QUERYDEF_DELETE, sSQL)

		' The _DELETE_ALL queries filter only on Brokerage.
		sSQL = "Parameters [parBrokerage] Text;" & _
		 " Delete From [" & PelviLix.modDBUtils.SQLFixup(OPEN_NOTIFICATIONS_TABLE) & "]" & _
		 " Where [Brokerage] = [parBrokerage];"
		moBrokerageDB.CreateQueryDef(OPEN_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_ALL, sSQL)

		sSQL = "Parameters [parBrokerage] Text;" & _
		 " Delete From [" & PelviLix.modDBUtils.SQLFixup(HIST_NOTIFICATIONS_TABLE) & "]" & _
		 " Where [Brokerage] = [parBrokerage];"
		moBrokerageDB.CreateQueryDef(HIST_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_ALL, sSQL)

		' The _DELETE_BY_ACCOUNT queries filter on Brokerage and AccountName.
		sSQL = "Parameters [parBrokerage] Text, [parAccountName] Text;" & _
		 " Delete From [" & PelviLix.modDBUtils.SQLFixup(OPEN_NOTIFICATIONS_TABLE) & "]" & _
		 " Where [Brokerage] = [parBrokerage] AND [AccountName] = [parAccountName];"
		moBrokerageDB.CreateQueryDef(OPEN_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT, sSQL)

		sSQL = "Parameters [parBrokerage] Text, [parAccountName] Text;" & _
		 " Delete From [" & PelviLix.modDBUtils.SQLFixup(HIST_NOTIFICATIONS_TABLE) & "]" & _
		 " Where [Brokerage] = [parBrokerage] AND [AccountName] = [parAccountName];"
		moBrokerageDB.CreateQueryDef(HIST_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT, sSQL)

	End Sub

	Private Sub ClearQueryDefs()
		Dim I As Integer

		I = 0
		Do While I < moBrokerageDB.QueryDefs.Count
			If StrComp(moBrokerageDB.QueryDefs(I).Name, OPEN_NOTIFICATIONS_TABLE & QUERYDEF_DELETE, CompareMethod.Text) = 0 Or _
			 StrComp(moBrokerageDB.QueryDefs(I).Name, HIST_NOTIFICATIONS_TABLE & QUERYDEF_DELETE, CompareMethod.Text) = 0 Or _
			 StrComp(moBrokerageDB.QueryDefs(I).Name, OPEN_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_ALL, CompareMethod.Text) = 0 Or _
			 StrComp(moBrokerageDB.QueryDefs(I).Name, HIST_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_ALL, CompareMethod.Text) = 0 Or _
			 StrComp(moBrokerageDB.QueryDefs(I).Name, OPEN_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT, CompareMethod.Text) = 0 Or _
			 StrComp(moBrokerageDB.QueryDefs(I).Name, HIST_NOTIFICATIONS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT, CompareMethod.Text) = 0 Then
				moBrokerageDB.QueryDefs.Delete(moBrokerageDB.QueryDefs(I).Name)
			Else
				I = I + 1
			End If
		Loop

	End Sub

	''' <summary>
	''' Works as delete-then-add. RemoveOpenNotification first deletes the matching row through the
	''' stored query, then the dynaset select with the same criteria deletes the first row still
	''' matching, if any. AddNew then writes every field, so the table ends with this notification's
	''' current values.
	''' </summary>
	Private Sub InsertOpenNotification(ByVal oNotification As CallaRo.IOrderNotification)
		Dim oRS As dao.Recordset
		Dim sSQL As String

		RemoveOpenNotification(oNotification)

		' The date is formatted for the US inside #...#, because Jet reads such literals in
		' month/day order. Text values go through SQLFixup before being spliced into the text.
		sSQL = "Select * From [" & OPEN_NOTIFICATIONS_TABLE & "] Where [Brokerage] = '" & PelviLix.modDBUtils.SQLFixup(msBroker) & "' AND" & _
		 "       [AccountName] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.AccountName) & "' AND" & _
		 "       [Symbol] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Symbol) & "' AND" & _
		 "       [Country] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Country) & "' AND" & _
		 "       [Exchange] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Exchange) & "' AND" & _
		 "       [SymbolType] = " & CStr(oNotification.SymbolType) & " AND" & _
		 "       [Date] = #" & PelviLix.modDBUtils.DateFormatToUS(oNotification.Date) & "#"
		oRS = moBrokerageDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
		If Not oRS.EOF Then oRS.Delete()
		oRS.AddNew()
		oRS.Fields("Brokerage").Value = msBroker
		oRS.Fields("AccountName").Value = oNotification.AccountName
		oRS.Fields("Symbol").Value = oNotification.Symbol
		oRS.Fields("Country").Value = oNotification.Country
		oRS.Fields("Exchange").Value = oNotification.Exchange
		oRS.Fields("SymbolType").Value = oNotification.SymbolType
		oRS.Fields("Periodicity").Value = oNotification.Periodicity
		oRS.Fields("Compression").Value = oNotification.Compression
		oRS.Fields("Date").Value = oNotification.Date
		oRS.Fields("LossStopLevel").Value = oNotification.LossStopLevel
		oRS.Fields("ProfitStopLevel").Value = oNotification.ProfitStopLevel
		oRS.Fields("Acknowledged").Value = oNotification.Acknowledged
		' Commits the AddNew; until this call nothing new is written.
		oRS.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
		oRS.Close()
		oRS = Nothing
	End Sub

	''' <summary>
	''' Same delete-then-add sequence as InsertOpenNotification, run against the historical table.
	''' </summary>
	Private Sub InsertHistoricalNotification(ByVal oNotification As CallaRo.IOrderNotification)
		Dim oRS As dao.Recordset
		Dim sSQL As String

		RemoveHistoricalNotification(oNotification)

		sSQL = "Select * From [" & HIST_NOTIFICATIONS_TABLE & "] Where [Brokerage] = '" & PelviLix.modDBUtils.SQLFixup(msBroker) & "' AND" & _
		 "       [AccountName] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.AccountName) & "' AND" & _
			"       [Symbol] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Symbol) & "' AND" & _
			"       [Country] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Country) & "' AND" & _
			"       [Exchange] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Exchange) & "' AND" & _
		 "       [SymbolType] = " & CStr(oNotification.SymbolType) & " AND" & _
		 "       [Date] = #" & PelviLix.modDBUtils.DateFormatToUS(oNotification.Date) & "#"
		oRS = moBrokerageDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
		If Not oRS.EOF Then oRS.Delete()
		oRS.AddNew()
		oRS.Fields("Brokerage").Value = msBroker
		oRS.Fields("AccountName").Value = oNotification.AccountName
		oRS.Fields("Symbol").Value = oNotification.Symbol
		oRS.Fields("Country").Value = oNotification.Country
		oRS.Fields("Exchange").Value = oNotification.Exchange
		oRS.Fields("SymbolType").Value = oNotification.SymbolType
		oRS.Fields("Periodicity").Value = oNotification.Periodicity
		oRS.Fields("Compression").Value = oNotification.Compression
		oRS.Fields("Date").Value = oNotification.Date
		oRS.Fields("LossStopLevel").Value = oNotification.LossStopLevel
		oRS.Fields("ProfitStopLevel").Value = oNotification.ProfitStopLevel
		oRS.Fields("Acknowledged").Value = oNotification.Acknowledged
		oRS.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
		oRS.Close()
		oRS = Nothing
	End Sub

	''' <summary>
	''' Edits the matching row in place and never inserts, so a notification with no row leaves the
	''' table unchanged. The key columns are in the WHERE clause and are rewritten with the same
	''' values. In effect only Periodicity, Compression, the stop levels and Acknowledged change,
	''' and only on the first matching row.
	''' </summary>
	Private Sub UpdateOpenNotification(ByVal oNotification As CallaRo.IOrderNotification)
		Dim oRS As dao.Recordset
		Dim sSQL As String

		sSQL = "Select * From [" & OPEN_NOTIFICATIONS_TABLE & "] Where [Brokerage] = '" & PelviLix.modDBUtils.SQLFixup(msBroker) & "' AND" & _
		 "       [AccountName] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.AccountName) & "' AND" & _
		 "       [Symbol] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Symbol) & "' AND" & _
		 "       [Country] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Country) & "' AND" & _
		 "       [Exchange] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Exchange) & "' AND" & _
		 "       [SymbolType] = " & CStr(oNotification.SymbolType) & " AND" & _
		 "       [Date] = #" & PelviLix.modDBUtils.DateFormatToUS(oNotification.Date) & "#"
		oRS = moBrokerageDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
		If Not oRS.EOF Then
			oRS.Edit()
			oRS.Fields("Brokerage").Value = msBroker
			oRS.Fields("AccountName").Value = oNotification.AccountName
			oRS.Fields("Symbol").Value = oNotification.Symbol
			oRS.Fields("Country").Value = oNotification.Country
			oRS.Fields("Exchange").Value = oNotification.Exchange
			oRS.Fields("SymbolType").Value = oNotification.SymbolType
			oRS.Fields("Periodicity").Value = oNotification.Periodicity
			oRS.Fields("Compression").Value = oNotification.Compression
			oRS.Fields("Date").Value = oNotification.Date
			oRS.Fields("LossStopLevel").Value = oNotification.LossStopLevel
			oRS.Fields("ProfitStopLevel").Value = oNotification.ProfitStopLevel
			oRS.Fields("Acknowledged").Value = oNotification.Acknowledged
			oRS.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
		End If
		oRS.Close()
		oRS = Nothing
	End Sub

	''' <summary>
	''' Same in-place edit as UpdateOpenNotification, against the historical table; no match means
	''' nothing is written.
	''' </summary>
	Private Sub UpdateHistoricalNotification(ByVal oNotification As CallaRo.IOrderNotification)
		Dim oRS As dao.Recordset
		Dim sSQL As String

		sSQL = "Select * From [" & HIST_NOTIFICATIONS_TABLE & "] Where [Brokerage] = '" & PelviLix.modDBUtils.SQLFixup(msBroker) & "' AND" & _
		 "       [AccountName] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.AccountName) & "' AND" & _
		 "       [Symbol] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Symbol) & "' AND" & _
		 "       [Country] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Country) & "' AND" & _
		 "       [Exchange] = '" & PelviLix.modDBUtils.SQLFixup(oNotification.Exchange) & "' AND" & _
		 "       [SymbolType] = " & CStr(oNotification.SymbolType) & " AND" & _
		 "       [Date] = #" & PelviLix.modDBUtils.DateFormatToUS(oNotification.Date) & "#"
		oRS = moBrokerageDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
		If Not oRS.EOF Then
			oRS.Edit()
			oRS.Fields("Brokerage").Value = msBroker
			oRS.Fields("AccountName").Value = oNotification.AccountName
			oRS.Fields("Symbol").Value = oNotification.Symbol
			oRS.Fields("Country").Value = oNotification.Country
			oRS.Fields("Exchange").Value = oNotification.Exchange
			oRS.Fields("SymbolType").Value = oNotification.SymbolType
			oRS.Fields("Periodicity").Value = oNotification.Periodicity
			oRS.Fields("Compression").Value = oNotification.Compression
			oRS.Fields("Date").Value = oNotification.Date
			oRS.Fields("LossStopLevel").Value = oNotification.LossStopLevel
			oRS.Fields("ProfitStopLevel").Value = oNotification.ProfitStopLevel
			oRS.Fields("Acknowledged").Value = oNotification.Acknowledged
			oRS.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
		End If
		oRS.Close()
		oRS = Nothing
	End Sub

	''' <summary>
	''' Binds values to the stored parameterized _DELETE query instead of splicing them into SQL
	''' text. Deleting a row that does not exist has no effect.
	''' </summary>
	Private Sub RemoveOpenNotification(ByVal oNotification As CallaRo.IOrderNotification)
		Dim oQDF As dao.QueryDef

		If moBrokerageDB Is Nothing Then Exit Sub


		oQDF = moBrokerageDB.QueryDefs(OPEN_NOTIFICATIONS_TABLE & QUERYDEF_DELETE)
		oQDF.Parameters("parBrokerage").Value = msBroker
		oQDF.Parameters("parAccountName").Value = oNotification.AccountName
		oQDF.Parameters("parSymbol").Value = oNotification.Symbol
		oQDF.Parameters("parCountry").Value = oNotification.Country
		oQDF.Parameters("parExchange").Value = oNotification.Exchange
		oQDF.Parameters("parSymbolType").Value = oNotification.SymbolType
		oQDF.Parameters("parDate").Value = oNotification.Date
		oQDF.Execute()
	End Sub

	''' <summary>
	''' Historical counterpart of RemoveOpenNotification, using the query that SetupQueryDefs
	''' created for that table.
	''' </summary>
	Private Sub RemoveHistoricalNotification(ByVal oNotification As CallaRo.IOrderNotification)
		Dim oQDF As dao.QueryDef

		If moBrokerageDB Is Nothing Then Exit Sub


		oQDF = moBrokerageDB.QueryDefs(HIST_NOTIFICATIONS_TABLE & QUERYDEF_DELETE)
		oQDF.Parameters("parBrokerage").Value = msBroker
		oQDF.Parameters("parAccountName").Value = oNotification.AccountName
		oQDF.Parameters("parSymbol").Value = oNotification.Symbol
		oQDF.Parameters("parCountry").Value = oNotification.Country
		oQDF.Parameters("parExchange").Value = oNotification.Exchange
		oQDF.Parameters("parSymbolType").Value = oNotification.SymbolType
		oQDF.Parameters("parDate").Value = oNotification.Date
		oQDF.Execute()
	End Sub

End Class
