' Wraps one OleDbConnection and provides several services on top of it: running SQL, filling
' DataSets, DataTables and readers, saving DataTable changes, querying schema information, and
' applying a line-based schema upgrade script to either a Jet or a SQL Server database. The
' constructors all go through Init. Init either adopts a connection the caller supplies, which
' Close and Dispose then leave alone, or builds a new connection from a connection string. Open
' must run before the members that execute commands on moConnection. Each method that runs SQL
' text first passes it through ConvertSQLToANSI92, and most methods log OleDbException details
' through DumpException, with passwords masked by HidePassword, before rethrowing.
' UpdateDatabaseDef reads the script line by line and hands the field-type letter codes to the
' BuildXxx helpers, which turn them into Jet or SQL Server column DDL.
Imports System.Data.OleDb
Imports CallaRo.modLocalize
Imports CallaRo.modOTError
Imports PelviLix.modDBUtils

Public Class CADOConnection
	Implements IDisposable

	''' <summary>
	''' SQL Server connection template filled by FormatDSNSQL. The placeholders are, in order:
	''' server, catalog, user, password, and the application name that AppName returns.
	''' </summary>
	Const msDSN_SQL As String = "Provider=SQLOLEDB;Network Library=DBNETLIB;Data Source={0};Initial Catalog={1};User ID={2};Password={3};Persist Security Info=True;Connect Timeout=15;Application Name={4};"
	''' <summary>
	''' Jet connection template whose only placeholder, {0}, is the database file path that
	''' FormatDSNJET supplies. Share Deny None lets other connections open the same file at the same
	''' time.
	''' </summary>
	Const msDSN_JET As String = "Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & "Jet OLEDB:Compact Without Replica Repair=False;" & "Jet OLEDB:Create System Database=False;" & "Jet OLEDB:Database Locking Mode=1;" & "Jet OLEDB:Don't Copy Locale on Compact=False;" & "Jet OLEDB:Encrypt Database=False;" & "Jet OLEDB:Global Bulk Transactions=1;" & "Jet OLEDB:Global Partial Bulk Ops=2;" & "Jet OLEDB:Registry Path=;" & "Jet OLEDB:SFP=False;" & "Jet OLEDB:System database=;" & "Extended Properties=;" & "Mode=Share Deny None;" & "Persist Security Info=False;" & "Data Source={0}"
	''' <summary>
	''' Stays Nothing when the constructor gets neither a connection nor a connection string, for
	''' example New(CType(Nothing, OleDbConnection)). Any member that touches it then throws a
	''' NullReferenceException.
	''' </summary>
	Private moConnection As OleDbConnection
	''' <summary>
	''' True when the connection belongs to the caller. Close and Dispose skip it so that the caller
	''' keeps control of its lifetime.
	''' </summary>
	Private mbExternalConnection As Boolean

	Public ReadOnly Property Connection() As OleDbConnection
		Get
			Return moConnection
		End Get
	End Property

	''' <summary>
	''' Delegates to the wrapped connection, so it reports whatever that connection currently
	''' reports.
	''' </summary>
	Public ReadOnly Property Database() As String
		Get
			Return moConnection.Database
		End Get
	End Property


	''' <summary>
	''' Returns the same value as Database.
	''' </summary>
	<Obsolete("Remove this function after DAO is not used anymore.")>
	Public ReadOnly Property Name() As String
		Get
			Return moConnection.Database
		End Get
	End Property

	Public ReadOnly Property State() As ConnectionState
		Get
			Return moConnection.State
		End Get
	End Property

	''' <summary>
	''' Passes "" rather than Nothing, so Init still creates an OleDbConnection without a usable
	''' target; Open(String) can supply the connection string later.
	''' </summary>
	Public Sub New()
		Init("", Nothing, Nothing)
	End Sub

	Public Sub New(ByVal sConnectionString As String)
		Init(sConnectionString, Nothing, Nothing)
	End Sub

	''' <summary>
	''' The password is appended to the connection string as the Jet database password key; see
	''' Init.
	''' </summary>
	Public Sub New(ByVal sConnectionString As String, ByVal sPassWord As String)
		Init(sConnectionString, sPassWord, Nothing)
	End Sub

	''' <summary>
	''' Adopts the given connection as external, so this wrapper never closes or disposes it.
	''' </summary>
	Public Sub New(ByVal oConnection As OleDbConnection)
		Init(Nothing, Nothing, oConnection)
	End Sub

	''' <summary>
	''' When both a string and a connection are given, the connection wins, and the string is used
	''' only for error logging.
	''' </summary>
	Public Sub New(ByVal sConnectionString As String, ByVal sPassWord As String, ByVal oConnection As OleDbConnection)
		Init(sConnectionString, sPassWord, oConnection)
	End Sub

	Private Sub Init(ByVal sConnectionString As String, ByVal sPassWord As String, ByVal oConnection As OleDbConnection)
		Try
			' Appends the password for any provider. For example, "Data Source=a.mdb" with the
			' password "x" becomes "Data Source=a.mdb;Jet OLEDB:Database Password=x;".
			If sPassWord Is Nothing = False Then
				sConnectionString = sConnectionString & ";Jet OLEDB:Database Password=" & sPassWord & ";"
			End If

			' An external connection takes precedence over the string and is never replaced by
			' one.
			If Not oConnection Is Nothing Then
				moConnection = oConnection
				mbExternalConnection = True
			ElseIf Not sConnectionString Is Nothing Then
				moConnection = New OleDbConnection(sConnectionString)
			End If

		Catch exOleDB As OleDbException
			' Logs the connection string with passwords masked before rethrowing the original
			' exception.
			DumpException(exOleDB, HidePassword(sConnectionString))
			Throw exOleDB
		End Try
	End Sub

	Public Sub Open()
		Try
			' The trace is written before the connection opens, so the log records the target even
			' when the open fails.
			TraceInfo("CADOConnection.Open(). ConnectionString=" & HidePassword(moConnection.ConnectionString))
			moConnection.Open()
		Catch exOleDB As OleDbException
			DumpException(exOleDB)
			Throw exOleDB
		End Try
	End Sub

	Public Sub Open(ByVal sConnectionString As String)
		Try
			' OleDbConnection only accepts a new ConnectionString while it is closed; on an
			' external connection this also changes the caller's object.
			moConnection.ConnectionString = sConnectionString
			TraceInfo("CADOConnection.Open(). ConnectionString=" & HidePassword(moConnection.ConnectionString))
			moConnection.Open()
		Catch exOleDB As OleDbException
			DumpException(exOleDB, HidePassword(sConnectionString))
			Throw exOleDB
		End Try
	End Sub

	Public Sub Close()
		Try
			' External connections stay open here; their owner decides when to close them.
			If Not mbExternalConnection Then
				moConnection.Close()
			End If
		Catch exOleDB As OleDbException
			DumpException(exOleDB)
			Throw exOleDB
		End Try
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		' Clearing moConnection makes a second Dispose do nothing, but every other member that
		' needs the connection fails after Dispose.
		If Not mbExternalConnection AndAlso Not moConnection Is Nothing Then
			moConnection.Dispose()
			moConnection = Nothing
		End If
	End Sub

	'For SQL Server, create a table string similar to:
	'"Create table TestTable (YCJKEY int, Description nchar(10))"
	'
	'Note: Rather than make to spsTable set static, the following code adds the 4th value 
	'to set the column count by adding "xx" as the 4th value
	'Set the 4th value in the call to the function within spsTable with the number of Columns in the table
	'This allows spsTables to be independant from any code that would have to be changed each time a new table is added to the DB
	Private Function BuildCreateTableStatement(ByVal asValues() As String, ByVal bSQLDB As Boolean, ByRef sSQL As String) As Boolean
		' Expected layout of asValues: slot 1 is the table, slot 2 is the key flag, and slot 3 is
		' the column count. Each column then takes four slots starting at index 4: name, type
		' code, text length, and modifier. With a count of 2, the columns start at 4 and 8.
		Dim nColCount As Integer
		Dim nColPos As Integer
		Dim sTable As String
		Dim sComb As String
		Dim sPrimary As String
		Dim sKeyChar As String
		Dim sColumnSpecs As String

		sComb = ""
		sColumnSpecs = ""
		sPrimary = ""
		sTable = asValues(1).Trim

		If asValues(2).Length > 0 Then
			' Only the first letter matters; "P" in any case makes every column part of the
			' primary key.
			sKeyChar = asValues(2).Trim.ToUpper.Substring(0, 1)
			Select Case sKeyChar
				Case "P"
					sPrimary = "PRIMARY KEY("
				Case Else
					sPrimary = ""
			End Select
		End If


		If asValues(3).Length > 0 Then
			' One is subtracted because the For loop is inclusive, so a count of "3" gives nLoop 0
			' to 2. Non-numeric text makes CInt throw.
			nColCount = CInt(asValues(3).Trim.ToString()) - 1
			For nLoop As Integer = 0 To nColCount
				nColPos = nLoop * 4 + 4
				If bSQLDB Then
					BuildSQLServerTableColumn(asValues, nColPos, sComb)
				ElseIf "ST".Contains(asValues(nColPos + 1).Trim.ToUpper.Substring(0, 1)) Then
					BuildJETColumnStmt(asValues, nColPos, sComb, Nothing)
				Else
					' Non-text columns have no length here, so the modifier follows the type.
					BuildJETColumnStmt(New String() {asValues(nColPos), asValues(nColPos + 1), asValues(nColPos + 3)}, 0, sComb, Nothing)
				End If
				' Each spec gets a trailing comma; the last one is either followed by the PRIMARY
				' KEY clause or trimmed off below.
				sColumnSpecs = sColumnSpecs & " " & sComb & ","
				If sPrimary.Length > 0 Then
					sPrimary = sPrimary & "[" & asValues(nColPos).Trim & "],"
				End If
			Next

			sColumnSpecs = "( " & sColumnSpecs
			If sPrimary.Length > 0 Then
				' Drops the last comma of the key list and closes both the key list and the column
				' list. For columns A and B this gives "CREATE TABLE T (  colA,  colB, PRIMARY
				' KEY([A],[B] ))".
				sPrimary = sPrimary.Substring(0, sPrimary.Length - 1) & " ))"
			Else
				' Without a key, the trailing comma of the last column becomes the closing
				' parenthesis.
				sColumnSpecs = sColumnSpecs.Substring(0, sColumnSpecs.Length - 1) & " )"
			End If
		End If

		sSQL = "CREATE TABLE " & sTable & " " & sColumnSpecs & " " & sPrimary

		' Returns True on every path that does not throw.
		Return True

	End Function


	''' <summary>
	''' Slot 1 holds the table and slot 2 the column, giving "ALTER TABLE t DROP c".
	''' </summary>
	Private Function BuildDropColumnStatement(ByVal asValues() As String, ByRef sSQL As String) As Boolean
		Dim sTable As String

		sTable = asValues(1).Trim

		sSQL = "ALTER TABLE " & sTable & " DROP " & asValues(2).Trim
		Return True

	End Function


	'**************************************************************************
	'Purpose: Build a string that contains the default value for a given 
	'field type for either a Column or Variable.
	'Inputs:
	'Outputs:
	'Revision History:
	'   09/23/02    Created
	'   10/04/04    Add support for time datatype 
	'**************************************************************************
	Private Function BuildJETDefaultValue(ByVal sColumnType As String, ByRef sDefault As String) As Boolean
		' Appends a type-based DEFAULT clause to sDefault, keyed on the first letter of
		' sColumnType without upper-casing it, so a lowercase code throws. For example, "L" adds "
		' DEFAULT 0 " and "D" adds the Jet date literal #1/1/1900#.
		Select Case sColumnType.Substring(0, 1)
			Case "B"
				sDefault = sDefault & " DEFAULT 0 "
			Case "D"
				sDefault = sDefault & " DEFAULT #1/1/1900# "
			Case "F"
				sDefault = sDefault & " DEFAULT 0 "
			Case "M"
				sDefault = sDefault & " DEFAULT NULL "
			Case "S", "T"
				sDefault = sDefault & " DEFAULT NULL "
			Case "I"
				sDefault = sDefault & " DEFAULT 0 "
			Case "L"
				sDefault = sDefault & " DEFAULT 0 "
			Case "N"
				sDefault = sDefault & " DEFAULT 0 "
			Case Else
				Throw New ApplicationException(TL("Invalid field type specified %1:", sColumnType.Substring(0, 1)))
		End Select

		Return True

	End Function

	'**************************************************************************
	'Purpose:
	'Inputs:    0 - Operation
	'           1 - Table Name
	'           2 - Column Name
	'           3 - Column Properties
	'Outputs:
	'Revision History:
	'   09/23/02    Created
	'   10/04/04    Support time datatype
	'**************************************************************************
	Private Function BuildJETColumnStmt(ByVal asValues() As String, ByVal nColPos As Integer, ByRef sColumnStmt As String,
										ByRef sDefaultValue As String) As Boolean
		' Returns True only when the modifier is D; in that case sDefaultValue receives the
		' delimited default, which UpdateDatabaseDef uses to fill rows that already exist.
		Dim bRetVal As Boolean
		Dim sColumnModifier As String
		Dim sColumnType As String
		Dim sColumnName As String
		Dim bNeedsDefault As Boolean
		Dim sDefaultDelimiter As Char
		Dim bShouldHaveDefault As Boolean

		bRetVal = False
		sColumnModifier = ""
		' Date columns still report their default through sDefaultValue, but it is kept out of the
		' column DDL.
		bShouldHaveDefault = True

		sColumnName = asValues(nColPos).Trim
		' From here on, nColPos walks the slots: type, then the length (text only), then the
		' modifier, then the default value when the modifier is D.
		nColPos = nColPos + 1

		'Build the typeing information (ex: Bit, Long, Character(255)
		Select Case asValues(nColPos).Trim.ToUpper.Substring(0, 1)
			Case "B"
				sColumnType = "Bit"
			Case "D"
				sColumnType = "Date"
				sDefaultDelimiter = "#"c
				bNeedsDefault = True
				bShouldHaveDefault = False
			Case "F"
				sColumnType = "Single"
			Case "M"
				sColumnType = "Memo"
				sDefaultDelimiter = "'"c
				bNeedsDefault = True
			Case "S", "T"
				' Text consumes an extra slot for its length. For {"A","T","C","T","50","D","x"}
				' at position 2, the name is C, the type is Text(50), the modifier at slot 5 is D,
				' and the default at slot 6 becomes 'x'.
				nColPos = nColPos + 1
				sColumnType = "Text(" & asValues(nColPos) & ")"
				sDefaultDelimiter = "'"c
				bNeedsDefault = True
			Case "I"
				sColumnType = "Integer"
			Case "L"
				sColumnType = "Long"
			Case "N"
				sColumnType = "Double"
			Case Else
				Throw New ApplicationException(TL("Invalid field type specified %1:", asValues(nColPos).Trim.ToUpper.Substring(0, 1)))
		End Select

		'Bump the position past the datatype to the next character specifier (R/U/D)
		nColPos = nColPos + 1
		'// build the modifier (ex: Default, Foreign Key, Unique, Not Null)
		If asValues(nColPos).Length > 0 Then
			' An empty modifier slot means no modifier; any other first letter outside A, F, U, N
			' and D throws.
			Select Case asValues(nColPos).Substring(0, 1).ToUpper
				Case "A"    ' Auto Increment
					sColumnModifier = "AUTOINCREMENT"
				Case "F"    ' Foreign Key
					sColumnModifier = "FOREIGN KEY"
				Case "U"    ' Unique 
					sColumnModifier = "UNIQUE"
				Case "N"    ' Not Null
					'Not Supported by the afORMReader!
					sColumnModifier = "NOT NULL"
				Case "D"    ' Default Value
					nColPos = nColPos + 1
					If bNeedsDefault Then
						' Text and memo defaults are wrapped in single quotes and dates in #.
						' Other types pass through as written, for example 0.
						sDefaultValue = sDefaultDelimiter & asValues(nColPos) & sDefaultDelimiter
					Else
						sDefaultValue = asValues(nColPos)
					End If
					If bShouldHaveDefault Then
						sColumnModifier = "DEFAULT " & sDefaultValue
					End If

					bRetVal = True
				Case Else
					Throw New ApplicationException(TL("Invalid Column modifier specified: %1", asValues(nColPos).Substring(0, 1).ToUpper))
			End Select
		End If

		' The name is passed through SQLFixup and bracketed. With no modifier, the statement ends
		' in trailing spaces.
		sColumnStmt = "[" & SQLFixup((sColumnName)) & "] " & sColumnType & "  " & sColumnModifier
		Return bRetVal

	End Function

	''' <summary>
	''' Uses fixed offsets from nPos: name, type, length (read only for S and T), then the modifier
	''' at nPos + 3 for every type. There is no D modifier here, so a default-value column throws on
	''' this path.
	''' </summary>
	Private Function BuildSQLServerTableColumn(ByVal asValues() As String, ByVal nPos As Integer, ByRef sColumnStmt As String) As Boolean
		Dim sColumnModifier As String = ""
		Dim sColumnName As String
		Dim sColumnType As String
		Dim sColumnSpecs As String

		sColumnName = asValues(nPos).Trim
		sColumnSpecs = asValues(nPos + 1).Trim.ToUpper
		Select Case sColumnSpecs.Substring(0, 1)
			Case "B" ' Bit
				sColumnType = "Bit"
			Case "D" ' Date and Time
				sColumnType = "datetime"
			Case "F" ' Real
				sColumnType = "Real"
			Case "S", "T" ' Character
				' For example, the type T with length 20 becomes nchar(20).
				sColumnType = "nchar(" & asValues(nPos + 2) & ")"
			Case "I" ' Integer
				sColumnType = "Int"
			Case "L" ' Long
				sColumnType = "Bigint"
			Case "N" ' Double
				sColumnType = "Numeric"
			Case Else
				Throw New ApplicationException(TL("Invalid field type specified %1:", sColumnSpecs.Substring(0, 1)))
		End Select

		If asValues(nPos + 3).Length > 0 Then
			Select Case asValues(nPos + 3).Substring(0, 1).ToUpper
				Case "A"    ' Auto Increment
					sColumnModifier = "AUTOINCREMENT"
				Case "F"    ' Foreign Key
					sColumnModifier = "FOREIGN KEY"
				Case "U"    ' Unique 
					sColumnModifier = "UNIQUE"
				Case "N"    ' Not Null
					sColumnModifier = "NOT NULL"
				Case Else
					Throw New ApplicationException(TL("Invalid Column modifier specified: %1 ", asValues(nPos + 3).Substring(0, 1).ToUpper))
			End Select
		End If

		' Unlike the Jet builder, the name is used as written, without brackets or SQLFixup.
		sColumnStmt = sColumnName & "  " & sColumnType & "  " & sColumnModifier

		Return True

	End Function

	'**************************************************************************
	'Purpose: 
	'Inputs:    0 - Operation
	'           1 - Table Name
	'           2 - Column Name
	'           3 - Column Properties
	'Outputs:
	'Revision History:
	'   07/11/2006  Added checking for exceptions if the table is not present.
	'               If the table is not present, the operaitons is aborted and reported as an error in the upgrade log file.
	'**************************************************************************
	Public Function UpdateDatabaseDef(ByVal oReader As IO.StringReader, ByVal macLineSeps As Char, ByVal bCheckOnly As Boolean) As Boolean
		' The first line of the script is a header and is skipped. Each later line is split on
		' macLineSeps into the operation (A, C or M), the table, the column, and then the column
		' properties. When bCheckOnly is True, no SQL runs and the method only reports whether any
		' line would change the schema. Returns True if any line needed, or made, a change.
		Dim bSQLDB As Boolean
		Dim bAddColumn As Boolean
		Dim sSQL As String
		Dim sLine As String
		Dim asValues() As String
		Dim sOperation As String
		Dim sTable As String
		Dim sColumn As String
		Dim sColumnVals As String
		Dim sProvider As String
		Dim sDefaultValue As String
		Dim bRequiredDBChange As Boolean

		bSQLDB = False
		bAddColumn = False
		sSQL = Nothing
		bRequiredDBChange = False

		Try
			sProvider = moConnection.Provider

			' Only the exact provider name SQLOLEDB selects SQL Server DDL; every other provider
			' gets Jet DDL.
			If sProvider.CompareTo("SQLOLEDB") = 0 Then
				bSQLDB = True
			End If

			'Read the header line.
			sLine = oReader.ReadLine

			' An empty script is treated as corrupt rather than as having nothing to do.
			If sLine Is Nothing Then
				Throw New ApplicationException(TL("Header missing. Possible corrupted Database Upgrade file."))
			End If

			'Loop through the rest of the file.
			Do
				sLine = oReader.ReadLine
				If sLine Is Nothing Then Exit Do

				' A line with fewer than three fields makes the indexing below throw
				' IndexOutOfRangeException.
				asValues = sLine.Split(macLineSeps)
				sOperation = asValues(0).Trim.ToUpper
				sTable = asValues(1).Trim
				sColumn = asValues(2).Trim
				sColumnVals = ""

				Select Case sOperation
					Case "A"    ' Add column
						' A missing table counts as a needed change in check mode and the line is
						' skipped; in apply mode it is logged and aborts the run.
						If TableExists(sTable) = False Then
							If bCheckOnly = False Then
								Log("{0}: Alter table operation with no table present. operation aborted.", sTable)
								Throw New ApplicationException(TL("Invalid operation {%1}", sOperation))
							Else
								bRequiredDBChange = True
								Continue Do
							End If
						End If

						' A column that already exists is left alone and not flagged, so rerunning
						' the same script adds nothing twice.
						If Not FieldExists(sTable, sColumn) Then
							If bCheckOnly = False Then
								If bSQLDB Then
									BuildSQLServerTableColumn(asValues, 2, sColumnVals)
									sSQL = "ALTER TABLE " & sTable & " ADD " & sColumnVals
									ExecuteNonQuery(sSQL)
								Else
									' True means the line carried an explicit D default, which is
									' now held in sDefaultValue.
									bAddColumn = BuildJETColumnStmt(asValues, 2, sColumnVals, sDefaultValue)

									If bAddColumn = False Then
										' With no explicit default, slot 3 (the type code) picks a
										' type-based DEFAULT clause that is appended to the column
										' statement.
										BuildJETDefaultValue(asValues(3), sColumnVals)
									End If
									sSQL = "ALTER TABLE " & sTable & " ADD " & sColumnVals
									ExecuteNonQuery(sSQL)
									If bAddColumn Then
										sSQL = String.Format("SELECT COUNT(*) FROM {0}", sTable)
										' Rows that already exist are set to the explicit default
										' only when the table has at least one row.
										If CInt(ExecuteScalar(sSQL)) > 0 Then
											sSQL = "UPDATE " & sTable & " SET " & sColumn & " = " & sDefaultValue
											ExecuteNonQuery(sSQL)
										End If
									End If ' BuildJETColumn returned true
								End If
							End If
							' Flagged in both modes, so check mode reports that this column is
							' missing.
							bRequiredDBChange = True
						End If
					Case "C"    'Create Table
						' An existing table is logged and skipped, and it does not count as a
						' change.
						If TableExists(sTable) Then
							Log("{0}: Create table operation with a table that already exists. column not inserted.", sTable)
						Else
							If bCheckOnly = False Then
								If BuildCreateTableStatement(asValues, bSQLDB, sSQL) Then
									ExecuteNonQuery(sSQL)
								Else
									Log("{0}: Failed to build the create table query.{1}{2}{3}", sTable, vbNewLine, vbTab, sLine)
								End If
							End If
							bRequiredDBChange = True
						End If
					Case "M"    'Modify Column Property
						' In check mode a modify line is always reported as a change, without
						' checking the current column. In apply mode it alters the column if it
						' exists and adds it otherwise.
						If bCheckOnly = False Then
							If bSQLDB Then
								BuildSQLServerTableColumn(asValues, 2, sColumnVals)
							Else
								BuildJETColumnStmt(asValues, 2, sColumnVals, Nothing)
							End If

							If FieldExists(sTable, sColumn) Then
								sSQL = "ALTER TABLE " & sTable & " ALTER " & sColumnVals
							Else
								sSQL = "ALTER TABLE " & sTable & " ADD " & sColumnVals
							End If
							ExecuteNonQuery(sSQL)
						End If
						bRequiredDBChange = True
					Case Else
						' An unknown operation stops the script; statements already run for
						' earlier lines are not rolled back here.
						Throw New ApplicationException(TL("Invalid operation {%1}", sOperation))

				End Select
			Loop

		Finally
			' The reader is closed whether the loop ends normally or throws.
			oReader.Close()
		End Try
		Return bRequiredDBChange
	End Function

	''' <summary>
	''' Clone copies only the schema. Rows are then copied by value, skipping Deleted rows, whose
	''' ItemArray cannot be read. The copies enter the new table in the Added state.
	''' </summary>
	Public Shared Function CopyAdd(ByVal dtSource As DataTable) As DataTable
		Try
			Dim dtDest As DataTable
			Dim nLoop As Integer

			dtDest = dtSource.Clone

			For nLoop = 0 To dtSource.Rows.Count - 1
				If dtSource.Rows(nLoop).RowState <> DataRowState.Deleted Then
					dtDest.Rows.Add(dtSource.Rows(nLoop).ItemArray)
				End If
			Next
			Return dtDest

		Catch exOleDB As OleDbException
			DumpException(exOleDB)
			Throw exOleDB
		End Try
	End Function

	''' <summary>
	''' Creates a new DataSet holding dtParent, then uses the overload below to add dtChild and the
	''' relation. A table that already belongs to another DataSet makes Tables.Add throw.
	''' </summary>
	Public Shared Function ConnectTables(ByVal sRelationName As String, ByVal dtParent As DataTable, ByVal sParentColumn As String, ByVal dtChild As DataTable, ByVal sChildColumn As String) _
	As DataSet
		Try
			Dim dsData As DataSet

			dsData = New DataSet
			dsData.Tables.Add(dtParent)

			ConnectTables(dsData, sRelationName, dtParent, sParentColumn, dtChild, sChildColumn)
			Return dsData

		Catch exOleDB As OleDbException
			DumpException(exOleDB)
			Throw exOleDB
		End Try
	End Function


	''' <summary>
	''' The parent must already be in dsData. The relation links one column per side, looked up by
	''' name in each table.
	''' </summary>
	Public Shared Sub ConnectTables(ByVal dsData As DataSet, ByVal sRelationName As String, ByVal dtParent As DataTable, ByVal sParentColumn As String, ByVal dtChild As DataTable,
									ByVal sChildColumn As String)
		Try
			Dim dRel As DataRelation

			dsData.Tables.Add(dtChild)
			' This DataRelation constructor also creates constraints, so child values that have no
			' matching parent value make the Add fail.
			dRel = New DataRelation(sRelationName, dtParent.Columns(sParentColumn), dtChild.Columns(sChildColumn))
			dsData.Relations.Add(dRel)

		Catch exOleDB As OleDbException
			DumpException(exOleDB)
			Throw exOleDB
		End Try
	End Sub

	''' <summary>
	''' Writes one log entry per OleDbError, with the message, source, native error code and
	''' SQLSTATE on separate lines.
	''' </summary>
	Public Shared Sub DumpException(ByVal e As OleDbException)
		Dim nLoop As Integer
		Dim sMsg As String

		For nLoop = 0 To e.Errors.Count - 1
			sMsg = e.Errors(nLoop).Message & vbNewLine & e.Errors(nLoop).Source & vbNewLine & e.Errors(nLoop).NativeError & vbNewLine & e.Errors(nLoop).SQLState
			Log(sMsg)
		Next
	End Sub

	''' <summary>
	''' The extra context, either SQL or a masked connection string, is logged again before each
	''' provider error.
	''' </summary>
	Public Shared Sub DumpException(ByVal e As OleDbException, ByVal sSQL As String)
		Dim nLoop As Integer
		Dim sMsg As String

		For nLoop = 0 To e.Errors.Count - 1
			Log("Other info during exception: " & sSQL)
			sMsg = e.Errors(nLoop).Message & vbNewLine & e.Errors(nLoop).Source & vbNewLine & e.Errors(nLoop).NativeError & vbNewLine & e.Errors(nLoop).SQLState
			Log(sMsg)
		Next
	End Sub

	''' <summary>
	''' Forwards to the shared module logger; the format string and its arguments pass through
	''' unchanged.
	''' </summary>
	Private Shared Sub Log(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
		CallaRo.modOTError.Log(sFormat, aoArg)
	End Sub

	''' <summary>
	''' Alias for ExecuteNonQuery; returns the number of rows affected.
	''' </summary>
	Public Function Execute(ByVal sSQL As String) As Integer
		Return ExecuteNonQuery(sSQL)
	End Function

	<Obsolete("Remove this function after DAO is not used anymore.")>
	Public Function Execute(ByVal sSQL As String, obsolete As dao.RecordsetOptionEnum) As Integer
		Return ExecuteNonQuery(sSQL)
	End Function

	''' <summary>
	''' Needs moConnection to be open. Because ConvertSQLToANSI92 rewrites sSQL in place, the SQL
	''' logged on failure is the rewritten text.
	''' </summary>
	Public Function ExecuteNonQuery(ByVal sSQL As String) As Integer
		Try
			Dim nNumRows As Integer
			Dim oCommand As OleDbCommand

			ConvertSQLToANSI92(sSQL)

			oCommand = New OleDbCommand(sSQL, moConnection)
			nNumRows = oCommand.ExecuteNonQuery()

			oCommand.Dispose()
			Return nNumRows

		Catch exOleDB As OleDbException
			DumpException(exOleDB, sSQL)
			Throw exOleDB
		End Try
	End Function

	''' <summary>
	''' OleDb requires a command to carry the connection's pending transaction, so callers inside a
	''' transaction must use this overload.
	''' </summary>
	Public Function ExecuteNonQuery(ByVal sSQL As String, ByVal oTransaction As OleDbTransaction) As Integer
		Try
			Dim nNumRows As Integer
			Dim oCommand As OleDbCommand

			ConvertSQLToANSI92(sSQL)

			oCommand = New OleDbCommand(sSQL, moConnection, oTransaction)
			nNumRows = oCommand.ExecuteNonQuery()

			oCommand.Dispose()
			Return nNumRows

		Catch exOleDB As OleDbException
			DumpException(exOleDB, sSQL)
			Throw exOleDB
		End Try
	End Function

	''' <summary>
	''' Returns the first column of the first row, or Nothing when the query returns no rows.
	''' </summary>
	Public Function ExecuteScalar(ByVal sSQL As String) As Object
		Try
			Dim oRetVal As Object
			Dim oCommand As OleDbCommand

			ConvertSQLToANSI92(sSQL)

			oCommand = New OleDbCommand(sSQL, moConnection)
			oRetVal = oCommand.ExecuteScalar()

			oCommand.Dispose()
			Return oRetVal

		Catch exOleDB As OleDbException
			DumpException(exOleDB, sSQL)
			Throw exOleDB
		End Try
	End Function

	Public Function ExecuteScalar(ByVal sSQL As String, oTransaction As OleDbTransaction) As Object
		Try
			Dim oRetVal As Object
			Dim oCommand As OleDbCommand

			ConvertSQLToANSI92(sSQL)

			oCommand = New OleDbCommand(sSQL, moConnection, oTransaction)
			oRetVal = oCommand.ExecuteScalar()

			oCommand.Dispose()
			Return oRetVal

		Catch exOleDB As OleDbException
			DumpException(exOleDB, sSQL)
			Throw exOleDB
		End Try
	End Function

	''' <summary>
	''' Opens a separate connection built from the same connection string, so moConnection stays
	''' free. CloseConnection closes that private connection when the caller closes the reader,
	''' which the caller must do.
	''' </summary>
	Public Function GetDataReader(ByVal sSQL As String) As OleDbDataReader
		Try
			Dim dSource As OleDbConnection
			Dim dCmd As OleDbCommand

			dSource = New OleDbConnection(moConnection.ConnectionString)
			ConvertSQLToANSI92(sSQL)

			dCmd = New OleDbCommand(sSQL, dSource)
			TraceInfo("CADOConnection.GetDataReader(). ConnectionString=" & HidePassword(moConnection.ConnectionString))
			dSource.Open()

			Try
				Return dCmd.ExecuteReader(CommandBehavior.CloseConnection)
			Catch
				' If ExecuteReader fails, the private connection is released here because no
				' reader now owns it.
				dSource.Dispose()
				Throw
			End Try

		Catch exOleDB As OleDbException
			DumpException(exOleDB, sSQL)
			Throw exOleDB
		End Try
	End Function

	''' <summary>
	''' Runs on moConnection itself, which must be open. Closing the returned reader leaves
	''' moConnection open.
	''' </summary>
	Public Function GetDataReaderEx(ByVal sSQL As String) As OleDbDataReader
		Try
			Dim dCmd As OleDbCommand

			ConvertSQLToANSI92(sSQL)

			dCmd = New OleDbCommand(sSQL, moConnection)

			Return dCmd.ExecuteReader(CommandBehavior.Default)

		Catch exOleDB As OleDbException
			DumpException(exOleDB, sSQL)
			Throw exOleDB
		End Try
	End Function

	''' <summary>
	''' The DataSet is named sTable. FillSchema with AddWithKey copies the source's primary keys, so
	''' later Fill calls and merges match rows by key. The adapter opens and closes moConnection
	''' itself if it is closed.
	''' </summary>
	Public Function GetDataSet(ByVal sSQL As String, ByVal sTable As String) As DataSet
		Try
			Dim dsData As DataSet
			Dim dAdapter As OleDbDataAdapter

			dsData = New DataSet(sTable)

			ConvertSQLToANSI92(sSQL)

			dAdapter = New OleDbDataAdapter(sSQL, moConnection)
			dAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
			dAdapter.FillSchema(dsData, SchemaType.Source)
			dAdapter.Fill(dsData)
			dAdapter.Dispose()
			Return dsData

		Catch exOleDB As OleDbException
			DumpException(exOleDB, sSQL)
			Throw exOleDB
		End Try
	End Function

	''' <summary>
	''' Same as GetDataSet, but fills a single DataTable named sTable.
	''' </summary>
	Public Function GetDataTable(ByVal sSQL As String, ByVal sTable As String) As DataTable
		Try
			Dim dtData As DataTable
			Dim dAdapter As OleDbDataAdapter

			dtData = New DataTable(sTable)

			ConvertSQLToANSI92(sSQL)

			dAdapter = New OleDbDataAdapter(sSQL, moConnection)
			dAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
			dAdapter.FillSchema(dtData, SchemaType.Source)
			dAdapter.Fill(dtData)
			dAdapter.Dispose()
			Return dtData

		Catch exOleDB As OleDbException
			DumpException(exOleDB, sSQL)
			Throw exOleDB
		End Try
	End Function

	''' <summary>
	''' Returns an unfiltered, unsorted view over a new table from GetDataTable.
	''' </summary>
	Public Function GetDataView(ByVal sSQL As String, ByVal sTable As String) As DataView
		Try
			Dim dtData As DataTable
			Dim dvData As DataView

			ConvertSQLToANSI92(sSQL)

			dtData = GetDataTable(sSQL, sTable)
			dvData = New DataView(dtData)
			Return dvData

		Catch exOleDB As OleDbException
			DumpException(exOleDB, sSQL)
			Throw exOleDB
		End Try
	End Function

	''' <summary>
	''' Saves the changes without a transaction.
	''' </summary>
	Public Sub Update(ByVal dtData As DataTable, ByVal sSQL As String)
		Update(dtData, sSQL, Nothing)
	End Sub

	''' <summary>
	''' OleDbCommandBuilder derives the INSERT, UPDATE and DELETE statements from the SELECT in
	''' sSQL, which must return a primary key or unique column. The brackets quote identifiers that
	''' contain spaces or reserved words.
	''' </summary>
	Public Sub Update(ByVal dtData As DataTable, ByVal sSQL As String, ByVal oTransaction As OleDbTransaction)
		Try
			Dim dAdapter As OleDbDataAdapter
			Dim dBuilder As OleDbCommandBuilder

			ConvertSQLToANSI92(sSQL)

			dAdapter = New OleDbDataAdapter(sSQL, moConnection)

			dBuilder = New OleDbCommandBuilder(dAdapter)
			dBuilder.QuotePrefix = "["
			dBuilder.QuoteSuffix = "]"

			' Each adapter command that already exists at this point gets the transaction; Nothing
			' is allowed and means no transaction.
			If Not dAdapter.SelectCommand Is Nothing Then
				dAdapter.SelectCommand.Transaction = oTransaction
			End If
			If Not dAdapter.DeleteCommand Is Nothing Then
				dAdapter.DeleteCommand.Transaction = oTransaction
			End If
			If Not dAdapter.InsertCommand Is Nothing Then
				dAdapter.InsertCommand.Transaction = oTransaction
			End If
			If Not dAdapter.UpdateCommand Is Nothing Then
				dAdapter.UpdateCommand.Transaction = oTransaction
			End If


			' Applies each row according to its RowState, then accepts the changes on rows that
			' succeed.
			dAdapter.Update(dtData)
			dAdapter.Dispose()
			dBuilder.Dispose()
		Catch exOleDB As OleDbException
			DumpException(exOleDB, sSQL)
			Throw exOleDB
		End Try

	End Sub

	''' <summary>
	''' The restrictions are catalog, schema, table name and table type. "TABLE" excludes views and
	''' system tables.
	''' </summary>
	Public Function TableExists(ByVal sTable As String) As Boolean
		Dim oCriteria() As Object = New Object() {Nothing, Nothing, sTable, "TABLE"}
		Dim dtData As DataTable = Nothing

		Try
			dtData = moConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, oCriteria)
			Return (dtData.Rows.Count > 0)
		Catch exOleDB As OleDbException
			DumpException(exOleDB, sTable)
			Throw exOleDB
		Finally
			If dtData IsNot Nothing Then
				dtData.Dispose()
			End If
		End Try
	End Function

	''' <summary>
	''' The restrictions are catalog, schema, table and column, so a hit means that exact column
	''' exists in that table.
	''' </summary>
	Public Function FieldExists(ByVal sTable As String, ByVal sField As String) As Boolean
		Dim oCriteria() As Object = New Object() {Nothing, Nothing, sTable, sField}
		Dim dtData As DataTable = Nothing

		Try
			dtData = moConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, oCriteria)
			Return (dtData.Rows.Count > 0)
		Catch exOleDB As OleDbException
			DumpException(exOleDB, sTable & "." & sField)
			Throw exOleDB
		Finally
			If dtData IsNot Nothing Then
				dtData.Dispose()
			End If

		End Try
	End Function

	''' <summary>
	''' Counts user tables only; views and system tables are excluded by the "TABLE" restriction.
	''' </summary>
	Public Function NumTables() As Integer
		Dim oCriteria() As Object = New Object() {Nothing, Nothing, Nothing, "TABLE"}
		Dim dtData As DataTable = Nothing

		Try
			dtData = moConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, oCriteria)
			Return (dtData.Rows.Count)
		Catch exOleDB As OleDbException
			DumpException(exOleDB)
			Throw exOleDB
		Finally
			If dtData IsNot Nothing Then
				dtData.Dispose()
			End If
		End Try
	End Function

	'**************************************************************************
	'Purpose: Verifies that a DB field has the same number of fields as 
	'         represented in the Array!
	'**************************************************************************
	Public Function NumFieldCheck(ByVal sTable As String, ByVal nNumFields As Integer) As Boolean
		' A Nothing column restriction returns every column of the table. A missing table gives 0
		' columns and is logged as a mismatch.
		Dim oCriteria() As Object = New Object() {Nothing, Nothing, sTable, Nothing}
		Dim dtData As DataTable = Nothing

		Try
			dtData = moConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, oCriteria)
			If dtData.Rows.Count <> nNumFields Then
				Dim strMsg As String
				strMsg = TL("Invalid number of columns in table [%1]: %2 should be %3!", sTable, dtData.Rows.Count, nNumFields)
				Log(strMsg)
				Return False
			Else
				Return True
			End If
		Catch exOleDB As OleDbException
			DumpException(exOleDB, sTable)
			Throw exOleDB
		Finally
			If dtData IsNot Nothing Then
				dtData.Dispose()
			End If
		End Try
	End Function

	''' <summary>
	''' A missing table returns 0 rather than throwing.
	''' </summary>
	Public Function GetFieldCount(ByVal sTable As String) As Integer
		Dim oCriteria() As Object = New Object() {Nothing, Nothing, sTable, Nothing}
		Dim dtData As DataTable = Nothing

		Try
			dtData = moConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, oCriteria)
			Return dtData.Rows.Count
		Catch exOleDB As OleDbException
			DumpException(exOleDB, sTable)
			Throw exOleDB
		Finally
			If dtData IsNot Nothing Then
				dtData.Dispose()
			End If
		End Try
	End Function


	'**************************************************************************
	'Purpose: Vefifies a database field is of the right type, length ...
	'Inputs: sTable - Table name.
	'        sColumn - Column name.
	'        nDBType - Database type (ex adVarChar ..)
	'        nLength - Character string length (for string type field)
	'        bRequired - Is the column required (no Null values allowed)?
	'        bHasDefaultValue - Does the column have a default value? defined in the DB?
	'        oDefault - Default value, if bHasDefaultValue is True. 
	'Outputs: True if OK.
	'Revision History: 
	'   12/19/03 Use OleDB data type instead of ADOX type.
	'            Also check that if bHasDefaultValue is False, there is
	'            no default value in the DB.
	'**************************************************************************
	Public Function FieldTypeCheck(ByVal sTable As String, ByVal sColumn As String, ByVal nDBType As OleDbType, Optional ByVal nLength As Integer = 0,
								   Optional ByVal bRequired As Boolean = True, Optional ByVal bHasDefaultValue As Boolean = False, Optional ByVal oDefault As Object = Nothing) As Boolean
		' The checks run in order: the column exists, then data type, nullability and default
		' presence match, then the string length, then the default value. bRet stops at the first
		' failure, and only that message is logged.
		Dim sMsg As String
		Dim dtSchema As DataTable
		Dim bRet As Boolean
		Dim oCriteria() As Object = New Object() {Nothing, Nothing, sTable, sColumn}

		Try
			sMsg = ""
			dtSchema = moConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, oCriteria)

			bRet = True

			'Check for existence of column.
			If bRet And dtSchema.Rows.Count = 0 Then
				sMsg = TL("The column [%1] is not found in table [%2]!", sColumn, sTable)
				bRet = False
			End If

			'Check datatypes
			If bRet Then
				' All three must match. For example, bRequired = True expects IS_NULLABLE = False,
				' and bHasDefaultValue = False expects COLUMN_HASDEFAULT = False.
				If Not (CInt(dtSchema.Rows(0)("DATA_TYPE")) = nDBType And CBool(dtSchema.Rows(0)("IS_NULLABLE")) = (Not bRequired) _
				   And CBool(dtSchema.Rows(0)("COLUMN_HASDEFAULT")) = bHasDefaultValue) _
				   Then
					sMsg = TL("Wrong properties for column [%1] in table [%2]: %3, %4, %5 should be %6, %7, %8.", sColumn, sTable, CType(CInt(dtSchema.Rows(0)("DATA_TYPE")), OleDbType),
							  IIf(CBool(dtSchema.Rows(0)("IS_NULLABLE")), "AllowNull", "Required"), IIf(CBool(dtSchema.Rows(0)("COLUMN_HASDEFAULT")), "HasDefault", "NoDefaultValue"),
							  nDBType, IIf(Not bRequired, "AllowNull", "Required"), IIf(bHasDefaultValue, "HasDefault", "noDefaultValue"))
					bRet = False
				End If
			End If

			'Check field size for character fields.
			If bRet AndAlso IsDBStringType(nDBType) Then
				' The length is compared only for string types, so nLength is ignored for numeric
				' and other columns.
				If CInt(dtSchema.Rows(0)("CHARACTER_MAXIMUM_LENGTH")) <> nLength Then
					sMsg = TL("Invalid string maximum length for column [%1] in table [%2]. %3 should be %4", sColumn, sTable, CInt(dtSchema.Rows(0)("CHARACTER_MAXIMUM_LENGTH")), nLength)
					bRet = False
				End If
			End If


			'Check default value (if supposed to have one).
			If bRet AndAlso bHasDefaultValue Then
				' String defaults are compared as text and numeric defaults as Double; any other
				' type passes once a default is known to be present.
				If IsDBStringType(nDBType) Then
					bRet = CStr(dtSchema.Rows(0)("COLUMN_DEFAULT")) = CStr(oDefault)
				ElseIf IsDBNumericType(nDBType) Then
					bRet = CDbl(dtSchema.Rows(0)("COLUMN_DEFAULT")) = CDbl(oDefault)
				Else
					bRet = True
				End If

				If Not bRet Then
					sMsg = TL("Wrong default value for column [%1] in table [%2]. %3 should be %4.", sColumn, sTable, CStr(dtSchema.Rows(0)("COLUMN_DEFAULT")), oDefault.ToString())
				End If
			End If

			' The schema table is released before the result is returned or logged.
			dtSchema.Clear()
			dtSchema.Dispose()
			dtSchema = Nothing


			If bRet Then Return True
			Log(sMsg)
			Return False

		Catch exOleDB As OleDbException
			DumpException(exOleDB, sTable & "." & sColumn)
			Throw exOleDB

		End Try
	End Function

	''' <summary>
	''' The key must have exactly as many columns as asColumns, and each requested name must appear
	''' in it (case-insensitive). Exit Try skips Return True, runs Finally, and falls through to
	''' Return False. With key (A,B), ("a","b") gives True and ("A") gives False.
	''' </summary>
	Public Function PrimaryKeyCheck(ByVal sTable As String, ByVal ParamArray asColumns() As String) As Boolean
		Dim nField As Integer
		Dim bColumnMatch As Boolean
		Dim sMsg As String
		Dim dtSchema As DataTable = Nothing
		Dim oCriteria() As Object = New Object() {Nothing, Nothing, sTable}

		Try
			oCriteria = New Object() {Nothing, Nothing, sTable}
			dtSchema = moConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Primary_Keys, oCriteria)

			If dtSchema.Rows.Count <> asColumns.Length Then
				sMsg = TL("Primary key on table [%1] is missing, or has wrong number of fields (%2 vs %3).", sTable, dtSchema.Rows.Count, asColumns.Length)
				Log(sMsg)
				Exit Try
			End If

			Dim nRow As Integer
			Dim nColLoop As Integer

			For nColLoop = 0 To asColumns.Length - 1
				bColumnMatch = False
				For nRow = 0 To dtSchema.Rows.Count - 1
					If StrComp(CStr(dtSchema.Rows(nRow)("Column_Name")), asColumns(nColLoop), CompareMethod.Text) = 0 Then bColumnMatch = True
				Next nRow
				If Not bColumnMatch Then
					sMsg = TL("Primary key does not include specified column '%1'.", asColumns(nColLoop))
					Log(sMsg)
					Exit Try
				End If
			Next
			Return True
		Catch exOleDB As OleDbException
			DumpException(exOleDB, sTable)
			Throw exOleDB

		Finally
			If dtSchema IsNot Nothing Then
				dtSchema.Dispose()
			End If
		End Try
		Return False
	End Function

	''' <summary>
	''' Opens a second Jet connection on sDBPathSource and runs the copy from there. INSERT INTO
	''' appends to a destination that already exists; SELECT INTO creates a missing one. The IN
	''' clause points at moConnection's file when the two paths differ. Nothing happens if the
	''' source table is missing.
	''' </summary>
	Public Sub CopyTable(ByVal sDBPathSource As String, ByVal sSourceTable As String, ByVal sDestinationTable As String)
		Dim bSameDB As Boolean
		Dim sSQL As String
		Dim oSourceConn As CADOConnection

		oSourceConn = New CADOConnection(FormatDSNJET(sDBPathSource))

		' A plain case-insensitive text comparison, so two different spellings of the same file
		' path count as different databases.
		bSameDB = (StrComp(sDBPathSource, moConnection.DataSource, CompareMethod.Text) = 0)

		TraceInfo("CADOConnection.CopyTable(). ConnectionString=" & HidePassword(moConnection.ConnectionString))
		oSourceConn.Open()

		Try
		If oSourceConn.TableExists(sSourceTable) Then
			If TableExists(sDestinationTable) Then
				If bSameDB Then
					sSQL = "INSERT INTO [" & sDestinationTable & "] SELECT * FROM [" & sSourceTable & "]"
				Else
					sSQL = "INSERT INTO [" & sDestinationTable & "] IN '" & moConnection.DataSource & "' SELECT * FROM [" & sSourceTable & "]"
				End If
			Else
				If bSameDB Then
					sSQL = "SELECT * INTO [" & sDestinationTable & "] FROM [" & sSourceTable & "]"
				Else
					sSQL = "SELECT * INTO [" & sDestinationTable & "] IN '" & moConnection.DataSource & "' FROM [" & sSourceTable & "]"
				End If
			End If

			oSourceConn.ExecuteNonQuery(sSQL)
		End If

		Finally
			' The source connection is closed even when the copy throws.
			oSourceConn.Close()
		End Try

	End Sub


	''' <summary>
	''' These types have a maximum length and a text default, as checked in FieldTypeCheck.
	''' </summary>
	Private Function IsDBStringType(ByVal nDBType As OleDbType) As Boolean
		Return (nDBType = OleDbType.BSTR _
				Or nDBType = OleDbType.VarChar _
				Or nDBType = OleDbType.VarWChar _
				Or nDBType = OleDbType.Char _
				Or nDBType = OleDbType.WChar)
	End Function

	''' <summary>
	''' These types have their defaults compared numerically in FieldTypeCheck.
	''' </summary>
	Private Function IsDBNumericType(ByVal nDBType As OleDbType) As Boolean
		Return (nDBType = OleDbType.Numeric _
				Or nDBType = OleDbType.Integer _
				Or nDBType = OleDbType.BigInt _
				Or nDBType = OleDbType.SmallInt _
				Or nDBType = OleDbType.TinyInt _
				Or nDBType = OleDbType.UnsignedBigInt _
				Or nDBType = OleDbType.UnsignedInt _
				Or nDBType = OleDbType.UnsignedTinyInt _
				Or nDBType = OleDbType.Single _
				Or nDBType = OleDbType.Double)
	End Function

	''' <summary>
	''' For example, the server S, the catalog C, the user U and the password P give "...Data
	''' Source=S;Initial Catalog=C;User ID=U;Password=P;...".
	''' </summary>
	Public Shared Function FormatDSNSQL(ByVal sServer As String, ByVal sCatalog As String, ByVal sUser As String, ByVal sPassword As String) As String
		Return String.Format(msDSN_SQL, sServer, sCatalog, sUser, sPassword, AppName)
	End Function

	Public Shared Function FormatDSNJET(ByVal sDatabasePath As String) As String
		Return String.Format(msDSN_JET, sDatabasePath)
	End Function

	''' <summary>
	''' GetEntryAssembly is Nothing when managed code is started from an unmanaged host, so the
	''' executing assembly's name is used instead.
	''' </summary>
	Private Shared Function AppName() As String
		If Not Reflection.Assembly.GetEntryAssembly() Is Nothing Then
			Return System.Reflection.Assembly.GetEntryAssembly.GetName.Name
		Else
			Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
		End If
	End Function

	''' <summary>
	''' Replaces the values of the password keys with asterisks; the builder matches keys
	''' case-insensitively. A string the builder cannot parse yields "", so that logging never
	''' throws.
	''' </summary>
	Private Shared Function HidePassword(ByVal sConnectionString As String) As String
		Try
			Dim oBuilder As New OleDbConnectionStringBuilder(sConnectionString)
			For Each sKey As String In New String() {"Password", "Pwd", "Jet OLEDB:Database Password"}
				If oBuilder.ContainsKey(sKey) Then oBuilder(sKey) = "*****"
			Next
			Return oBuilder.ConnectionString
		Catch exArg As ArgumentException
			Return ""
		End Try
	End Function

	Public Sub ConvertSQLToANSI92(ByRef sSQL As String)
		' sSQL is ByRef, so the caller's variable holds the rewritten SQL afterwards.
		CUtility.ConvertSQLToANSI92Shared(sSQL)
	End Sub

End Class
