Imports System.IO
Imports PelviLix

Public Class CConfirmationData

	Implements IDisposable


#Region "Local Variables"

	Private Const OPEN_CONFIRMATIONS_TABLE As String = "OpenConfirmations"
	Private Const HIST_CONFIRMATIONS_TABLE As String = "HistoricalConfirmations"
	Private Const QUERYDEF_DELETE_OPEN As String = "_DELETE_OPEN"
	Private Const QUERYDEF_DELETE_HIST As String = "_DELETE_HIST"
	Private Const QUERYDEF_DELETE_ALL As String = "_DELETE_ALL"
	Private Const QUERYDEF_DELETE_BY_ACCOUNT As String = "_DELETE_BY_ACCOUNT"
	Private Const QUERYDEF_DELETE_BY_DATE As String = "_DELETE_BY_DATE_PRIOR"

	Private moBrokerageDB As DAO.Database		'a reference to the brokerages database
	Private msBroker As String

#End Region


#Region "Constructor/Destructor"

	<CLSCompliant(False)>
	Public Sub New(sBroker As String, oBrokerageDB As DAO.Database)
		'Create a new instance of this class
		'inputs:		sBroker - name of brokerage
		'				oBrokerageDB - DB containing confirmations table
		msBroker = sBroker
		moBrokerageDB = oBrokerageDB
		' oBrokerageDB must not be Nothing here. Unlike the other methods, SetupQueryDefs has no
		' Nothing check and uses the database at once.
		SetupQueryDefs()
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		'Take care of any cleanup
		moBrokerageDB = Nothing
		GC.SuppressFinalize(Me)
	End Sub

#End Region



#Region "Public Methods"

	''' <summary>
	''' Returns the counter value as it was read and stores that value plus one. If LastNums has no
	''' row, the counter is not advanced and the number part is 0. Month and day are not
	''' zero-padded. For example, a stored 41 with month 3 and day 14 gives "41-314" followed by the
	''' four-digit year, a dash and sRoute.
	''' </summary>
	Public Function CreateOrderNumber(ByVal sRoute As String, ByVal dDate As Date) As String
		'create and return a unique order number for a new confirmation
		'inputs:		sRoute - 4-character route source
		'				dDate - date that order will be opened

		Dim sSQL As String
		Dim oRS As DAO.Recordset
		Dim iLastNum As Integer

		'get the next available order number from the LastNums table
		sSQL = "Select [OrderNumber] From LastNums"
		oRS = moBrokerageDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset, , )
		' Only the first row of LastNums is read and advanced.
		If oRS.EOF = False Then
			iLastNum = oRS.Fields("OrderNumber").Value
			oRS.Edit()
			oRS.Fields("OrderNumber").Value = iLastNum + 1
			oRS.Update(DAO.UpdateTypeEnum.dbUpdateRegular)
		End If
		oRS.Close()

		CreateOrderNumber = CStr(iLastNum) & "-" & dDate.Month & dDate.Day & dDate.Year & "-" & sRoute

	End Function 'CreateOrderNumber

	Public Sub LoadOpenConfirmations(colOpenConfirmations As CallaRo.IOrderCollection)
		'updates the specified collection of orders by clearing it and then
		'adding database records of all currently open orders
		'inputs:		colOpenConfirmations - currently defined collection of orders
		Dim sSQL As String
		Dim oRS As DAO.Recordset
		Dim oOrder As CallaRo.IOrder
		Dim oBlobReader As BinaryReader

		If moBrokerageDB Is Nothing Then Exit Sub
		If colOpenConfirmations Is Nothing Then Exit Sub

		'clear any existing orders
		colOpenConfirmations.ClearOrders()

		' Only this brokerage's rows are loaded. The collection has already been cleared, so if no
		' row matches, the collection is left empty.
		sSQL = "Select [OrderData] From [" & OPEN_CONFIRMATIONS_TABLE & "] Where [Brokerage] = '" & SQLFixup(msBroker) & "'"
		oRS = moBrokerageDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)
		Do While oRS.EOF = False
			oBlobReader = CDBUtils.ReadBinaryData(oRS.Fields("OrderData"))
			oOrder = New COrder
			oOrder.FromBinary(oBlobReader)
			' Each order is stored under its order number. How a repeated number is handled
			' depends on AddOrder.
			colOpenConfirmations.AddOrder(oOrder.OrderNumber, oOrder)
			oBlobReader.Close()
			oRS.MoveNext()
		Loop
		oRS.Close()
		oRS = Nothing

	End Sub 'LoadOpenConfirmations

	Public Sub LoadHistConfirmations(colHistConfirmations As CallaRo.IOrderCollection)
		'updates the specified collection of orders by clearing it and then
		'adding the database records of all order as entered since the beginning of the day
		'inputs:		colHistConfirmations - currently defined collection of orders
		Dim sSQL As String
		Dim oRS As DAO.Recordset
		Dim oOrder As CallaRo.IOrder
		Dim oBlobReader As BinaryReader

		If moBrokerageDB Is Nothing Then Exit Sub
		If colHistConfirmations Is Nothing Then Exit Sub

		'clear any existing orders
		colHistConfirmations.ClearOrders()

		' Only this brokerage's historical rows are loaded. The collection was cleared above, so
		' it ends up holding exactly these rows.
		sSQL = "Select [OrderData] From [" & HIST_CONFIRMATIONS_TABLE & "] Where [Brokerage] = '" & SQLFixup(msBroker) & "'"
		oRS = moBrokerageDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)
		Do While oRS.EOF = False
			oBlobReader = CDBUtils.ReadBinaryData(oRS.Fields("OrderData"))
			oOrder = New COrder
			oOrder.FromBinary(oBlobReader)
			colHistConfirmations.AddOrder(oOrder.OrderNumber, oOrder)
			oBlobReader.Close()
			oRS.MoveNext()
		Loop
		oRS.Close()
		oRS = Nothing

	End Sub  'LoadHistConfirmations

	Public Sub Insert(oOrder As CallaRo.IOrder, bHistorical As Boolean)
		'create a new DB record of an existing confirmation
		'inputs:		oOrder - order object to store
		'				bHistorical - True to put as historical confirmation
		If moBrokerageDB Is Nothing Then Exit Sub
		If oOrder Is Nothing Then Exit Sub

		' Nothing is written when the database or the order is Nothing.
		If bHistorical = True Then
			InsertHistorical(oOrder)
		Else
			InsertOpen(oOrder)
		End If

	End Sub 'Insert

	Public Sub Update(oOrder As CallaRo.IOrder, bHistorical As Boolean)
		'update the specified DB record
		If bHistorical = True Then
			UpdateHistorical(oOrder)
		Else
			UpdateOpen(oOrder)
		End If
	End Sub  'Update

	Public Sub Remove(oOrder As CallaRo.IOrder, bHistorical As Boolean)
		'remove the specified order from the DB.
		'inputs:		oOrder - order object to be removed
		'				bHistorical - True to look in historical table
		If bHistorical = True Then
			RemoveHistorical(oOrder)
		Else
			RemoveOpen(oOrder)
		End If

	End Sub 'Remove

	Public Sub RemoveAllByAccount(sAccountName As String)
		'removes all records for the specified account
		'inputs:		sAccountName - name of the account to remove
		Dim oQDef As DAO.QueryDef

		If moBrokerageDB Is Nothing Then Exit Sub

		'get the saved query to delete all records
		oQDef = moBrokerageDB.QueryDefs(OPEN_CONFIRMATIONS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT)
		' Both tables are cleared for this account, but only within this brokerage. Rows of other
		' brokerages in the same database are kept.
		oQDef.Parameters("parBrokerage").Value = msBroker
		oQDef.Parameters("parAccountName").Value = sAccountName

		'executing this query will remove the required records
		oQDef.Execute()

		oQDef = moBrokerageDB.QueryDefs(HIST_CONFIRMATIONS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT)
		oQDef.Parameters("parBrokerage").Value = msBroker
		oQDef.Parameters("parAccountName").Value = sAccountName

		'executing this query will remove the required records
		oQDef.Execute()

	End Sub	 'RemoveAllByAccount

	Public Sub RemoveAll()
		'remove all database records
		Dim oQDef As DAO.QueryDef

		If moBrokerageDB Is Nothing Then Exit Sub

		'get the saved query to delete all records
		oQDef = moBrokerageDB.QueryDefs(OPEN_CONFIRMATIONS_TABLE & QUERYDEF_DELETE_ALL)
		' The delete is scoped by brokerage, so "all" means all of this brokerage's rows in both
		' tables.
		oQDef.Parameters("parBrokerage").Value = msBroker

		'executing this query will remove all existing records
		oQDef.Execute()

		oQDef = moBrokerageDB.QueryDefs(HIST_CONFIRMATIONS_TABLE & QUERYDEF_DELETE_ALL)
		oQDef.Parameters("parBrokerage").Value = msBroker

		'executing this query will remove all existing records
		oQDef.Execute()

	End Sub	 'RemoveAll

	Public Sub RemoveAllHistoricalPriorTo(dDatePrior As Date)
		'remove all database records prior than the specified date
		'note that we don't want to inadvertantly remove open confirmations
		Dim oQDef As DAO.QueryDef

		If moBrokerageDB Is Nothing Then Exit Sub

		'get the saved query to delete all records
		oQDef = moBrokerageDB.QueryDefs(HIST_CONFIRMATIONS_TABLE & QUERYDEF_DELETE_BY_DATE)
		oQDef.Parameters("parBrokerage").Value = msBroker
		oQDef.Parameters("parDatePrior").Value = DateFormatToUS(dDatePrior)

		'executing this query will remove all existing records
		'that are dated before the date specified
		oQDef.Execute()

	End Sub	 'RemoveAllHistoricalPriorTo

#End Region


#Region "Private Methods"

	''' <summary>
	''' Runs from the constructor, so every new instance drops and rebuilds the seven stored delete
	''' queries. The names are the table name plus a suffix, such as "OpenConfirmations_DELETE_ALL".
	''' The parameter names declared here must match the ones the Remove methods fill in.
	''' </summary>
	Private Sub SetupQueryDefs()
		'define some convenience/speed commands as parametrized queries
		Dim sOpenTable As String 'table to be used for open confirmations
		Dim sHistTable As String 'table to be used for historical confirmations
		Dim sWhereClause As String
		Dim sSQLBase As String
		Dim sSQLDeleteOpenByID As String
		Dim sSQLDeleteHistByID As String
		Dim sSQLDeleteOpenAll As String
		Dim sSQLDeleteHistAll As String
		Dim sSQLDeleteOpenByAcct As String
		Dim sSQLDeleteHistByAcct As String
		Dim sSQLDeleteHistByDate As String

		'clear all existing query definitions related to confirmations
		'this is essential each time so that we do not end up with a partially defined SQL statement
		'this would result in an error when trying to declare the query as a result of a program update
		'(this happened to some brokerages)
		ClearQueryDefs()

		'get the table names
		sOpenTable = OPEN_CONFIRMATIONS_TABLE
		sHistTable = HIST_CONFIRMATIONS_TABLE

		'set the WHERE clause to be (almost) unique for a confirmation
		sWhereClause = "Where [Brokerage] = [parBrokerage] AND " &
						"[AccountName] = [parAccountName] AND       " &
						"[OrderNumber] = [parOrderNumber] AND " &
						"[Symbol] = [parSymbol] AND       " &
						"[Country] = [parCountry] AND " &
						"[Exchange] = [parExchange] AND       " &
						"[SymbolType] = [parSymbolType] AND " &
						"[Date] = [parDate];"

		'set the base SQL statement for retrieval/deletion by a unique ID
		sSQLBase = "Parameters [parBrokerage] Text, [parAccountName] Text, " &
					"           [parOrderNumber] Text, [parSymbol] Text, [parCountry] Text, " &
					"           [parExchange] Text, [parSymbolType] Int," &
					"            [parDate] Date;"

		'complete the delete by order ID statements
		sSQLDeleteOpenByID = sSQLBase & " Delete From [" & SQLFixup(sOpenTable) & "] " & sWhereClause
		' The by-ID deletes match on brokerage, account, order number, symbol, country, exchange,
		' symbol type and date. Event is not part of the match, so every row that agrees on those
		' eight fields is deleted together.
		sSQLDeleteHistByID = sSQLBase & "Delete From [" & SQLFixup(sHistTable) & "] " & sWhereClause

		'set up the base SQL statement to delete by account
		sSQLBase = "Parameters [parBrokerage] Text, [parAccountName] Text; "

		'complete the delete all SQL statements
		sSQLDeleteOpenByAcct = sSQLBase & "Delete From [" & SQLFixup(sOpenTable) & "] Where " & _
								"[Brokerage] = [parBrokerage] AND " &
								"[AccountName] = [parAccountName];"
		sSQLDeleteHistByAcct = sSQLBase & "Delete From [" & SQLFixup(sHistTable) & "] Where " & _
								"[Brokerage] = [parBrokerage] AND " &
								 "[AccountName] = [parAccountName];"

		'set up the base SQL statement to delete all
		sSQLBase = "Parameters [parBrokerage] Text; "

		'complete the delete all SQL statements
		sSQLDeleteOpenAll = sSQLBase & "Delete From [" & SQLFixup(sOpenTable) & "] Where [Brokerage] = [parBrokerage];"
		sSQLDeleteHistAll = sSQLBase & "Delete From [" & SQLFixup(sHistTable) & "] Where [Brokerage] = [parBrokerage];"


		'set up the base SQL statement to delete by date
		sSQLBase = "Parameters [parBrokerage] Text, [parDatePrior] Date; "

		'complete the delete PRIOR TO DATE SQL statements
		sSQLDeleteHistByDate = sSQLBase & "Delete From [" & SQLFixup(sHistTable) & "] Where " & _
								"[Brokerage] = [parBrokerage] AND " &
								"[Date] <= [parDatePrior];"


		'create the actual query definitions
		moBrokerageDB.CreateQueryDef(sOpenTable & QUERYDEF_DELETE_OPEN, sSQLDeleteOpenByID)
		' CreateQueryDef fails on a name that already exists. That is why ClearQueryDefs must run
		' first.
		moBrokerageDB.CreateQueryDef(sHistTable & QUERYDEF_DELETE_HIST, sSQLDeleteHistByID)
		moBrokerageDB.CreateQueryDef(sOpenTable & QUERYDEF_DELETE_ALL, sSQLDeleteOpenAll)
		moBrokerageDB.CreateQueryDef(sHistTable & QUERYDEF_DELETE_ALL, sSQLDeleteHistAll)
		moBrokerageDB.CreateQueryDef(sOpenTable & QUERYDEF_DELETE_BY_ACCOUNT, sSQLDeleteOpenByAcct)
		moBrokerageDB.CreateQueryDef(sHistTable & QUERYDEF_DELETE_BY_ACCOUNT, sSQLDeleteHistByAcct)
		' The date test is <=, so rows dated on parDatePrior itself are deleted as well. This
		' query exists only for the historical table.
		moBrokerageDB.CreateQueryDef(sHistTable & QUERYDEF_DELETE_BY_DATE, sSQLDeleteHistByDate)

	End Sub ' SetupQueryDefs

	Private Sub ClearQueryDefs()
		'clear predefined queries from DB
		Dim sOpenTable As String 'table to be used for open confirmations
		Dim sHistTable As String 'table to be used for historical confirmations

		'get the table names
		sOpenTable = OPEN_CONFIRMATIONS_TABLE
		sHistTable = HIST_CONFIRMATIONS_TABLE

		'loop through all defined queries and delete those
		'that exist in the code and are being redefined
		'note that we must restart the loop each time because the set of query defs
		'ends up being invalidated when one query is deleted
		Dim i As Integer = 0
		' Don't advance i after a delete. Deleting shifts the later query defs down one place, so
		' the same index now holds the next entry. The comparison ignores case, so a stored query
		' whose name differs only in case is removed too.
		Do While i < moBrokerageDB.QueryDefs.Count
			'check if we got a hit on deletion at the indexed location
			'if we did not, then we need to move to the next query def
			If (StrComp(moBrokerageDB.QueryDefs(i).Name, sOpenTable & QUERYDEF_DELETE_OPEN, CompareMethod.Text) = 0) Or
			   (StrComp(moBrokerageDB.QueryDefs(i).Name, sHistTable & QUERYDEF_DELETE_HIST, CompareMethod.Text) = 0) Or
			   (StrComp(moBrokerageDB.QueryDefs(i).Name, sOpenTable & QUERYDEF_DELETE_ALL, CompareMethod.Text) = 0) Or
			   (StrComp(moBrokerageDB.QueryDefs(i).Name, sHistTable & QUERYDEF_DELETE_ALL, CompareMethod.Text) = 0) Or
			   (StrComp(moBrokerageDB.QueryDefs(i).Name, sOpenTable & QUERYDEF_DELETE_BY_ACCOUNT, CompareMethod.Text) = 0) Or
			   (StrComp(moBrokerageDB.QueryDefs(i).Name, sHistTable & QUERYDEF_DELETE_BY_ACCOUNT, CompareMethod.Text) = 0) Or
			   (StrComp(moBrokerageDB.QueryDefs(i).Name, sHistTable & QUERYDEF_DELETE_BY_DATE, CompareMethod.Text) = 0) Then
				moBrokerageDB.QueryDefs.Delete(moBrokerageDB.QueryDefs(i).Name)
			Else
				i += 1
			End If
		Loop

	End Sub	 'ClearQueryDefs

	Private Sub InsertOpen(oOrder As CallaRo.IOrder)
		'create a new DB record of an existing open confirmation
		Dim sSQL As String
		Dim oBlobWriter As BinaryWriter
		Dim oBlobStream As IO.MemoryStream
		Dim oRS As DAO.Recordset
		Dim sTableName As String

		'first remove any existing record that may have been left over
		RemoveOpen(oOrder)

		'get the table name
		sTableName = OPEN_CONFIRMATIONS_TABLE

		'create a dynaset for the table
		sSQL = "Select * From [" & sTableName & "] Where " & _
					"[Brokerage] = '" & SQLFixup(msBroker) & "' AND" & _
					"       [OrderNumber] = '" & SQLFixup(oOrder.OrderNumber) & "'"
		oRS = moBrokerageDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
		' RemoveOpen only deletes a row that matches all eight key fields. A row with the same
		' brokerage and order number but different other fields is left in place, and then nothing
		' is written here.
		If oRS.EOF = True Then
			'set up the blob writer
			oBlobStream = New IO.MemoryStream
			oBlobWriter = New BinaryWriter(oBlobStream)

			'store the binary data
			oOrder.ToBinary(oBlobWriter)

			'create the new record
			oRS.AddNew()

			'fill the record with values
			oRS.Fields("Brokerage").Value = msBroker
			oRS.Fields("AccountName").Value = oOrder.AccountName
			oRS.Fields("OrderNumber").Value = oOrder.OrderNumber
			oRS.Fields("Symbol").Value = oOrder.Symbol
			oRS.Fields("Country").Value = oOrder.Country
			oRS.Fields("Exchange").Value = oOrder.Exchange
			oRS.Fields("SymbolType").Value = oOrder.SymbolType
			oRS.Fields("Periodicity").Value = oOrder.Periodicity
			oRS.Fields("Compression").Value = oOrder.Compression
			oRS.Fields("Date").Value = DateFormatToUS(oOrder.OrderDate)

			'save the COrder as binary data
			CDBUtils.AppendBinaryData(oBlobStream, oRS.Fields("OrderData"))

			'update the database
			oRS.Update(DAO.UpdateTypeEnum.dbUpdateRegular)

			'close the writer
			oBlobWriter.Close()
		End If

		'close the checking recordset
		oRS.Close()
		oRS = Nothing

	End Sub ' InsertOpen

	Private Sub InsertHistorical(oOrder As CallaRo.IOrder)
		'create a new DB record of a certain historical order event
		Dim sSQL As String
		Dim oBlobWriter As BinaryWriter
		Dim oBlobStream As IO.MemoryStream
		Dim oRS As DAO.Recordset
		Dim sTableName As String

		'first remove any existing record that may have been left over
		RemoveHistorical(oOrder)

		'get the table name
		sTableName = SQLFixup(HIST_CONFIRMATIONS_TABLE)

		'create a dynaset for the table
		sSQL = "Select * From [" & sTableName & "] Where " & _
								 "[Brokerage] = '" & SQLFixup(msBroker) & "' AND " & _
								 "      [AccountName] = '" & SQLFixup(oOrder.AccountName) & "' AND " & _
								 "      [OrderNumber] = '" & SQLFixup(oOrder.OrderNumber) & "' AND " & _
								 "      [Symbol] = '" & SQLFixup(oOrder.Symbol) & "' AND " & _
								 "      [Country] = '" & SQLFixup(oOrder.Country) & "' AND " & _
								 "      [Exchange] = '" & SQLFixup(oOrder.Exchange) & "' AND " & _
								 "      [SymbolType] = " & oOrder.SymbolType & " AND " & _
								 "      [Date] = #" & DateFormatToUS(oOrder.OrderDate) & "#"
		' The recordset only provides a dynaset to add to. A new row is always appended, whatever
		' the filter returns.
		oRS = moBrokerageDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

		'set up the blob writer
		oBlobStream = New IO.MemoryStream
		oBlobWriter = New BinaryWriter(oBlobStream)

		'store the binary data
		oOrder.ToBinary(oBlobWriter)

		'create the new record
		oRS.AddNew()

		'fill the record with values
		oRS.Fields("Brokerage").Value = msBroker
		oRS.Fields("AccountName").Value = oOrder.AccountName
		oRS.Fields("OrderNumber").Value = oOrder.OrderNumber
		oRS.Fields("Symbol").Value = oOrder.Symbol
		oRS.Fields("Country").Value = oOrder.Country
		oRS.Fields("Exchange").Value = oOrder.Exchange
		oRS.Fields("SymbolType").Value = oOrder.SymbolType
		oRS.Fields("Periodicity").Value = oOrder.Periodicity
		oRS.Fields("Compression").Value = oOrder.Compression
		oRS.Fields("Date").Value = DateFormatToUS(oOrder.OrderDate)

		'save the COrder as binary data
		CDBUtils.AppendBinaryData(oBlobStream, oRS.Fields("OrderData"))

		'update the database
		oRS.Update(DAO.UpdateTypeEnum.dbUpdateRegular)

		'close the writer
		oBlobWriter.Close()

		'close the recordset
		oRS.Close()
		oRS = Nothing

	End Sub ' InsertHistorical

	Private Sub UpdateOpen(oOrder As CallaRo.IOrder)
		Dim sSQL As String
		Dim oBlobWriter As BinaryWriter
		Dim oBlobStream As IO.MemoryStream
		Dim oRS As DAO.Recordset
		Dim sTableName As String

		'get the table name
		sTableName = OPEN_CONFIRMATIONS_TABLE

		'create a dynaset for the table
		sSQL = "Select * From [" & sTableName & "] Where " & _
		"[Brokerage] = '" & SQLFixup(msBroker) & "' AND " & _
		"      [OrderNumber] = '" & SQLFixup(oOrder.OrderNumber) & "'"

		oRS = moBrokerageDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
		' The row is found by brokerage and order number only. Every other column is rewritten
		' from oOrder, including the ones used as keys elsewhere. If no row matches, nothing
		' changes.
		If oRS.EOF = False Then
			'set up the blob writer
			oBlobStream = New IO.MemoryStream
			oBlobWriter = New BinaryWriter(oBlobStream)

			'store the binary data
			oOrder.ToBinary(oBlobWriter)

			'edit the existing record
			oRS.Edit()

			'fill the record with values
			oRS.Fields("AccountName").Value = oOrder.AccountName
			oRS.Fields("OrderNumber").Value = oOrder.OrderNumber
			oRS.Fields("Symbol").Value = oOrder.Symbol
			oRS.Fields("Country").Value = oOrder.Country
			oRS.Fields("Exchange").Value = oOrder.Exchange
			oRS.Fields("SymbolType").Value = oOrder.SymbolType
			oRS.Fields("Periodicity").Value = oOrder.Periodicity
			oRS.Fields("Compression").Value = oOrder.Compression
			oRS.Fields("Date").Value = DateFormatToUS(oOrder.OrderDate)

			'save the COrder as binary data
			CDBUtils.AppendBinaryData(oBlobStream, oRS.Fields("OrderData"))

			'update the database
			oRS.Update(DAO.UpdateTypeEnum.dbUpdateRegular)

			'close the writer
			oBlobWriter.Close()
		End If
		oRS.Close()
		oRS = Nothing

	End Sub  ' UpdateOpen

	Private Sub UpdateHistorical(oOrder As CallaRo.IOrder)
		Dim sSQL As String
		Dim oBlobWriter As BinaryWriter
		Dim oBlobStream As IO.MemoryStream
		Dim oRS As DAO.Recordset
		Dim sTableName As String

		'get the table name
		sTableName = HIST_CONFIRMATIONS_TABLE

		'create a dynaset for the table
		sSQL = "Select [OrderData] From [" & sTableName & "] Where " &
						"[Brokerage] = '" & SQLFixup(msBroker) & "' AND " &
						"      [AccountName] = '" & SQLFixup(oOrder.AccountName) & "' AND " &
						"      [OrderNumber] = '" & SQLFixup(oOrder.OrderNumber) & "' AND " &
						"      [Symbol] = '" & SQLFixup(oOrder.Symbol) & "' AND " &
						"      [Country] = '" & SQLFixup(oOrder.Country) & "' AND " &
						"      [Exchange] = '" & SQLFixup(oOrder.Exchange) & "' AND " &
						"      [SymbolType] = " & oOrder.SymbolType & " AND " &
						 "      [Date] = #" & DateFormatToUS(oOrder.OrderDate) & "#"

		oRS = moBrokerageDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
		' Only the blob is rewritten; the key columns stay as they were. The table has no Event
		' column; the event is kept in the blob, as InsertHistorical and RemoveHistorical take it.
		If oRS.EOF = False Then
			'set up the blob writer
			oBlobStream = New IO.MemoryStream
			oBlobWriter = New BinaryWriter(oBlobStream)

			'store the binary data
			oOrder.ToBinary(oBlobWriter)

			'edit the existing record
			oRS.Edit()

			'save the COrder as binary data
			CDBUtils.AppendBinaryData(oBlobStream, oRS.Fields("OrderData"))

			'update the database
			oRS.Update(DAO.UpdateTypeEnum.dbUpdateRegular)

			'close the writer
			oBlobWriter.Close()
		End If
		oRS.Close()
		oRS = Nothing

	End Sub  ' UpdateHistorical

	Private Sub RemoveHistorical(oOrder As CallaRo.IOrder)
		'delete the specified order from the database
		Dim oQDef As DAO.QueryDef
		Dim sTableName As String

		If moBrokerageDB Is Nothing Then Exit Sub

		'get the table name
		sTableName = SQLFixup(HIST_CONFIRMATIONS_TABLE)

		'get the correct query from the database
		oQDef = moBrokerageDB.QueryDefs(sTableName & QUERYDEF_DELETE_HIST)

		'fill the parameters for this query
		oQDef.Parameters("parBrokerage").Value = msBroker
		oQDef.Parameters("parAccountName").Value = oOrder.AccountName
		oQDef.Parameters("parOrderNumber").Value = oOrder.OrderNumber
		oQDef.Parameters("parSymbol").Value = oOrder.Symbol
		oQDef.Parameters("parCountry").Value = oOrder.Country
		oQDef.Parameters("parExchange").Value = oOrder.Exchange
		oQDef.Parameters("parSymbolType").Value = oOrder.SymbolType
		oQDef.Parameters("parDate").Value = DateFormatToUS(oOrder.OrderDate)

		'executing this query will remove the desired section from the database
		oQDef.Execute()

	End Sub	 'RemoveHistorical

	Private Sub RemoveOpen(oOrder As CallaRo.IOrder)
		'delete the specified order from the database
		Dim oQDef As DAO.QueryDef
		Dim sTableName As String

		If moBrokerageDB Is Nothing Then Exit Sub

		'get the table name
		sTableName = OPEN_CONFIRMATIONS_TABLE
		'get the correct query from the database
		oQDef = moBrokerageDB.QueryDefs(sTableName & QUERYDEF_DELETE_OPEN)

		'fill the parameters for this query
		oQDef.Parameters("parBrokerage").Value = msBroker
		oQDef.Parameters("parAccountName").Value = oOrder.AccountName
		oQDef.Parameters("parOrderNumber").Value = oOrder.OrderNumber
		oQDef.Parameters("parSymbol").Value = oOrder.Symbol
		oQDef.Parameters("parCountry").Value = oOrder.Country
		oQDef.Parameters("parExchange").Value = oOrder.Exchange
		oQDef.Parameters("parSymbolType").Value = oOrder.SymbolType
		oQDef.Parameters("parDate").Value = DateFormatToUS(oOrder.OrderDate)

		'executing this query will remove the desired section from the database
		oQDef.Execute()

	End Sub	  ' RemoveOpen

#End Region


End Class  ' CConfirmationData
