' Stores and retrieves fulcrum records in the Fulcrums table of a Jet database over one
' OleDbConnection, opened in the constructor and held until Dispose. The load methods run SELECTs
' and hand each reader row to ReadFulcrumData, which builds a CFulcrum with fallback values for
' null columns. UpdateFulcrum and the remove methods send SQL text that embeds numbers and dates
' inline and binds strings as positional parameters. AddFulcrum inserts through a data adapter and
' command builder, and a RowUpdated handler fetches the new identity so the caller's object
' receives its FulcrumID. Every query runs on the shared connection, so calls belong between
' construction and Dispose.
Imports System.Data.OleDb
Imports CallaRo
Imports PelviLix
Imports PelviLix.modDBUtils
Friend Class CFulcrumData : Implements IDisposable
	''' <summary>
	''' The one connection every method uses; it is set to Nothing in Dispose, after which
	''' UpdateFulcrum and AddFulcrum return False.
	''' </summary>
	Private moConn As OleDbConnection
	Public Sub New(ByVal sDBPath As String)
        ' Jet OLE DB provider settings with Mode=Share Deny None, so other processes may open the
        ' same file; sDBPath is appended last as the Data Source.
        Dim Connect As String = "Provider=" & "Microsoft.Jet.OLEDB.4.0" & ";Jet OLEDB:Engine Type=5" & ";Jet OLEDB:Compact Without Replica Repair=False" & ";Jet OLEDB:Create System Database=False" & ";Jet OLEDB:Database Locking Mode=1" & ";Jet OLEDB:Don't Copy Locale on Compact=False" & ";Jet OLEDB:Encrypt Database=False" & ";Jet OLEDB:Global Bulk Transactions=1" & ";Jet OLEDB:Global Partial Bulk Ops=2" & ";Jet OLEDB:Registry Path=" & ";Jet OLEDB:SFP=False" & ";Jet OLEDB:System database=" & ";Extended Properties=" & ";Mode=Share Deny None" & ";Persist Security Info=False" & ";Data Source=" & sDBPath
		moConn = New OleDbConnection(Connect)
		' Opened at once, so a bad path throws from the constructor rather than from a later
		' query.
		moConn.Open()
	End Sub
	
	Public Sub Dispose() Implements IDisposable.Dispose
		If moConn IsNot Nothing Then
			moConn.Close()
			moConn.Dispose()
		End If
		' Clearing the field makes a second Dispose skip the close, and lets the moConn guards in
		' UpdateFulcrum and AddFulcrum return False.
		moConn = Nothing
		Call GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' The ByRef list is created when Nothing and cleared otherwise, so it ends up holding only
	''' this broker's rows. Returns True only when at least one row matched; an empty result leaves
	''' an empty list and the default False.
	''' </summary>
	Public Function LoadFulcrums(ByVal sBroker As String, ByRef colFulcrums As System.Collections.ArrayList) As Boolean
		Dim oFulcrum As IFulcrum
		Dim oComm As OleDbCommand
		Dim oRead As OleDbDataReader
		Dim sSelect As String
		If colFulcrums Is Nothing Then
			colFulcrums = New System.Collections.ArrayList
		Else
			colFulcrums.Clear()
		End If
		
		sSelect = "SELECT * FROM Fulcrums Where [Broker] = ?"
		oComm = New OleDbCommand(sSelect, moConn)
		' OLE DB binds ? placeholders by position, not by the "@Broker" name; a Nothing broker is
		' sent as an empty string so the parameter always has a value.
		oComm.Parameters.AddWithValue("@Broker", If(sBroker, ""))
		oRead = oComm.ExecuteReader(CommandBehavior.Default)
		
		If oRead.HasRows = False Then
			oRead.Close()
		Else
			While oRead.Read()
				oFulcrum = ReadFulcrumData(oRead)
				colFulcrums.Add(oFulcrum)
			End While
			oRead.Close()
			oComm.Dispose()
			LoadFulcrums = True
		End If
	End Function
	
	''' <summary>
	''' Returns Nothing when no row matches; when rows exist only the first is read and mapped.
	''' </summary>
	Public Function LoadFulcrum(ByVal nFulcrumID As Integer) As IFulcrum
		Dim oFulcrum As IFulcrum
		Dim sSelect As String
		Dim oComm As OleDbCommand
		Dim oRead As OleDbDataReader
		' The Integer is concatenated directly, e.g. 42 gives "... WHERE [FulcrumID] = 42".
		sSelect = "SELECT * FROM Fulcrums WHERE [FulcrumID] = " & CStr(nFulcrumID)
		oComm = New OleDbCommand(sSelect, moConn)
		oRead = oComm.ExecuteReader(CommandBehavior.Default)
		
		If oRead.HasRows = False Then
			oRead.Close()
			LoadFulcrum = Nothing
		Else
			oRead.Read()
			oFulcrum = ReadFulcrumData(oRead)
			oRead.Close()
			oComm.Dispose()
			LoadFulcrum = oFulcrum
		End If
	End Function
	
	Public Function UpdateFulcrum(ByVal oFulcrum As IFulcrum) As Boolean
		Dim sUpdate As String
		Dim oComm As OleDbCommand
		If moConn Is Nothing Then Return False
		' Numbers go through NumericToUS and dates through DateFormatToUS before being embedded,
		' dates between # delimiters as Jet SQL date literals use; the six string columns are ?
		' placeholders in the order Broker, Symbol, Country, Exchange, AccountName, TradePlan.
		' Returns True whether or not a row had this FulcrumID, since the affected count is not
		' checked.
		sUpdate = "Update [Fulcrums] Set " & "[State] = " & CStr(oFulcrum.State) & ",   " & "[ArmedCondition] = " & CStr(oFulcrum.ArmedCondition) & ",   " & "[ATRPeriods] = " & CStr(oFulcrum.ATRPeriods) & ",   " & "[Broker] = ?" & ",   " & "[Symbol] = ?" & ",   " & "[Country] = ?" & ",   " & "[Exchange] = ?" & ",   " & "[SymbolType] = " & CStr(oFulcrum.SymbolType) & ",   " & "[Periodicity] = " & CStr(oFulcrum.Periodicity) & ",   " & "[Compression] = " & CStr(oFulcrum.Compression) & ",   " & "[AccountName] = ?" & ",   " & "[AlwaysActive] = " & CStr(oFulcrum.AlwaysActive) & ",   " & "[Date1] = #" & DateFormatToUS(oFulcrum.Date1) & "#,   " & "[Date2] = #" & DateFormatToUS(oFulcrum.Date2) & "#,   " & "[DateActivated] = #" & DateFormatToUS(oFulcrum.DateActivated) & "#,   " & "[DateExpired] = #" & DateFormatToUS(oFulcrum.DateExpired) & "#,   " & "[FulcrumCushion] = " & NumericToUS(oFulcrum.FulcrumCushion) & ",   " & "[FulcrumCushionUnit] = " & CStr(oFulcrum.FulcrumCushionUnit) & ",   " & "[FulcrumCushionActive] = " & CStr(oFulcrum.FulcrumCushionActive) & ",   " & "[FulcrumUpperCushionLevel] = " & NumericToUS(oFulcrum.FulcrumUpperCushionLevel) & ",    " & "[FulcrumLowerCushionLevel] = " & NumericToUS(oFulcrum.FulcrumLowerCushionLevel) & ",    " & "[FulcrumLevel] = " & NumericToUS(oFulcrum.FulcrumLevel) & ",   " & "[PeriodsActive] = " & CStr(oFulcrum.PeriodsActive) & ",   " & "[PeriodsRemaining] = " & CStr(oFulcrum.PeriodsRemaining) & ",   " & "[Price1] = " & NumericToUS(oFulcrum.Price1) & ",   " & "[Price2] = " & NumericToUS(oFulcrum.Price2) & ",   " & "[InitialQuantity] = " & NumericToUS(oFulcrum.InitialQuantity) & ",   " & "[TradeCondition] = " & CStr(oFulcrum.TradeCondition) & ",   " & "[TradePlan] = ?" & ",   " & "[ArmedRule] = " & CStr(oFulcrum.ArmedRule) & ",   " & "[TradeRule] = " & CStr(oFulcrum.TradeRule) & ",   " & "[TradingCushion] = " & NumericToUS(oFulcrum.TradingCushion) & ",   " & "[TradingCushionUnit] = " & CStr(oFulcrum.TradingCushionUnit) & ",    " & "[TradingCushionActive] = " & CStr(oFulcrum.TradingCushionActive) & ",    " & "[TradingUpperCushionLevel] = " & NumericToUS(oFulcrum.TradingUpperCushionLevel) & ",    " & "[TradingLowerCushionLevel] = " & NumericToUS(oFulcrum.TradingLowerCushionLevel) & ",    " & "[ReActivateCount] = " & CStr(oFulcrum.ReActivateCount) & ",    " & "[ArmWithinZone] = " & CStr(oFulcrum.ArmWithinZone) & " " & "Where [FulcrumID] = " & CStr(oFulcrum.FulcrumID)
		oComm = New OleDbCommand(sUpdate, moConn)
		' These parameters must be added in the same order as the ? marks in the SQL, because
		' binding is by position; Nothing strings become empty strings.
		oComm.Parameters.AddWithValue("@Broker", If(oFulcrum.Broker, ""))
		oComm.Parameters.AddWithValue("@Symbol", If(oFulcrum.Symbol, ""))
		oComm.Parameters.AddWithValue("@Country", If(oFulcrum.Country, ""))
		oComm.Parameters.AddWithValue("@Exchange", If(oFulcrum.Exchange, ""))
		oComm.Parameters.AddWithValue("@AccountName", If(oFulcrum.AccountName, ""))
		oComm.Parameters.AddWithValue("@TradePlan", If(oFulcrum.TradePlan, ""))
		oComm.ExecuteNonQuery()
		oComm.Dispose()
		Return True
	End Function
	
	Public Function RemoveFulcrum(ByVal nFulcrumID As Integer) As Boolean
		Dim sDelete As String
		Dim oComm As OleDbCommand
		' Returns True even when no row had this ID, since the ExecuteNonQuery count is ignored.
		sDelete = "Delete From [Fulcrums] Where [FulcrumID] = " & CStr(nFulcrumID)
		oComm = New OleDbCommand(sDelete, moConn)
		oComm.ExecuteNonQuery()
		oComm.Dispose()
		Return True
	End Function
	
	Public Function RemoveFulcrums(ByVal sBroker As String) As Boolean
		Dim sDelete As String
		Dim oComm As OleDbCommand
		sDelete = "Delete From [Fulcrums] Where [Broker] = ?"
		oComm = New OleDbCommand(sDelete, moConn)
		' Deletes every row for the broker; a Nothing broker is matched as an empty string.
		oComm.Parameters.AddWithValue("@Broker", If(sBroker, ""))
		oComm.ExecuteNonQuery()
		oComm.Dispose()
		Return True
	End Function
	''' <summary>
	''' Builds an empty schema-shaped table, adds one row copied from oFulcrum, lets the command
	''' builder generate the INSERT, then writes the database-assigned FulcrumID back into oFulcrum.
	''' </summary>
	Public Function AddFulcrum(ByVal oFulcrum As IFulcrum) As Boolean 
		Dim tbl As DataTable
		Dim dac As OleDbDataAdapter
		Dim ocb As OleDbCommandBuilder
		Dim drnew As DataRow
		Dim nrows As Integer
        Dim RowIDUpdate As OleDb.OleDbRowUpdatedEventHandler = AddressOf HandleFulcrumIDUpdated
		tbl = New DataTable
		If moConn Is Nothing Then Return False
		
		' This query only supplies the table's columns for FillSchema and the command builder;
		' reading Rows(0) later assumes it returns no rows, so the new row is the only one.
		dac = New OleDbDataAdapter("Select * From [Fulcrums] Where [FulcrumID] = -1", moConn)
		ocb = New OleDbCommandBuilder(dac)
		' Makes the generated INSERT wrap names in brackets, the same quoting used by the other
		' SQL in this class.
		ocb.QuotePrefix = "["
		ocb.QuoteSuffix = "]"
		
		' Attached before Update so the handler runs right after the row is inserted, while the
		' adapter still holds that row.
		AddHandler dac.RowUpdated, RowIDUpdate
		
		dac.FillSchema(tbl, SchemaType.Source)
		dac.Fill(tbl)
		' The new row gets a provisional local FulcrumID counting downward until the handler
		' overwrites it with the database's identity.
		tbl.Columns("FulcrumID").AutoIncrement = True
		tbl.Columns("FulcrumID").AutoIncrementStep = -1
		
		drnew = tbl.NewRow
		drnew("State") = oFulcrum.State
		drnew("ArmedCondition") = oFulcrum.ArmedCondition
		drnew("ATRPeriods") = oFulcrum.ATRPeriods
		drnew("Broker") = oFulcrum.Broker
		drnew("Symbol") = oFulcrum.Symbol
		drnew("Country") = oFulcrum.Country
		drnew("Exchange") = oFulcrum.Exchange
		drnew("SymbolType") = oFulcrum.SymbolType
		drnew("Periodicity") = oFulcrum.Periodicity
		drnew("Compression") = oFulcrum.Compression
		drnew("AccountName") = oFulcrum.AccountName
		drnew("AlwaysActive") = oFulcrum.AlwaysActive
		drnew("Date1") = oFulcrum.Date1
		drnew("Date2") = oFulcrum.Date2
		drnew("DateActivated") = oFulcrum.DateActivated
		drnew("DateExpired") = oFulcrum.DateExpired
		' Floating values pass through the same NumericToUS helper UpdateFulcrum uses before being
		' stored in the row.
		drnew("FulcrumCushion") = NumericToUS(oFulcrum.FulcrumCushion)
		drnew("FulcrumCushionUnit") = oFulcrum.FulcrumCushionUnit
		drnew("FulcrumCushionActive") = oFulcrum.FulcrumCushionActive
		drnew("FulcrumUpperCushionLevel") = NumericToUS(oFulcrum.FulcrumUpperCushionLevel)
		drnew("FulcrumLowerCushionLevel") = NumericToUS(oFulcrum.FulcrumLowerCushionLevel)
		drnew("FulcrumLevel") = NumericToUS(oFulcrum.FulcrumLevel)
		drnew("PeriodsActive") = oFulcrum.PeriodsActive
		drnew("PeriodsRemaining") = oFulcrum.PeriodsRemaining
		drnew("Price1") = NumericToUS(oFulcrum.Price1)
		drnew("Price2") = NumericToUS(oFulcrum.Price2)
		drnew("InitialQuantity") = NumericToUS(oFulcrum.InitialQuantity)
		drnew("TradeCondition") = oFulcrum.TradeCondition
		drnew("TradePlan") = oFulcrum.TradePlan
		drnew("ArmedRule") = oFulcrum.ArmedRule
		drnew("TradeRule") = oFulcrum.TradeRule
		drnew("TradingCushion") = NumericToUS(oFulcrum.TradingCushion)
		drnew("TradingCushionUnit") = oFulcrum.TradingCushionUnit
		drnew("TradingCushionActive") = oFulcrum.TradingCushionActive
		drnew("TradingUpperCushionLevel") = NumericToUS(oFulcrum.TradingUpperCushionLevel)
		drnew("TradingLowerCushionLevel") = NumericToUS(oFulcrum.TradingLowerCushionLevel)
		drnew("ReActivateCount") = oFulcrum.ReActivateCount
		drnew("ArmWithinZone") = oFulcrum.ArmWithinZone
		
		
		tbl.Rows.Add(drnew)
		dac.InsertCommand = ocb.GetInsertCommand
		' Sends the single Added row through the generated INSERT; nrows is 1 when it was written.
		nrows = dac.Update(tbl) ' write the new record to the DB
		RemoveHandler dac.RowUpdated, RowIDUpdate
		
		' Copies the identity into the caller's object, so it can later be passed to UpdateFulcrum
		' or RemoveFulcrum by ID.
		oFulcrum.FulcrumID = CInt(tbl.Rows(0)("FulcrumID")) ' set the fulcrumID
		
		dac.Dispose() ' clean up
		tbl.Dispose()
		
		Return nrows > 0
		
	End Function
	Private Sub HandleFulcrumIDUpdated(ByVal sender As Object, ByVal e As System.Data.OleDb.OleDbRowUpdatedEventArgs)
		Dim ocomm As OleDbCommand
		If e.StatementType = StatementType.Insert Then
			' add @@IDENTITY after inserting the fulcrum.
			ocomm = New OleDbCommand("SELECT @@IDENTITY", moConn)
			e.Row("FulcrumID") = ocomm.ExecuteScalar
			ocomm.Dispose()
		End If
	End Sub

	''' <summary>
	''' Maps the reader's current row, so the caller must already have called Read. Each column
	''' except Compression goes through ScreenForNull with a fallback: 0 for the ID, counts and
	''' singles, inactive state, COrderUtils.DefaultATRPeriods, empty strings, unknown symbol type
	''' and periodicity, False flags, and #1/1/1970# dates.
	''' </summary>
	Private Function ReadFulcrumData(ByVal drFulcrum As OleDbDataReader) As IFulcrum
		Dim oFulcrum As IFulcrum
		oFulcrum = New CFulcrum
		oFulcrum.FulcrumID = ScreenForNull(drFulcrum("FulcrumID"), 0)
		oFulcrum.State = ScreenForNull(drFulcrum("State"), IFulcrum.enuFulcrumState.enuInactive)
        ' ArmedCondition is converted to its enum type explicitly; the other assignments rely on
        ' implicit conversion.
        oFulcrum.ArmedCondition = CType(ScreenForNull(drFulcrum("ArmedCondition"), 0), IFulcrum.enuFulcrumTradeCondition)
		oFulcrum.ATRPeriods = ScreenForNull(drFulcrum("ATRPeriods"), COrderUtils.DefaultATRPeriods)
        oFulcrum.Broker = ScreenForNull(drFulcrum("Broker"), "")
		oFulcrum.Symbol = ScreenForNull(drFulcrum("Symbol"), "")
        oFulcrum.Country = ScreenForNull(drFulcrum("Country"), "")
        oFulcrum.Exchange = ScreenForNull(drFulcrum("Exchange"), "")
        oFulcrum.SymbolType = ScreenForNull(drFulcrum("SymbolType"), enuSymbolType.enuUnknown)
        oFulcrum.Periodicity = ScreenForNull(drFulcrum("Periodicity"), enuPeriodicity.enuUnknown)
		' Compression is assigned straight from the reader, with no fallback value.
		oFulcrum.Compression = (drFulcrum("Compression"))
        oFulcrum.AccountName = ScreenForNull(drFulcrum("AccountName"), "")
        oFulcrum.AlwaysActive = ScreenForNull(drFulcrum("AlwaysActive"), False)
		oFulcrum.Date1 = ScreenForNull(drFulcrum("Date1"), #1/1/1970#)
		oFulcrum.Date2 = ScreenForNull(drFulcrum("Date2"), #1/1/1970#)
		oFulcrum.DateActivated = ScreenForNull(drFulcrum("DateActivated"), #1/1/1970#)
		oFulcrum.DateExpired = ScreenForNull(drFulcrum("DateExpired"), #1/1/1970#)
        oFulcrum.FulcrumCushion = ScreenForNull(drFulcrum("FulcrumCushion"), 0.0F)
        oFulcrum.FulcrumCushionUnit = ScreenForNull(drFulcrum("FulcrumCushionUnit"), 0)
        oFulcrum.FulcrumCushionActive = ScreenForNull(drFulcrum("FulcrumCushionActive"), False)
        oFulcrum.FulcrumUpperCushionLevel = ScreenForNull(drFulcrum("FulcrumUpperCushionLevel"), 0.0F)
        oFulcrum.FulcrumLowerCushionLevel = ScreenForNull(drFulcrum("FulcrumLowerCushionLevel"), 0.0F)
        oFulcrum.FulcrumLevel = ScreenForNull(drFulcrum("FulcrumLevel"), 0.0F)
        oFulcrum.PeriodsActive = ScreenForNull(drFulcrum("PeriodsActive"), 0)
        oFulcrum.PeriodsRemaining = ScreenForNull(drFulcrum("PeriodsRemaining"), 0)
        oFulcrum.Price1 = ScreenForNull(drFulcrum("Price1"), 0.0F)
        oFulcrum.Price2 = ScreenForNull(drFulcrum("Price2"), 0.0F)
        oFulcrum.InitialQuantity = ScreenForNull(drFulcrum("InitialQuantity"), 0.0F)
		oFulcrum.TradeCondition = ScreenForNull(drFulcrum("TradeCondition"), 0)
        oFulcrum.TradePlan = ScreenForNull(drFulcrum("TradePlan"), "")
		oFulcrum.ArmedRule = ScreenForNull(drFulcrum("ArmedRule"), 0)
        oFulcrum.TradeRule = ScreenForNull(drFulcrum("TradeRule"), 0)
        oFulcrum.TradingCushion = ScreenForNull(drFulcrum("TradingCushion"), 0.0F)
        oFulcrum.TradingCushionUnit = ScreenForNull(drFulcrum("TradingCushionUnit"), 0)
        oFulcrum.TradingCushionActive = ScreenForNull(drFulcrum("TradingCushionActive"), False)
        oFulcrum.TradingUpperCushionLevel = ScreenForNull(drFulcrum("TradingUpperCushionLevel"), 0.0F) ' typed 0 because fulcrumLevel is single
        oFulcrum.TradingLowerCushionLevel = ScreenForNull(drFulcrum("TradingLowerCushionLevel"), 0.0F)
        oFulcrum.ReActivateCount = ScreenForNull(drFulcrum("ReActivateCount"), 0)
		oFulcrum.ArmWithinZone = ScreenForNull(drFulcrum("ArmWithinZone"), False)
		ReadFulcrumData = oFulcrum
	End Function
End Class
