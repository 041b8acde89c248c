' Moves genetic-algorithm sample data and knowledge-base tables between this class and the Jet
' database at msPath, and each method opens its own connection. SaveDataToTable writes samples to
' a temporary CSV file and bulk-imports it. Its Rec numbers continue from the row count that
' GetDataSetSize reports, and genes beyond MAX_GENES_PER_TABLE go to numbered overflow tables that
' share the same Rec values. GetRuleDataSamples turns one stored rule into gene range conditions
' and returns the matching samples. GetDataTables loads the rule, info, grid, stats,
' disabled-gene, symbol and group tables, and CopyKBs recreates those same tables and writes them
' back.
Option Strict On
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports PelviLix
Imports PelviLix.frmPopupMsg
Imports CallaRo.modMain
Imports CallaRo.modLocalize
Imports PelviLix.CADOConnection
Imports PelviLix.modDBUtils
Imports PelviLix.modFileUtils
Imports PelviLix.modStringUtils
Imports PelviLix.modUtils

Partial Public Class CGeneticAlgorithm
	Implements System.Runtime.Serialization.ISerializable

#Region "Constants"

#End Region

#Region "Properties"

#End Region

#Region "Public Methods"

	''' <summary>
	''' Reads rule nRule for the long or short side, converts each gene's stored bin into SQL
	''' conditions on the data table, and returns the matching samples. The same query also fills
	''' dsResults. If the data table is missing, it shows a message and returns Nothing.
	''' </summary>
	Public Function GetRuleDataSamples(ByVal nRule As Integer, ByVal bLong As Boolean, ByVal anSigTypes() As Integer, ByVal bDynamic As Boolean,
									   ByVal dStartDate As Date, ByVal dEndDate As DateTime, ByRef dsResults As DataSet) As DataTable

		'++
		Dim i As Int32, nFilter As Int32, nIndex As Integer
		Dim sFilters As String
		Dim dt As DataTable
		Dim db As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
		Dim sTable As String
		Dim sGeneType As String
		'--

		sTable = msName & "_Rules-" & If(bLong, "L", "S")
		sGeneType = If(bLong, "Long", "Short")

		db.Open()

		' There is no Using block, so this early exit must close and dispose the connection
		' itself.
		If Not db.TableExists(msName + DATA_TABLE) Then
			MsgBox(TL("The sample data Is Not available. Information about the rule cannot be displayed."), MsgBoxStyle.Exclamation, TL("No samples available"))
			db.Close()
			db.Dispose()
			Return Nothing
		End If

		'Get rules table to obtain ranges
		Dim dtAux2 As DataTable
		Dim nGeneType() As CGeneticAlgorithm.enuGeneType
		Dim afGrid(,) As Single

		' The gene-type and grid arrays are indexed by the rule's own gene position (nIndex
		' below), not by the data table's gene number.
		If bLong Then
			nGeneType = Me.manTypeLong
			afGrid = Me.mafGridLong
		Else
			nGeneType = Me.manTypeShort
			afGrid = Me.mafGridShort
		End If

		sFilters = "SELECT * FROM [" & SQLFixup(sTable) & "] "
		' Date.MinValue as the start means only dEndDate bounds the rule lookup.
		Dim sWhere As String = AddWhereStatement(Date.MinValue, dEndDate, False, bLong)
		sFilters = sFilters + sWhere


		' AddWhereStatement may return an empty string, so the ID condition starts the WHERE
		' clause itself or is appended with And.
		sFilters = sFilters + If(sWhere.Length > 0, " And ", " WHERE ") + "ID=" + nRule.ToString
		dt = db.GetDataTable(sFilters, sTable)

        '--------------------------------------------

		sFilters = ""
		nIndex = 0
        ' Only genes whose signal type applies to this side take part, and nIndex counts them, so
        ' rule column Gene(nIndex+1) maps to data column Gene i. Example on the long side: if gene
        ' 1 is enuShort and gene 2 is enuBoth, gene 1 is skipped and gene 2 uses rule column Gene1
        ' and grid row 0. The rule query must return a row, because Rows(0) is read.
        For i = 1 To Me.mnNumGenes

			If anSigTypes(i) = enuSignalTypes.enuBoth Or (bLong And anSigTypes(i) = enuSignalTypes.enuLong) Or (Not bLong And anSigTypes(i) = enuSignalTypes.enuShort) Then
                nFilter = CInt(dt.Rows(0).Item("Gene" + (nIndex + 1).ToString))

                ' A value of -1 means the rule does not use this gene, so it adds no condition.
                If nFilter <> -1 Then
                    ' For a continuous gene, nFilter is a bin index. Bin k runs from
                    ' afGrid(nIndex,k-1) inclusive to afGrid(nIndex,k) exclusive, so bin 0 has no
                    ' lower bound and bin mnDiscretization-1 has no upper bound. With
                    ' mnDiscretization = 4, nFilter = 0 gives only Gene < grid(0), nFilter = 2
                    ' gives Gene >= grid(1) and Gene < grid(2), and nFilter = 3 gives only Gene >=
                    ' grid(2).
                    If nGeneType(nIndex) = CGeneticAlgorithm.enuGeneType.enuContinuous And nFilter > 0 Then
                        sFilters = sFilters + "(Gene" + i.ToString + ">="
                        sFilters = sFilters + NumericToUS(afGrid(nIndex, nFilter - 1))
                        sFilters = sFilters + ") And "
                    ElseIf Not nGeneType(nIndex) = CGeneticAlgorithm.enuGeneType.enuContinuous Then
                        ' Genes of any other type must equal the stored value exactly.
                        sFilters = sFilters + "(Gene" + i.ToString + "=" + CStr(nFilter) + ") And "
                    End If
                    If nGeneType(nIndex) = CGeneticAlgorithm.enuGeneType.enuContinuous And nFilter < Me.mnDiscretization - 1 Then
                        sFilters = sFilters + "(Gene" + i.ToString + "<"
                        sFilters = sFilters + NumericToUS(afGrid(nIndex, nFilter))
                        sFilters = sFilters + ") And "
                    End If
                End If
				nIndex += 1
            End If
		Next i
		' Drops the trailing " And " (five characters) left by the last condition.
		sFilters = sFilters.Substring(0, sFilters.Length - 5)


        'Build filter string for Data table

		sFilters = "SELECT Symbol, [Date], BarsInTrade" & sGeneType & " As BarsInTrade, Profit" & sGeneType & " As Profit, APR" & sGeneType & " As APR, " &
                   "SNR" & sGeneType & " As SNR, WildersRisk" & sGeneType & " As WildersRisk, Excursion" & sGeneType & " As Excursion " &
				   "FROM [" & msName & "_Data] WHERE ([SignalType] = 0 Or [SignalType] = " & If(bLong, "1", "2") & ") And Filter" & sGeneType & " = True And " & sFilters


		' Only with bDynamic do samples need a Date on or after dStartDate and a TargetDate for
		' this side before dEndDate. Otherwise dStartDate is unused.
		If bDynamic Then
			sFilters = sFilters & " And TargetDate" & sGeneType & " < #" & DateFormatToUS(dEndDate) & "#"
			sFilters = sFilters & " And Date >= #" & DateFormatToUS(dStartDate) & "#"
		End If

		'Get Data
		dtAux2 = db.GetDataTable(sFilters, "[" & SQLFixup(Me.msName) & "_Data]")
		' The same query runs a second time so the caller also receives the rows as a DataSet
		' through the ByRef argument.
		dsResults = db.GetDataSet(sFilters, "[" & SQLFixup(Me.msName) & "_Data]")

		' The rule table was only needed to read the rule row's gene values.
		dt.Dispose()
		db.Close()
		db.Dispose()

		Return dtAux2

	End Function

	''' <summary>
	''' Counts rows in the data table. It returns 0 when the third flag from CheckKBs is False.
	''' bGetAllSamples skips the date bounds, and enuBoth skips the signal filter. With enuLongs,
	''' only rows with SignalType 0 or 1 and FilterLong True are counted.
	''' </summary>
	Public Function GetDataSetSize(ByVal nRunFor As CGeneticAlgorithm.enuRunFor, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal bGetAllSamples As Boolean) As Integer

		Dim sSQL As String = ""
		Dim bValid As Boolean
		Dim sTable As String
		Dim db As OleDbConnection
		Dim cmd As OleDbCommand
		Dim nNumSamples As Integer
		Dim bLong As Boolean = False
		Dim bShort As Boolean = False

		CheckKBs(bLong, bShort, bValid)

		nNumSamples = 0
		If bValid Then
			sTable = msName & DATA_TABLE

			If Not bGetAllSamples Then sSQL = sSQL + AddWhereStatement(dStartDate, dEndDate, True, nRunFor = CGeneticAlgorithm.enuRunFor.enuLongs)

			If nRunFor <> CGeneticAlgorithm.enuRunFor.enuBoth Then
				' The date clause may be empty, so the signal condition either opens the WHERE
				' clause or joins it with And.
				sSQL += If(sSQL.Length > 0, " And ", " WHERE ")
				sSQL += "([SignalType] = 0 Or [SignalType] = "
				sSQL += If(nRunFor = CGeneticAlgorithm.enuRunFor.enuLongs, "1", "2")
				sSQL += ")"
				sSQL = sSQL + "And Filter" + If(nRunFor = CGeneticAlgorithm.enuRunFor.enuLongs, "Long = True ", "Short = True ")
			End If

			' The SELECT is prefixed last because the assembled conditions already start with
			' WHERE.
			sSQL = "SELECT COUNT (*) FROM [" & sTable & "] " & sSQL

			db = New OleDbConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
			db.Open()
			cmd = New OleDbCommand(sSQL, db)
			nNumSamples = CInt(cmd.ExecuteScalar)
			cmd.Dispose()
			cmd = Nothing
			db.Close()
			db.Dispose()
			db = Nothing
		End If

		GetDataSetSize = nNumSamples

	End Function

	'afData:					genes (each row represents a gene)
	'abLongFilter:			indicates whether the current sample is a long signal
	'abShortFilter:			indicates whether the current sample is a short signal
	'anLongFilterIndex:		stores the position of the sample in the long filtered table
	'anShortFilterIndex:	stores the position of the sample in the short filtered table
	Public Sub SaveDataToTable(ByVal afData(,) As Single, ByVal abLongFilter() As Boolean, ByVal abShortFilter() As Boolean,
							   ByVal anLongFilterIndex() As Integer, ByVal anShortFilterIndex() As Integer,
							   ByVal asInfo(,) As String,
							   ByVal afConstraintsLong(,) As Single, ByVal afConstraintsShort(,) As Single,
							   ByVal anSignalType() As Integer, ByVal sGroup As String)

		' Writes every sample as one row in the main data table, with its info fields, constraints
		' and the first block of genes. The remaining genes go to the numbered overflow tables.
		' Both imports go through a CSV file read by the Jet Text driver.
		Dim sCSVFile As String, sSQL As String, sFields As String, sHeader As String, sSymbol As String
		' New Rec values continue from the current total row count. With 120 existing rows, the
		' first new sample gets Rec 121.
		Dim nLastID As Integer = GetDataSetSize(CGeneticAlgorithm.enuRunFor.enuBoth, Date.MinValue, Date.MinValue, True)
		Dim nNumSamples As Integer
		' afData is indexed (gene, sample), with genes from 1 and samples from 0. UBound gives the
		' last index, so nNumSamples is the sample count minus one, and -1 means no samples.
		Dim nNumGenes As Integer = UBound(afData, 1)
		nNumSamples = UBound(afData, 2)
        Dim i As Integer, j As Integer, k As Integer

		' The file sits in the database's folder because the Text driver's Database setting points
		' there. It is overwritten for each table written.
		sCSVFile = System.IO.Path.GetDirectoryName(msPath) & "\tmpdata.csv"
		sFields = "[Rec], [Symbol], [Date], [TargetDateLong], [TargetDateShort], [BarsInTradeLong], [ProfitLong], [APRLong], [SNRLong], [ExcursionLong], [WildersRiskLong], [VBATargetLong], [BarsInTradeShort], [ProfitShort], [APRShort], [SNRShort], [ExcursionShort], [WildersRiskShort], [VBATargetShort], [SignalType], [FilterLong], [FilterShort], [FilterIndexLong], [FilterIndexShort]"

		Dim nRows As Integer, nIter As Integer
		For i = 1 To Math.Min(nNumGenes, MAX_GENES_PER_TABLE)
			sFields = sFields & ", [Gene" & CStr(i) & "]"
		Next i
		' The header is the field list without brackets or spaces, for example
		' "Rec,Symbol,Date,...". With HDR=yes, the import finds columns by these names.
		sHeader = sFields.Replace("[", "").Replace("]", "").Replace(" ", "").Trim()

		Using db As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
			db.Open()

			Using sw As New StreamWriter(sCSVFile, False)
				sw.WriteLine(sHeader)
				For j = 0 To nNumSamples
					' Column order must match sFields: Rec, the quoted symbol, the date and the
					' long and short target dates, seven long then seven short constraint rows,
					' the signal type, both filters written as True/False, and both filter
					' indexes.
					sw.Write(NumericToUS(nLastID + j + 1) & ",""" & asInfo(0, j) & """," & asInfo(1, j) & "," & asInfo(2, j) & "," & asInfo(3, j) & "," &
							 NumericToCSV(afConstraintsLong(0, j)) & "," & NumericToCSV(afConstraintsLong(1, j)) & "," & NumericToCSV(afConstraintsLong(2, j)) & "," &
							 NumericToCSV(afConstraintsLong(3, j)) & "," & NumericToCSV(afConstraintsLong(4, j)) & "," & NumericToCSV(afConstraintsLong(5, j)) & "," &
							 NumericToCSV(afConstraintsLong(6, j)) & "," &
							 NumericToCSV(afConstraintsShort(0, j)) & "," & NumericToCSV(afConstraintsShort(1, j)) & "," & NumericToCSV(afConstraintsShort(2, j)) & "," &
							 NumericToCSV(afConstraintsShort(3, j)) & "," & NumericToCSV(afConstraintsShort(4, j)) & "," & NumericToCSV(afConstraintsShort(5, j)) & "," &
							 NumericToCSV(afConstraintsShort(6, j)) & "," &
							 NumericToCSV(anSignalType(j)) & ", " & CStr(abLongFilter(j)) & ", " & CStr(abShortFilter(j)) & ", " &
							 CStr(anLongFilterIndex(j)) & ", " & CStr(anShortFilterIndex(j)))
					For k = 1 To Math.Min(nNumGenes, MAX_GENES_PER_TABLE)
						sw.Write("," & NumericToCSV(afData(k, j)))
					Next k
					sw.Write(vbCrLf)
				Next j
				sw.Flush()
			End Using

			' The Text driver exposes the CSV as a table, so a single INSERT ... SELECT loads
			' every sample at once.
			sSQL = "INSERT INTO [" & msName & "_Data] (" & sFields & ") SELECT " & sFields & " FROM [Text;Database=" & System.IO.Path.GetDirectoryName(sCSVFile) & "\;HDR=yes].[tmpdata.csv]"
			nRows = db.ExecuteNonQuery(sSQL)

			' Overflow table n holds genes (n-1)*MAX_GENES_PER_TABLE+1 through
			' n*MAX_GENES_PER_TABLE. With a limit of 100 and 250 genes, the main table holds
			' 1-100, table 2 holds 101-200 and table 3 holds 201-250, and the loop stops because
			' 250 is not greater than 300.
			nIter = 2
			Do While nNumGenes > (nIter - 1) * MAX_GENES_PER_TABLE
				sFields = "[Rec]"
				For i = (nIter - 1) * MAX_GENES_PER_TABLE + 1 To Math.Min(nNumGenes, nIter * MAX_GENES_PER_TABLE)
					sFields = sFields & ", [Gene" & CStr(i) & "]"
				Next i
				sHeader = sFields.Replace("[", "").Replace("]", "").Replace(" ", "").Trim()

				Using sw As New StreamWriter(sCSVFile, False)
					sw.WriteLine(sHeader)
					For j = 0 To nNumSamples
						' Rec repeats the main table's numbering so overflow rows line up with
						' their samples.
						sw.Write((nLastID + j + 1).ToString())
						For k = (nIter - 1) * MAX_GENES_PER_TABLE + 1 To Math.Min(nNumGenes, nIter * MAX_GENES_PER_TABLE)
							sw.Write("," & NumericToCSV(afData(k, j)))
						Next k
						sw.Write(vbCrLf)
					Next j
					sw.Flush()
				End Using

				sSQL = "INSERT INTO [" & msName & DATA_TABLE & CStr(nIter) & "] (" & sFields & ") SELECT " & sFields & " FROM [Text;Database=" & System.IO.Path.GetDirectoryName(sCSVFile) & "\;HDR=yes].[tmpdata.csv]"
				nRows = db.ExecuteNonQuery(sSQL)
				nIter += 1
			Loop

			' Only the first sample's symbol is registered. With nNumSamples = -1, no samples,
			' no symbol or group is added.
			If nNumSamples >= 0 Then
				sSymbol = asInfo(0, 0)
				If Not mlistSymbols.ContainsKey(sSymbol) Then
					' The new ID is the dictionary position at the time of the add, which is why
					' Count-1 is written after Add.
					mlistSymbols.Add(sSymbol, mlistSymbols.Count)
					sSQL = "INSERT INTO [" & msName & "_Symbols] ([ID], [Symbol]) VALUES (" & NumericToUS(mlistSymbols.Count - 1) & ", '" & SQLFixup(sSymbol) & "')"
					db.ExecuteNonQuery(sSQL)
				End If

				' The group is escaped before the lookup, so mlistGroups keys hold the escaped
				' text, while symbols are stored unescaped.
				sGroup = SQLFixup(sGroup)
				If Not mlistGroups.ContainsKey(sGroup) Then
					mlistGroups.Add(sGroup, mlistGroups.Count)
					sSQL = "INSERT INTO [" & msName & "_Groups] ([ID], [Group]) VALUES (" & NumericToUS(mlistGroups.Count - 1) & ", '" & sGroup & "')"
					db.ExecuteNonQuery(sSQL)
				End If
			End If

			db.Close()
		End Using

		goProcess.DoEvents(True)

    End Sub

	''' <summary>
	''' Formats a value for the CSV file. A value whose text has neither "." nor "," is reformatted
	''' with "0.0##########", so 5 becomes 5.0 under a culture that uses a period. The result is
	''' quoted so a decimal comma cannot split the field.
	''' </summary>
	Private Function NumericToCSV(ByVal fData As Single) As String

		Dim sData As String = fData.ToString

		If Not sData.Contains(".") AndAlso Not sData.Contains(",") Then sData = fData.ToString("0.0##########")

		Return """" & sData & """"

	End Function

    ''' <summary>
    ''' Loads the knowledge-base tables into the ByRef arguments, and each table comes back sorted
    ''' by its ID, Iteration or Gene column. An existing DataTable in a slot is disposed before it
    ''' is replaced.
    ''' </summary>
    Public Sub GetDataTables(ByRef adtRulesL() As DataTable, ByRef adtRulesS() As DataTable,
							ByRef dtInfoL As DataTable, ByRef dtInfoS As DataTable,
							ByRef dtGridL As DataTable, ByRef dtGridS As DataTable,
							ByRef dtStatsL As DataTable, ByRef dtStatsS As DataTable,
							ByRef dtDisabledGenesL As DataTable, ByRef dtDisabledGenesS As DataTable,
							ByRef dtSymbols As DataTable, ByRef dtGroups As DataTable)

		Dim db As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
		Dim bLong As Boolean, bShort As Boolean, bUnalloc As Boolean
		Dim sSQL As String
		Dim nNum As Int32

		' Only the long and short flags are used here.
		Call CheckKBs(bLong, bShort, bUnalloc)

		Call db.Open()
		If bLong Then
			nNum = 1
			Do
				' ReDim Preserve resizes the array to the current count on each pass, so the first
				' pass truncates it to one slot. The array ends with exactly one entry per rules
				' table found.
				ReDim Preserve adtRulesL(nNum - 1)
				If adtRulesL(nNum - 1) IsNot Nothing Then adtRulesL(nNum - 1).Dispose()
				' The first rules table has no suffix, and later ones add 2, 3 and so on. Loading
				' stops at the first missing number, so a gap hides any later tables.
				sSQL = "SELECT * FROM [" & msName & LONG_RULES_TABLE & If(nNum > 1, nNum.ToString, "") & "] ORDER BY ID ASC"
				adtRulesL(nNum - 1) = db.GetDataTable(sSQL, msName & LONG_RULES_TABLE & If(nNum > 1, nNum.ToString, ""))
				nNum += 1
			Loop While db.TableExists(msName & LONG_RULES_TABLE & nNum.ToString)
		End If
		If bShort Then
			nNum = 1
			Do
				ReDim Preserve adtRulesS(nNum - 1)
				If adtRulesS(nNum - 1) IsNot Nothing Then adtRulesS(nNum - 1).Dispose()
				sSQL = "SELECT * FROM [" & msName & SHORT_RULES_TABLE & If(nNum > 1, nNum.ToString, "") & "] ORDER BY ID ASC"
				adtRulesS(nNum - 1) = db.GetDataTable(sSQL, msName & SHORT_RULES_TABLE & If(nNum > 1, nNum.ToString, ""))
				nNum += 1
			Loop While db.TableExists(msName & SHORT_RULES_TABLE & nNum.ToString)
		End If

		' Each optional table is read only if it exists. Otherwise its ByRef argument keeps
		' whatever it held before.
		If db.TableExists(msName & LONG_INFO_TABLE) Then
			If dtInfoL IsNot Nothing Then dtInfoL.Dispose()
			sSQL = "SELECT * FROM [" & msName & "_Info-L] ORDER BY Iteration ASC"
			dtInfoL = db.GetDataTable(sSQL, msName & LONG_INFO_TABLE)
		End If
		If db.TableExists(msName & SHORT_INFO_TABLE) Then
			If dtInfoS IsNot Nothing Then dtInfoS.Dispose()
			sSQL = "SELECT * FROM [" & msName & "_Info-S] ORDER BY Iteration ASC"
			dtInfoS = db.GetDataTable(sSQL, msName & SHORT_INFO_TABLE)
		End If

		If db.TableExists(msName & LONG_GRID_TABLE) Then
			If dtGridL IsNot Nothing Then dtGridL.Dispose()
			sSQL = "SELECT * FROM [" & msName & "_Grid-L] ORDER BY ID ASC"
			dtGridL = db.GetDataTable(sSQL, msName & LONG_GRID_TABLE)
		End If
		If db.TableExists(msName & SHORT_GRID_TABLE) Then
			If dtGridS IsNot Nothing Then dtGridS.Dispose()
			sSQL = "SELECT * FROM [" & msName & "_Grid-S] ORDER BY ID ASC"
			dtGridS = db.GetDataTable(sSQL, msName & SHORT_GRID_TABLE)
		End If

		If db.TableExists(msName & LONG_STATS_TABLE) Then
			If dtStatsL IsNot Nothing Then dtStatsL.Dispose()
			sSQL = "SELECT * FROM [" & msName & "_Stats-L] ORDER BY Gene ASC"
			dtStatsL = db.GetDataTable(sSQL, msName & LONG_STATS_TABLE)
		End If
		If db.TableExists(msName & SHORT_STATS_TABLE) Then
			If dtStatsS IsNot Nothing Then dtStatsS.Dispose()
			sSQL = "SELECT * FROM [" & msName & "_Stats-S] ORDER BY Gene ASC"
			dtStatsS = db.GetDataTable(sSQL, msName & SHORT_STATS_TABLE)
		End If

		If db.TableExists(msName & LONG_DISABLEDGENES_TABLE) Then
			If dtDisabledGenesL IsNot Nothing Then dtDisabledGenesL.Dispose()
			sSQL = "SELECT * FROM [" & msName & "_DisabledGenes-L] ORDER BY Gene ASC"
			dtDisabledGenesL = db.GetDataTable(sSQL, msName & LONG_DISABLEDGENES_TABLE)
		End If
		If db.TableExists(msName & SHORT_DISABLEDGENES_TABLE) Then
			If dtDisabledGenesS IsNot Nothing Then dtDisabledGenesS.Dispose()
			sSQL = "SELECT * FROM [" & msName & "_DisabledGenes-S] ORDER BY Gene ASC"
			dtDisabledGenesS = db.GetDataTable(sSQL, msName & SHORT_DISABLEDGENES_TABLE)
		End If

		If db.TableExists(msName & SYMBOLS_TABLE) Then
			If dtSymbols IsNot Nothing Then dtSymbols.Dispose()
			sSQL = "SELECT * FROM [" & msName & "_Symbols] ORDER BY ID ASC"
			dtSymbols = db.GetDataTable(sSQL, msName & SYMBOLS_TABLE)
		End If

		If db.TableExists(msName & GROUPS_TABLE) Then
			If dtGroups IsNot Nothing Then dtGroups.Dispose()
			sSQL = "SELECT * FROM [" & msName & "_Groups] ORDER BY ID ASC"
			dtGroups = db.GetDataTable(sSQL, msName & GROUPS_TABLE)
		End If

		Call db.Close()
		db.Dispose()

	End Sub

	''' <summary>
	''' Recreates each knowledge-base table given, in the same set GetDataTables fills, and writes
	''' the rows back through db.Update with a SELECT on that table. An argument that is Nothing
	''' leaves its table untouched.
	''' </summary>
	Public Sub CopyKBs(ByVal adtRulesL() As DataTable, ByVal adtRulesS() As DataTable,
						ByVal dtInfoL As DataTable, ByVal dtInfoS As DataTable,
						ByVal dtGridL As DataTable, ByVal dtGridS As DataTable,
						ByVal dtStatsL As DataTable, ByVal dtStatsS As DataTable,
						ByVal dtDisabledGenesL As DataTable, ByVal dtDisabledGenesS As DataTable,
						ByVal dtSymbols As DataTable, ByVal dtGroups As DataTable, ByVal nGenesLong As Integer, ByVal nGenesShort As Integer)

		Dim sSQL As String
		Dim dtAux As DataTable = Nothing
		Dim i As Int32
		Dim db As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

		' A Nothing or empty array skips this side's rules entirely. CreateRulesTable runs once
		' before all the numbered tables are written.
		If Not adtRulesL Is Nothing AndAlso adtRulesL.Length > 0 Then
			Call CreateRulesTable(True, nGenesLong, True)
			i = 1
			Do
				' Table i is written under the same name GetDataTables reads: no suffix for the
				' first table, then the number for i > 1.
				sSQL = "SELECT * FROM [" & msName & LONG_RULES_TABLE & If(i > 1, i.ToString, "") & "] ORDER BY ID ASC"
				dtAux = CADOConnection.CopyAdd(adtRulesL(i - 1))
				Call db.Update(dtAux, sSQL)
				i += 1
			Loop While Not i > adtRulesL.Length
        End If

        ' Same as the long side, but each table is copied with .Copy before CopyAdd.
        If Not adtRulesS Is Nothing AndAlso adtRulesS.Length > 0 Then
			Call CreateRulesTable(False, nGenesShort, True)
			i = 1
			Do
				sSQL = "SELECT * FROM [" & msName & SHORT_RULES_TABLE & If(i > 1, i.ToString, "") & "] ORDER BY ID ASC"
				dtAux = CADOConnection.CopyAdd(adtRulesS(i - 1).Copy)
				Call db.Update(dtAux, sSQL)
				i += 1
			Loop While Not i > adtRulesS.Length
        End If

        ' The info, grid, stats and disabled-gene tables are each created for their side before
        ' their rows are written.
        If Not dtInfoL Is Nothing Then
			Call CreateInfoTable(True)
			sSQL = "SELECT * FROM [" & msName & "_Info-L] ORDER BY Iteration ASC"
			dtAux = CADOConnection.CopyAdd(dtInfoL)
			Call db.Update(dtAux, sSQL)
		End If
		If Not dtInfoS Is Nothing Then
			Call CreateInfoTable(False)
			sSQL = "SELECT * FROM [" & msName & "_Info-S] ORDER BY Iteration ASC"
			dtAux = CADOConnection.CopyAdd(dtInfoS)
			Call db.Update(dtAux, sSQL)
		End If

		If Not dtGridL Is Nothing Then
			Call CreateGridTable(True)
			sSQL = "SELECT * FROM [" & msName & "_Grid-L] ORDER BY ID ASC"
			dtAux = CADOConnection.CopyAdd(dtGridL)
			Call db.Update(dtAux, sSQL)
		End If
		If Not dtGridS Is Nothing Then
			Call CreateGridTable(False)
			sSQL = "SELECT * FROM [" & msName & "_Grid-S] ORDER BY ID ASC"
			dtAux = CADOConnection.CopyAdd(dtGridS)
			Call db.Update(dtAux, sSQL)
		End If

		If Not dtStatsL Is Nothing Then
			Call CreateStatsTable(True)
			sSQL = "SELECT * FROM [" & msName & "_Stats-L] ORDER BY Gene ASC"
			dtAux = CADOConnection.CopyAdd(dtStatsL)
			Call db.Update(dtAux, sSQL)
		End If
		If Not dtStatsS Is Nothing Then
			Call CreateStatsTable(False)
			sSQL = "SELECT * FROM [" & msName & "_Stats-S] ORDER BY Gene ASC"
			dtAux = CADOConnection.CopyAdd(dtStatsS)
			Call db.Update(dtAux, sSQL)
		End If

		If Not dtDisabledGenesL Is Nothing Then
			Call CreateDisabledGenesTable(True)
			sSQL = "SELECT * FROM [" & msName & "_DisabledGenes-L] ORDER BY Gene ASC"
			dtAux = CADOConnection.CopyAdd(dtDisabledGenesL)
			Call db.Update(dtAux, sSQL)
		End If
		If Not dtDisabledGenesS Is Nothing Then
			Call CreateDisabledGenesTable(False)
			sSQL = "SELECT * FROM [" & msName & "_DisabledGenes-S] ORDER BY Gene ASC"
			dtAux = CADOConnection.CopyAdd(dtDisabledGenesS)
			Call db.Update(dtAux, sSQL)
		End If

		' Symbols and groups have a single table each, not one per side.
		If Not dtSymbols Is Nothing Then
			Call CreateSymbolsTable()
			sSQL = "SELECT * FROM [" & msName & "_Symbols] ORDER BY ID ASC"
			dtAux = CADOConnection.CopyAdd(dtSymbols)
			Call db.Update(dtAux, sSQL)
		End If

		If Not dtGroups Is Nothing Then
			Call CreateGroupsTable()
			sSQL = "SELECT * FROM [" & msName & "_Groups] ORDER BY ID ASC"
			dtAux = CADOConnection.CopyAdd(dtGroups)
			Call db.Update(dtAux, sSQL)
		End If

		If Not dtAux Is Nothing Then
			dtAux.Dispose()
			dtAux = Nothing
		End If

		Call db.Dispose()

	End Sub

#End Region


End Class
