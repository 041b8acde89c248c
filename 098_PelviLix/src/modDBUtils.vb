Option Strict Off
Option Explicit On 
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports CallaRo

Public Module modDBUtils

	'Creates Data Source Name for DB (Jet 4.0)
	Public Const gsDSN As String = "Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source="

	'Creates Data Source Name for DB (SQL Server)
	Private Const gsDSNFormatSQL As String = "User id={0};Password={1};Network Library={2};Data Source={3};Initial Catalog={4};Connect Timeout={5};Application Name={6};Max Pool Size=1000"

	'*** For DB compaction ***

	'INI Section for compaction-related info
	Private Const INI_SECT_COMPACT As String = "Compact Database"

	'INI parameter: force compaction flag
	Private Const INI_ITEM_COMPACTFORCED As String = "Force"

	'INI Section for compaction-related file size limit
	Private Const INI_ITEM_COMPACTSIZE As String = "Last file size"

	'INI Section for compaction-related file size limit
	Private Const INI_ITEM_COMPACTCOUNT As String = "Open count"

	'Maximum allowed DB file size
	Private Const MAX_DB_SIZE As Long = 2000000000

	'Used when generating data we use it, for example, for URL's and such
	Private moUSCultureInfo As New System.Globalization.CultureInfo("EN-US", False)


	''' <summary>
	''' Runs only when NeedToCompact says so. The file's last-write time is put back afterwards, so
	''' compaction never changes it, even when a step throws.
	''' </summary>
	Public Sub CompactDatabase(ByVal sDBPath As String, ByVal sINITable As String)

		Dim oFile As System.IO.FileInfo
		Dim oIni As CIni
		Dim dTimestamp As Date
		Dim bResult As Boolean

		oFile = New System.IO.FileInfo(sDBPath)
		If oFile.Exists = False Then Exit Sub

		'==

		'Save the DB timestamp
		dTimestamp = oFile.LastWriteTimeUtc

		' CIni is opened on the database file itself, so it holds the database open. It has to be
		' disposed before DBCompact can move the file.
		Try
			oIni = New CIni(sDBPath, sINITable)

			' This call also raises the stored open count by one, whether or not compaction
			' follows.
			If NeedToCompact(oIni, INI_SECT_COMPACT, sDBPath) Then
				'Compact & repair the database

				'Dispose the photo DB for locking to free for compaction
				oIni.Dispose()

				'Compact & repair the DB
				bResult = DBCompact(sDBPath)
				' The database file was replaced, so the settings are read again from the new
				' file. Only then are the baselines reset.
				If bResult Then
					'Update the DB file size info
					'(need to open the INI file again bacause of DBCompact)
					oIni = New CIni(sDBPath, sINITable)
					UpdateCompactedStatistics(oIni, INI_SECT_COMPACT, sDBPath)
					oIni.Dispose()
				End If
			Else
				oIni.Dispose()
			End If
		Finally
			'Restore the DB time stamp
			IO.File.SetLastWriteTimeUtc(sDBPath, dTimestamp)
		End Try
	End Sub


	''' <summary>
	''' Returns True only when every step finishes, and False when the file is missing or any step
	''' throws. The original file is renamed only after compaction into the .cmp file has worked, so
	''' a failed compaction leaves it in place.
	''' </summary>
	Public Function DBCompact(ByVal sPath As String) As Boolean
		Dim oFoCurrent As System.IO.FileInfo
		Dim oFoOld As System.IO.FileInfo = Nothing
		Dim oFoNew As System.IO.FileInfo
		Dim sNewPath As String
		Dim sFileCompacted As String
		Dim sFileCopied As String
		Dim nLabel As Integer = 0
		Dim dTimestamp As Date

		oFoCurrent = New System.IO.FileInfo(sPath)
		If oFoCurrent.Exists = False Then Exit Function

		'==

		'Save the DB timestamp
		dTimestamp = oFoCurrent.LastWriteTimeUtc

		Try
			'Compact & undo corruption on DB file
			'Steps:
			'1. Create a *.OLD file
			'2. Compact and repair to a temp file *.CMP from a temp file *.CPY
			'        (a) Create a temp copy of the current DB file * CPY
			'        (b) Compact and repair from the temp copy of the current DB file * CPY
			'3. Create a *.OLD file
			'        (a) Rename the current DB file to the *.OLD file
			'4. Restore the original file name from the temp file CMP
			'5. Delete the *.OLD file
			'6. Delete the temp file CPY

			'Determine file names
			sNewPath = System.IO.Path.ChangeExtension(sPath, ".old")
			sFileCompacted = System.IO.Path.ChangeExtension(sPath, ".cmp")
			sFileCopied = System.IO.Path.ChangeExtension(sPath, ".cpy")

			'Create a *.OLD file and delete it if exists
			oFoOld = New System.IO.FileInfo(sNewPath)
			If oFoOld.Exists Then oFoOld.Delete()

			'Create a file to receive compacted db if exists and delete it
			oFoNew = New System.IO.FileInfo(sFileCompacted)
			If oFoNew.Exists Then oFoNew.Delete()

			'Copy current DB file to a sCPY temp file and compact it
			IO.File.Copy(sPath, sFileCopied, True)
			' nLabel records the last step reached. The Catch block uses it to tell what to report
			' and what to undo.
			nLabel = 2
			' Compacts from the .cpy copy rather than the live file. A failure here leaves nLabel
			' at 2, which is logged as a database that cannot be repaired.
			goDBEngine().CompactDatabase((sFileCopied), (sFileCompacted), ";LANGID=0x0409;CP=1252;COUNTRY=0", dao.DatabaseTypeEnum.dbVersion40)
			nLabel = 3

			'Rename current DB file as an *.OLD file
			oFoCurrent.MoveTo((sNewPath))
			' From here until the compacted file takes the original name, no file holds that name.
			' A failure in this window is undone below.
			nLabel = 4

			'Rename new compacted database to the original filename with .mdb extention
			If System.IO.File.Exists(sPath) Then
				Log("DBCompact (I): The file " & sPath & " should not exist after renaming it to .OLD")
				System.IO.File.Delete(sPath)
			End If
			' Mono's MoveTo goes by what the FileInfo read when it was made, before the compacted file was there
			oFoNew.Refresh()
			oFoNew.MoveTo((sPath))
			nLabel = 5

			'Delete the *.OLD file
			oFoOld.Delete()
			nLabel = 6

			'Delete the sCPY file
			System.IO.File.Delete(sFileCopied)

			DBCompact = True

		Catch ex As Exception
			If nLabel = 2 Then
				Log("")
				Log("xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx")
				Log("DBCompact: The database '" & sPath & "' is CORRUPT!" & vbCrLf & "It cannot be repaired: " & Err.Description)
				Log("xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx")
			Else
				Log("DBCompact: nLabel=" & Format(nLabel, "") & " " & Err.Description)
			End If

			' The original is at .old and the compacted file did not take its place, so .old is
			' moved back to the original name.
			If nLabel = 4 Then
				'Reinstate the database *.OLD back to *.MDB if possible
				If System.IO.File.Exists(sPath) Then
					Log("DBCompact (II): The file " & sPath & " should not exist after renaming it to .OLD")
					System.IO.File.Delete(sPath)
				End If
				oFoOld.MoveTo(sPath)
			End If
		Finally
			'Restore the DB timestamp
			IO.File.SetLastWriteTimeUtc(sPath, dTimestamp)
		End Try
	End Function

	'Inits the database compaction parameters & returns True if it's TIME to compact
	Public Function NeedToCompact(ByVal oINI As CIni, ByVal sSection As String, ByVal sPathDB As String) As Boolean
		Dim oFile As System.IO.FileInfo
		Dim nCount As Long
		Dim bForce As Boolean
		Dim lCurSize As Long
		Dim lLastSize As Long
		Dim lMaxSize As Long

		oFile = New System.IO.FileInfo(sPathDB)
		If oFile.Exists = False Then Exit Function

		'==

		lMaxSize = 1900000000

		'Get the amount of times the db file has been opened
		nCount = oINI.LoadData(sSection, INI_ITEM_COMPACTCOUNT, 0) + 1
		' The count is saved on every call, even when the answer is False.
		oINI.SaveData(sSection, INI_ITEM_COMPACTCOUNT, nCount)

		'Get if there is a "force compact" flag
		bForce = oINI.LoadData(sSection, INI_ITEM_COMPACTFORCED, False)

		'Get current db file size
		lCurSize = oFile.Length

		'Get the last DB file size
		lLastSize = oINI.LoadData(sSection, INI_ITEM_COMPACTSIZE, 0)

		' "/" is floating-point division, so there is no rounding down before the comparison.
		Return (bForce Or (lCurSize > lMaxSize) Or ((lCurSize / 6) > lLastSize))
	End Function

	'Inits the database compaction parameters & returns True if it's TIME to compact
	Public Function NeedToCompact(ByVal oINI As CIni, ByVal sPathDB As String, ByVal nSizeIncreaseTimes As Integer) As Boolean
		Dim oFile As System.IO.FileInfo
		Dim bForce As Boolean
		Dim lCurSize As Long
		Dim lLastSize As Long
		Dim lMaxSize As Long

		oFile = New System.IO.FileInfo(sPathDB)
		If oFile.Exists = False Then Exit Function

		'==

		lMaxSize = 1900000000

		'Get if there is a "force compact" flag
		bForce = oINI.LoadData(INI_SECT_COMPACT, INI_ITEM_COMPACTFORCED, False)

		'Get current db file size
		lCurSize = oFile.Length

		'Get the last DB file size
		lLastSize = oINI.LoadData(INI_SECT_COMPACT, INI_ITEM_COMPACTSIZE, 0)

		' Example: nSizeIncreaseTimes 3 with a last size of 50 MB compacts once the file passes
		' 150 MB.
		Return (bForce Or (lCurSize > lMaxSize) Or ((lCurSize / nSizeIncreaseTimes) > lLastSize))
	End Function

	'Resets the NeedToCompact() values
	Public Sub UpdateCompactedStatistics(ByVal oIni As CIni, ByVal sSection As String, ByVal sPathDB As String)
		Dim oFile As System.IO.FileInfo
		oFile = New System.IO.FileInfo(sPathDB)
		If oFile.Exists = False Then Exit Sub

		'==

		'Reset the Compact Force value
		oIni.SaveData(sSection, INI_ITEM_COMPACTFORCED, False)

		'Reset the open count
		oIni.SaveData(sSection, INI_ITEM_COMPACTCOUNT, 0)

		'Update last file size value
		oIni.SaveData(sSection, INI_ITEM_COMPACTSIZE, oFile.Length)
	End Sub

	'STOP THE APOSTROPHE!!
	Public Function SQLFixup(ByVal sStr As String) As String
		If sStr Is Nothing Then Return ""
		' Doubles each single quote, for values placed inside '...' literals. Nothing gives an
		' empty string.
		Return sStr.Replace("'", "''")
	End Function

	'===================================================================================================================================
	'There are times when we want to generate data with US format (EN-US).  We can use these functions.
	'===================================================================================================================================

	Public Function NumericToUS(ByVal fValue As Single) As String
		' Prints up to 29 decimal places with no exponent, no trailing zeros and no group
		' separator. Example: 1234.5 gives "1234.5".
		Return fValue.ToString("0.#############################", moUSCultureInfo)
	End Function

	Public Function NumericToUS(ByVal dValue As Double) As String
		Return dValue.ToString("0.#############################", moUSCultureInfo)
	End Function

	Public Function NumericToUS(ByVal nValue As Integer) As String
		Return nValue.ToString(moUSCultureInfo)
	End Function

	Public Function NumericToUS(ByVal cValue As Decimal) As String
		Return cValue.ToString(moUSCultureInfo)
	End Function

	Public Function BooleanToUS(ByVal bValue As Boolean) As String
		' Fixed text, not affected by the current culture.
		Return IIf(bValue, "True", "False")
	End Function

	'===================================================================================================================================

	Public Function StringToNumericUS(ByVal sData As String) As Single
		' NumberStyles.Any accepts group separators, currency symbols, parentheses and exponents.
		' Example: "1,234.5" gives 1234.5.
		Return CSng(Single.Parse(sData, System.Globalization.NumberStyles.Any, moUSCultureInfo))
	End Function

	Public Function StringToDoubleUS(ByVal sData As String) As Double
		Return CDbl(Double.Parse(sData, System.Globalization.NumberStyles.Any, moUSCultureInfo))
	End Function

	Public Function StringToDecimalUS(ByVal sData As String) As Decimal
		Return CDec(Decimal.Parse(sData, System.Globalization.NumberStyles.Any, moUSCultureInfo))
	End Function

	Public Function StringToIntegerUS(ByVal sData As String) As Integer
		' With NumberStyles.Any, "12.0" is accepted, but a non-zero fraction such as "12.5"
		' throws.
		Return CInt(Integer.Parse(sData, System.Globalization.NumberStyles.Any, moUSCultureInfo))
	End Function

	'Used to generate date with US format with SHORT time.
	Public Function DateFormatToUS(ByVal dDate As Date) As String
		' Output is MM/dd/yyyy HH:mm:ss with a 24-hour clock, the same fixed layout that
		' DateStringToUS reads back.
		Return Format(Month(dDate), "00") & "/" & _
			   Format(DateAndTime.Day(dDate), "00") & "/" & _
			   Format(Year(dDate), "0000") & " " & _
			   Format(Hour(dDate), "00") & ":" & _
			   Format(Minute(dDate), "00") & ":" & _
			   Format(Second(dDate), "00")
	End Function

	'Used to parse date with US format with SHORT time.
	Public Function DateStringToUS(ByVal sDate As String) As Date
		Dim nMonth As Integer
		Dim nDay As Integer
		Dim nYear As Integer
		Dim nHours As Integer
		Dim nMinutes As Integer
		Dim nSeconds As Integer

		' Mid is 1-based. Month is read at 1-2, day at 4-5 and year at 7-10. The separators are
		' not checked.
		nMonth = Integer.Parse(Mid(sDate, 1, 2))
		nDay = Integer.Parse(Mid(sDate, 4, 2))
		nYear = Integer.Parse(Mid(sDate, 7, 4))

		' Any input longer than 10 characters must carry hours, minutes and seconds at 12, 15 and
		' 18.
		If (sDate.Length > 10) Then
			nHours = Integer.Parse(Mid(sDate, 12, 2))
			nMinutes = Integer.Parse(Mid(sDate, 15, 2))
			nSeconds = Integer.Parse(Mid(sDate, 18, 2))

			Return (New Date(nYear, nMonth, nDay)).Add(New TimeSpan(nHours, nMinutes, nSeconds))
		Else
			Return (New Date(nYear, nMonth, nDay))
		End If
	End Function

	'Used to generate date with US format with FULL time (including milliseconds).
	Public Function DateFormatToUSFull(ByVal dDate As Date) As String
		Return Format(Month(dDate), "00") & "/" & _
			   Format(DateAndTime.Day(dDate), "00") & "/" & _
			   Format(Year(dDate), "0000") & " " & _
			   Format(Hour(dDate), "00") & ":" & _
			   Format(Minute(dDate), "00") & ":" & _
			   Format(Second(dDate), "00") & "." & _
			   Format(dDate.Millisecond, "000")
	End Function

	'This function formats a SqlServer time string (including milliseconds) into a date type value with US format.
	Public Function DateStringToUSFull(ByVal sDate As String) As Date
		Dim nMonth As Integer
		Dim nDay As Integer
		Dim nYear As Integer
		Dim nHours As Integer
		Dim nMinutes As Integer
		Dim nSeconds As Integer
		Dim nMilliSeconds As Integer
		Dim nPoint As Integer

		nMonth = Integer.Parse(Mid(sDate, 1, 2))
		nDay = Integer.Parse(Mid(sDate, 4, 2))
		nYear = Integer.Parse(Mid(sDate, 7, 4))

		If (sDate.Length > 10) Then
			nHours = Integer.Parse(Mid(sDate, 12, 2))
			nMinutes = Integer.Parse(Mid(sDate, 15, 2))
			nSeconds = Integer.Parse(Mid(sDate, 18, 2))
			' Searches for the point from index 19, which is past the seconds.
			nPoint = sDate.IndexOf("."c, 19)
			If nPoint > 0 Then
				' Digits after the point are read as a whole number of milliseconds. ".050" gives
				' 50 ms, but ".5" gives 5 ms.
				nMilliSeconds = Integer.Parse(sDate.Substring(nPoint + 1))
			Else
				nMilliSeconds = 0
			End If
			Return (New Date(nYear, nMonth, nDay)).Add(New TimeSpan(0, nHours, nMinutes, nSeconds, nMilliSeconds))
		Else
			Return (New Date(nYear, nMonth, nDay))
		End If
	End Function

	'Rounds a date to seconds
	Public Function RoundDateToSeconds(ByVal dDate As Date) As Date
		' Cuts off the fraction of a second without carrying it. The result's DateTimeKind is
		' Unspecified.
		Return New Date(dDate.Year, dDate.Month, dDate.Day, dDate.Hour, dDate.Minute, dDate.Second)
	End Function

	'Makes sure the table name doesn't meddle with SQL statements
	Public Function SafeTableName(ByVal sTableName As String) As String
		' Characters are only removed, never escaped, so two different names can end up the same.
		' Nothing makes this throw.
		sTableName = sTableName.Replace("'", "")
		sTableName = sTableName.Replace("""", "")
		sTableName = sTableName.Replace("[", "")
		sTableName = sTableName.Replace("]", "")
		sTableName = sTableName.Replace("|", "")
		sTableName = sTableName.Replace("`", "")
		sTableName = sTableName.Replace(".", "")
		sTableName = sTableName.Replace("!", "")			'CAREFUL WITH THIS ONE!!!!
		sTableName = sTableName.Replace(";", "")
		Return sTableName
	End Function

	Public Function ScreenForNull(ByVal oField As Object, ByVal oDefault As Object) As Object
		' Only DBNull is replaced. Nothing is passed through unchanged.
		If IsDBNull(oField) Then
			Return oDefault
		Else
			Return oField
		End If
	End Function

	'Converts a VB.NET 1.1 date from a DB field into a VB.NET date
	Public Function DateStringToNS(ByVal sNSDate As String) As Date
		Dim nYear As Integer
		Dim nMonth As Integer
		Dim nDay As Integer

		'Make sure it's at least a number
		If Char.IsDigit(sNSDate(0)) = False Then
			Return Nothing
		End If

		nYear = Integer.Parse(sNSDate.Substring(0, 4))
		nMonth = Integer.Parse(sNSDate.Substring(4, 2))
		nDay = Integer.Parse(sNSDate.Substring(6, 2))

		Return New Date(nYear, nMonth, nDay)
	End Function

	Public Sub BuildSQLColumnList(ByVal asSourceCols As String(), ByVal asDestCols As String(), ByVal asTables As String(), ByVal bSameColumns As Boolean, ByVal bTempTables As Boolean, ByRef sColumnList As String)
		Dim nCol As Integer
		Dim nTbl As Integer
		Dim asParts As String()

		' Each source column has the form Table.Column or [Table].[Column]. When bSameColumns is
		' False, asDestCols must have an entry at the same index.
		For nCol = 0 To asSourceCols.Length - 1

			'Split column key into table and column
			'==========================================
			If (asSourceCols(nCol).StartsWith("[") AndAlso asSourceCols(nCol).EndsWith("]")) Then
				'Check if the column and table is surrounded by [ ] (e.g. [Table].[Column])
				asParts = asSourceCols(nCol).Split(New String() {"].["}, StringSplitOptions.None)

				If (asParts.Length > 0) Then
					asParts(0) = asParts(0).Remove(0, 1)
					asParts(1) = asParts(1).Remove(asParts(1).Length - 1)
				End If
			Else
				asParts = asSourceCols(nCol).Split(".".ToCharArray)
			End If

			'Find given table in table list (if there, than append column name)
			'=============================================================================
			For nTbl = 0 To asTables.Length - 1
				' The comparison is case-sensitive. A table listed twice in asTables adds the
				' column twice.
				If asParts(0).CompareTo(asTables(nTbl)) = 0 Then
					If bSameColumns Then				'Same columns in source and destination lists 
						' Temp tables get the "_Temp" suffix, except tables whose name contains
						' "Symbols".
						If (bTempTables AndAlso asParts(0).Contains("Symbols")) Then
							sColumnList &= SQLFixup(asParts(0).ToString) &
											".[" & SQLFixup(asParts(1).ToString) &
											"],"
						Else
							sColumnList &= SQLFixup(asParts(0).ToString) &
											IIf(bTempTables, "_Temp", String.Empty) &
											".[" & SQLFixup(asParts(1).ToString) &
											"],"
						End If
					Else								'Different columns between source and destination lists
						sColumnList &= "[" & SQLFixup(asDestCols(nCol).ToString) & "],"
					End If
				End If
			Next
		Next

		'Remove last comma
		sColumnList = sColumnList.Substring(0, sColumnList.Length - 1)
	End Sub

	Public Sub BuildSQLColumnList(ByVal drcSelectRows As DataRowCollection, ByVal anColumnPosn As Integer(), ByVal asColumnKey As String(), ByVal bTempTables As Boolean, ByRef sColumnList As String)
		Dim nRow As Integer
		Dim nCol As Integer
		Dim sColumnName As String
		Dim drSourceRow As DataRow
		Dim bFound As Boolean

		For nCol = 0 To asColumnKey.Length - 1
			sColumnList &= " [" & asColumnKey(nCol) & "],"
		Next

		For nRow = 0 To drcSelectRows.Count - 1
			drSourceRow = drcSelectRows(nRow)

			For nCol = 0 To anColumnPosn.Length - 1
				sColumnName = CStr(drSourceRow(anColumnPosn(nCol))).Trim

				'If the column is already among the key columns, then skip this column
				'=========================================================================
				bFound = False
				For nKey As Integer = 0 To asColumnKey.Length - 1
					If String.Compare(sColumnName, asColumnKey(nKey), True) = 0 Then bFound = True
				Next

				'If not found among the key columns, then 
				'=========================================================================
				If bFound = False Then
					sColumnList &= " [" & SQLFixup(sColumnName) & "],"
				End If
			Next
		Next

		'Remove last comma
		sColumnList = sColumnList.Substring(0, sColumnList.Length - 1)
	End Sub

	Public Sub BuildSQLColumnListEx(ByVal colColumns As DataColumnCollection, ByVal asColumnKey As String(), ByRef sColumnList As String)
		Dim asColumnName As String
		Dim colColumn As DataColumn
		Dim bFound As Boolean

		For nCol As Integer = 0 To asColumnKey.Length - 1
			sColumnList &= " [" & asColumnKey(nCol) & "],"
		Next

		For nRow As Integer = 0 To colColumns.Count - 1
			colColumn = colColumns(nRow)
			asColumnName = colColumn.ColumnName

			'If the column is already among the key columns, then skip this column
			'=========================================================================
			bFound = False
			For nKey As Integer = 0 To asColumnKey.Length - 1
				If String.Compare(colColumn.ColumnName, asColumnKey(nKey), True) = 0 Then bFound = True
			Next

			'If not found among the key columns, then 
			'=========================================================================
			If bFound = False Then
				sColumnList &= " [" & SQLFixup(asColumnName) & "],"
			End If
		Next

		'Remove last comma
		sColumnList = sColumnList.Substring(0, sColumnList.Length - 1)
	End Sub

	'Build a sql order select stmt based on the tables specified
	'The table(s) added are used to feed an Order
	Public Function BuildOrderSelectQuery(ByVal asTables As String(), ByVal sColumnList As String, ByVal sFunKey As String, ByVal sFilterCondition As String, ByVal sOrderCondition As String, ByRef sOrderStmt As String) As Boolean
		' Each table is inner-joined to the one listed before it on sFunKey. Filter and order text
		' go in as given. An empty column list becomes *.
		Dim sFrom As String = String.Empty
		Dim i As Integer

		'First, add the first table.  Other tables are inner joined to this one
		If asTables.Length < 1 Then Return False
		sFrom = asTables(0)
		For i = 1 To asTables.Length - 1
			If asTables(i).Length > 0 Then
				sFrom &= " INNER JOIN " & asTables(i) & _
						 " ON " & asTables(i - 1) & _
						 "." & sFunKey & "=" & _
						 asTables(i) & "." & sFunKey
			End If
		Next

		'Build the WHERE statement if there are selection criteria
		If sColumnList.Length = 0 Then sColumnList = " * "
		sOrderStmt = "SELECT " & sColumnList & " FROM " & sFrom

		If sFilterCondition.Length > 0 Then sOrderStmt &= " WHERE " & sFilterCondition

		If sOrderCondition.Length > 0 Then sOrderStmt &= " ORDER BY " & sOrderCondition

		Return True
	End Function

	'Build a sql select stmt based on the tables specified
	'The table(s) added are used to feed a series of management classes for a user
	Public Function BuildSelectQuery(ByVal asTables As String(), ByVal asTablesLeftJoin As String(), ByVal sColumnList As String, ByVal sFunKey As String, ByVal sFilterCond As String, ByRef sSQL As String) As Boolean
		Dim sFrom As String = String.Empty
		Dim i As Integer

		'First, add the first table.  Other tables are inner joined to this one
		If asTables.Length < 1 Then Return False
		' Returns False only for an empty table list. Otherwise sSQL is always set.
		sFrom = asTables(0)
		For i = 1 To asTables.Length - 1
			If asTables(i).Length > 0 Then
				sFrom &= " INNER JOIN " & asTables(i) & _
						 " ON " & asTables(i - 1) & _
						 "." & sFunKey & "=" & _
						 asTables(i) & "." & sFunKey
			End If
		Next

		'Add last table and left joined tables
		If asTablesLeftJoin IsNot Nothing Then
			' Every left-joined table joins to the last table in asTables, not to the others.
			For i = 0 To asTablesLeftJoin.Length - 1
				If asTablesLeftJoin(i).Length > 0 Then
					sFrom &= " LEFT JOIN " & asTablesLeftJoin(i) & _
							 " ON " & asTables(asTables.Length - 1) & _
							 "." & sFunKey & "=" & _
							 asTablesLeftJoin(i) & "." & sFunKey
				End If
			Next
		End If

		'Build the WHERE statement if there are selection criteria
		If sColumnList.Length = 0 Then sColumnList = " * "
		If sFilterCond.Length > 0 Then sFilterCond = " WHERE " & sFilterCond
		sSQL = "SELECT " & sColumnList & " FROM " & sFrom & sFilterCond

		Return True
	End Function

	Public Function IsKeyColumn(ByVal sColumnName As String, ByVal asKeyList As String()) As Boolean
		Dim i As Integer
		For i = 0 To asKeyList.Length - 1
			If sColumnName.CompareTo(asKeyList(i)) = 0 Then Return True
		Next
	End Function

	'Added Description and DDefaultValue
	<CLSCompliant(False)>
	Public Sub SetDBFieldDescription(ByVal fldField As dao.Field, ByVal sDescription As String)
		Dim pProp As DAO.Property
		Dim i As Integer

		'See if there is a description property and then update it
		For i = 0 To fldField.Properties.Count - 1
			If LCase(fldField.Properties(i).Name) = "description" Then
				fldField.Properties(i).Value = sDescription
				Exit Sub
			End If
		Next

		'If there's no description property, then create it.
		pProp = fldField.CreateProperty("Description", dao.DataTypeEnum.dbText, sDescription)
		fldField.Properties.Append(pProp)

	End Sub

	<CLSCompliant(False)>
	Public Function DAOTableExists(ByVal oDB As DAO.Database, ByVal sTable As String) As Boolean
		Dim i As Integer

		' The name match is case-insensitive. TableDefs includes linked and system tables.
		For i = 0 To oDB.TableDefs.Count - 1
			If (String.Compare(oDB.TableDefs.Item(i).Name, sTable, True) = 0) Then
				Return True
			End If
		Next
	End Function

	'Changed the signature to correctly match DAO field count to VB index
	<CLSCompliant(False)>
	Public Function DAOFieldExists(ByVal oDB As DAO.Database, ByVal sTable As String, ByVal sField As String) As Boolean
		Dim i As Integer

		For i = 0 To oDB.TableDefs.Count - 1
			If StrComp(oDB.TableDefs.Item(i).Name, sTable, CompareMethod.Text) = 0 Then
				Return DAOFieldExists(oDB.TableDefs.Item(i), sField)
			End If
		Next
	End Function

	<CLSCompliant(False)>
	Public Function DAOFieldExists(ByVal oTD As DAO.TableDef, ByVal sField As String) As Boolean
		Dim i As Integer

		For i = 0 To oTD.Fields.Count - 1
			If StrComp(oTD.Fields.Item(i).Name, sField, CompareMethod.Text) = 0 Then
				Return True
			End If
		Next
	End Function

	<CLSCompliant(False)>
	Public Sub DAOCreateField(ByVal oDB As DAO.Database, ByVal sTable As String, ByVal sField As String, ByVal nType As DAO.DataTypeEnum, ByVal bRequired As Boolean, ByVal oDefaultValue As Object)
		Dim oTD As DAO.TableDef
		Dim oFld As DAO.Field

		If Not DAOTableExists(oDB, sTable) Then Exit Sub

		oTD = oDB.TableDefs.Item(sTable)
		If DAOFieldExists(oDB, sTable, sField) Then
			oTD.Fields.Delete(sField)
		End If

		oFld = oTD.CreateField(sField, nType)
		oFld.Required = bRequired
		oFld.DefaultValue = oDefaultValue
		oTD.Fields.Append(oFld)

	End Sub
	<CLSCompliant(False)>
	Public Sub CreateDBFieldText(ByVal tbTable As DAO.TableDef, ByVal sName As String, ByVal nSize As Integer, ByVal bRequired As Boolean, ByVal sDefaultValue As String)
		Dim fldField As DAO.Field

		fldField = tbTable.CreateField(sName, dao.DataTypeEnum.dbText)
		fldField.Required = bRequired
		fldField.Size = nSize
		'DefaultValue can only be set after creating the field...
		fldField.DefaultValue = sDefaultValue

		tbTable.Fields.Append(fldField)
	End Sub
	<CLSCompliant(False)>
	Public Sub CreateDBField(ByVal tbTable As DAO.TableDef, ByVal sName As String, ByVal nType As dao.DataTypeEnum, ByVal bRequired As Boolean, ByVal oDefaultValue As Object)
		Dim fldField As DAO.Field

		fldField = tbTable.CreateField(sName, nType)
		fldField.Required = bRequired
		'DefaultValue can only be set after creating the field...
		If nType = DAO.DataTypeEnum.dbDate And IsDate(oDefaultValue) Then
			fldField.DefaultValue = DateFormatToUS(CDate(oDefaultValue))
		Else
			fldField.DefaultValue = oDefaultValue
		End If

		tbTable.Fields.Append(fldField)
	End Sub

	<CLSCompliant(False)>
	Public Sub DAOCreateLinkedTable(ByVal oDB As DAO.Database, ByVal sLocalTable As String, ByVal sRemoteTable As String, ByVal sDataBasePath As String)
		Dim tbTableLink As DAO.TableDef

		If DAOTableExists(oDB, sLocalTable) Then
			oDB.TableDefs.Delete(sLocalTable)
		End If

		tbTableLink = oDB.CreateTableDef(sLocalTable)

		tbTableLink.Connect = ";DATABASE=" & sDataBasePath
		tbTableLink.SourceTableName = sRemoteTable
		oDB.TableDefs.Append(tbTableLink)

		tbTableLink = Nothing
	End Sub

	<CLSCompliant(False)>
	Public Sub DAODeleteTable(ByVal oDB As DAO.Database, ByVal sTable As String)
		If DAOTableExists(oDB, sTable) Then
			oDB.TableDefs.Delete(sTable)
		End If

	End Sub

	<CLSCompliant(False)>
	Public Function DAOCreateTable(ByVal oDB As DAO.Database, ByVal sTableName As String) As DAO.TableDef
		Dim tbTable As DAO.TableDef

		'Delete the table if it exists
		If DAOTableExists(oDB, sTableName) Then
			oDB.TableDefs.Delete(sTableName)
		End If

		'Create the table
		tbTable = oDB.CreateTableDef(sTableName)

		Return tbTable
	End Function

	<CLSCompliant(False)>
	Public Sub DAOCopyField(ByVal rsDest As dao.Recordset, ByVal rsSource As dao.Recordset, ByVal sDestField As String, ByVal sSourceField As String)
		If rsSource.Fields.Item(sSourceField).Type = DAO.DataTypeEnum.dbText Then
			Dim s As String
			' Text longer than the destination's Size is cut to fit.
			If rsSource.Fields(sSourceField).Size > rsDest.Fields(sDestField).Size Then
				s = Left(ScreenForNull(rsSource.Fields.Item(sSourceField).Value, ""), rsDest.Fields(sDestField).Size)
			Else
				s = ScreenForNull(rsSource.Fields.Item(sSourceField).Value, "")
			End If
			' Null or empty text is stored as a single space. Null in any non-text field becomes
			' 0.
			If s = "" Then s = " "
			rsDest.Fields(sDestField).Value = s
		Else
			rsDest.Fields(sDestField).Value = ScreenForNull(rsSource.Fields.Item(sSourceField).Value, 0)
		End If
    End Sub

    <CLSCompliant(False)>
    Public Sub DAOCopyFields(ByVal rsSrc As dao.Recordset, ByVal rsDst As dao.Recordset)
        Dim fldField As dao.Field
        ' Every source field must exist by name in the destination. Values are copied as they are,
        ' including Null.
        For Each fldField In rsSrc.Fields
            rsDst.Fields(fldField.Name).Value = rsSrc.Fields(fldField.Name).Value
        Next
    End Sub

    <CLSCompliant(False)>
    Public Sub DAOFieldAllowZero(ByVal ds As DAO.Database, ByVal sTableName As String, ByVal sFieldName As String, ByVal bAllowZero As Boolean)
        ds.TableDefs.Item(sTableName).Fields(sFieldName).AllowZeroLength = bAllowZero
    End Sub

    <CLSCompliant(False)>
    Public Sub CreatePrimaryKey(ByRef db As dao.Database, ByVal sTableName As String, ByRef asFields As String())
        Dim i As Integer
        Dim sSQL As String

        ' The table name is not bracketed, so it must be a plain identifier. asFields needs at
        ' least one entry, or the last index is -1 and the call throws.
        sSQL = "Alter Table " & sTableName & " Add Primary Key ("

        For i = 0 To asFields.Length - 2
            sSQL &= "[" & asFields(i) & "], "
        Next

        sSQL &= "[" & asFields(asFields.Length - 1) & "]" & ") PrimaryKey"

        db.Execute(sSQL)

    End Sub

    'moved all routines in here to avoid creating another file.

    Public Function StringScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal sDefaultValue As String) As String
        If rd.IsDBNull(nOrdinal) Then
            Return sDefaultValue
        Else
            ' The Get* readers do no conversion, so the column's type has to match the method
            ' used.
            Return rd.GetString(nOrdinal)
        End If
    End Function
    Public Function StringScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal sDefaultValue As String) As String
        Return StringScreenForNull(rd, rd.GetOrdinal(sField), sDefaultValue)
    End Function

    Public Function DateScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal dDefaultValue As Date) As Date
        If rd.IsDBNull(nOrdinal) Then
            Return dDefaultValue
        Else
            Return rd.GetDateTime(nOrdinal)
        End If
    End Function
    Public Function DateScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal dDefaultValue As Date) As Date
        Return DateScreenForNull(rd, rd.GetOrdinal(sField), dDefaultValue)
    End Function

    Public Function Int32ScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Integer) As Integer
        If rd.IsDBNull(nOrdinal) Then
            Return nDefaultValue
        Else
            Return rd.GetInt32(nOrdinal)
        End If
    End Function
    Public Function Int32ScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal nDefaultValue As Integer) As Integer
        Return Int32ScreenForNull(rd, rd.GetOrdinal(sField), nDefaultValue)
    End Function

    Public Function Int16ScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Short) As Short
        If rd.IsDBNull(nOrdinal) Then
            Return nDefaultValue
        Else
            Return rd.GetInt16(nOrdinal)
        End If
    End Function
    Public Function Int16ScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal nDefaultValue As Short) As Short
        Return Int16ScreenForNull(rd, rd.GetOrdinal(sField), nDefaultValue)
    End Function

    Public Function DoubleScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Double) As Double
        If rd.IsDBNull(nOrdinal) Then
            Return nDefaultValue
        Else
            Return rd.GetDouble(nOrdinal)
        End If
    End Function
    Public Function DoubleScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal nDefaultValue As Double) As Double
        Return DoubleScreenForNull(rd, rd.GetOrdinal(sField), nDefaultValue)
    End Function

    Public Function SingleScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Single) As Single
        If rd.IsDBNull(nOrdinal) Then
            Return nDefaultValue
        Else
            Return rd.GetFloat(nOrdinal)
        End If
    End Function
    Public Function SingleScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal nDefaultValue As Single) As Single
        Return SingleScreenForNull(rd, rd.GetOrdinal(sField), nDefaultValue)
    End Function

    Public Function DecimalScreenForNull(ByVal rd As SqlClient.SqlDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Decimal) As Decimal
        If rd.IsDBNull(nOrdinal) Then
            Return nDefaultValue
        Else
            Return rd.GetDecimal(nOrdinal)
        End If
    End Function
    Public Function DecimalScreenForNull(ByVal rd As SqlClient.SqlDataReader, ByVal sField As String, ByVal nDefaultValue As Decimal) As Decimal
        Return DecimalScreenForNull(rd, rd.GetOrdinal(sField), nDefaultValue)
    End Function

    Public Function GetVersionNumber(ByVal db As dao.Database) As String
        ' Uses the first row of the Version table, so that table must contain at least one row.
        Dim rs As DAO.Recordset = db.OpenRecordset("Version")
        Try
            Return ScreenForNull(rs.Fields("Number").Value, "")
        Finally
            rs.Close()
        End Try
    End Function

    Public Sub SetVersionNumber(ByVal db As dao.Database, ByVal sVersion As String)
        Dim rs As DAO.Recordset = db.OpenRecordset("Version")
        Try
            rs.Edit()
            rs.Fields("Number").Value = sVersion
            rs.Update()
        Finally
            rs.Close()
        End Try
    End Sub

    Public Function GetContentNumber(ByVal db As dao.Database) As Integer
        ' Returns 0 when the Version table has no Content column, or when the value is Null.
        If DAOFieldExists(db, "Version", "Content") Then
            Dim rs As DAO.Recordset = db.OpenRecordset("Version")
            Try
                Return ScreenForNull(rs.Fields("Content").Value, 0)
            Finally
                rs.Close()
            End Try
        End If

        Return 0
    End Function

End Module
