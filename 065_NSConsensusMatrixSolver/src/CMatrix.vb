' Holds, for one block ID, a coefficient per input and bin (the matrix), the upper bin boundaries
' per input (the grid), an output grid of 101 evenly spaced target levels, and per-bin statistics.
' It persists them as long-side and short-side tables in the database at Path. The methods depend
' on shared state in a fixed order. GetDataSet loads samples and ResizeDataSet may subsample them.
' CreateGrid builds boundaries, statistics and the output grid. PerformTraining seeds and evolves
' candidate matrices inside that output grid, or copies bin averages when DataMining is set.
' SaveMatrix writes the results, and RunFuzzyLogic scores a sample by averaging the coefficients
' of the bins its active inputs fall in. Binning everywhere relies on SetBinArray having run with
' the current Inputs and NumBins.
Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization
Imports System.Math

Imports PelviLix
Imports PelviLix.modUtility
Imports PelviLix.modDBUtils
Imports PelviLix.modMiningUtils
Imports CallaRo
Imports CallaRo.modMain
Imports CallaRo.modLocalize
Imports EvmeRen

''' <summary>
''' Serialization is custom. The protected constructor and GetObjectData carry only a subset of the
''' fields: matrix, grid, Perf flags, certainty history and the run settings. Bin counts, the output
''' grid, variable statistics, the path and the population settings are not serialized. They come
''' back at their defaults after deserialization and must be set again before binning, scoring or
''' database work.
''' </summary>
<Serializable> Public Class CMatrix
	Implements ISerializable

	''' <summary>
	''' Chooses which sides are handled. GetNetArrays skips the long statistics table when this is
	''' enuShort and the short one when it is enuLong, while enuBoth reads both.
	''' </summary>
	Public Enum enuTrainFor
		enuBoth = 0
		enuLong = 1
		enuShort = 2
		' Other names of the members, as 100's consensus block writes them
		enuTrainForLongOnly = enuLong
		enuTrainForShortOnly = enuShort
	End Enum

	''' <summary>
	''' Several names share one numeric value, so comparing or converting by number treats aliases
	''' such as enuProfitPct and ProfitPerTrade as the same member.
	''' </summary>
	Public Enum enuTargetType
		enuProfit = 0
		enuAPR = 1
		enuDirection = 2
		enuSignalToNoise = 3
		enuExcursion = 4
		enuWildersRisk = 5
		enuOmniLanguageFormula = 6
		' Other names of the members, as 100's consensus block (CalculateTargetPerRecord) and its probe form write them
		enuProfitPct = enuProfit
		enuProfitGreaterThanZero = enuDirection
		enuSignalToNoiseRatio = enuSignalToNoise
		enuWildersRiskToRewardect = enuWildersRisk
		enuTargetVBA = enuOmniLanguageFormula
		ProfitPerTrade = enuProfit
		APR = enuAPR
		Direction = enuDirection
		SignalToNoise = enuSignalToNoise
		Excursion = enuExcursion
		Wilders = enuWildersRisk
		OmniLanguage = enuOmniLanguageFormula
	End Enum

	''' <summary>
	''' Table names are the block's unique ID followed by one of these suffixes, for example ID
	''' "ABC" with the long matrix gives "ABC_Matrix-L". Per-input statistics tables are named
	''' differently, as ID &amp; "_Stats" &amp; n &amp; "-L" or "-S", with n counting inputs from 1.
	''' </summary>
	Public Const LONG_DATA_TABLE As String = "_Data-L"
	Public Const SHORT_DATA_TABLE As String = "_Data-S"
	Public Const LONG_MATRIX_TABLE As String = "_Matrix-L"
	Public Const SHORT_MATRIX_TABLE As String = "_Matrix-S"
	Public Const LONG_GRID_TABLE As String = "_Grid-L"
	Public Const SHORT_GRID_TABLE As String = "_Grid-S"
	Public Const LONG_OUTPUT_GRID_TABLE As String = "_OutputGrid-L"
	Public Const SHORT_OUTPUT_GRID_TABLE As String = "_OutputGrid-S"
	Public Const LONG_INFO_TABLE As String = "_Certainty-L"
	Public Const SHORT_INFO_TABLE As String = "_Certainty-S"

	''' <summary>
	''' Number of steps in the output grid. Arrays sized with it hold GRID_POINTS + 1 levels
	''' (indices 0 to 100), and RescaleScore returns an interval number in 0..100. The same constant
	''' is also passed as the final 100 in progress messages.
	''' </summary>
	Public Const GRID_POINTS As Integer = 100

	''' <summary>
	''' Connection string prefix. Every connection opened by this class appends a database path
	''' after the closing Data Source=, either msPath or the sPath argument of the shared and info
	''' methods.
	''' </summary>
	Private Const DB_PROVIDER_STRING As String = "Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source="

	''' <summary>
	''' Raised once per generation by PerformTraining with the generation number and the whole
	''' certainty array, which is filled up to that index.
	''' </summary>
	Public Event Run(ByVal lCurrentRecord As Integer, ByVal afError() As Single)
	''' <summary>
	''' Progress reporting: the first argument is a status line (empty in several loaders) and the
	''' second a percentage formatted with two decimals.
	''' </summary>
	Public Event Message(ByVal sMessage1 As String, ByVal sMessage2 As String)

	''' <summary>
	''' Settings set through the public properties. mnNumBins is the bin count used for ordinary
	''' inputs. The genetic population holds mnPopulation + mnSurvivors candidates, and
	''' mnMutationRate is a chance in percent per bred candidate.
	''' </summary>
	Private mnNumInputs As Short
	Private mnNumBins As Short
	Private mnPopulation As Integer
	Private mnSurvivors As Short
	Private mnMutationRate As Short
	Private mnNumEpochs As Integer
	Private mnConvergenceStop As Integer
	Private mnMaxSamples As Integer
	Private mnWarmUp As Integer

	''' <summary>
	''' Coefficient per input (row) and bin (column), always mnMaxBins wide, so inputs with fewer
	''' bins leave trailing columns unused. A matrix counts as loaded only by being non-Nothing,
	''' which GetCoefficient, RunFuzzyLogic, GetScores and SaveMatrixData test.
	''' </summary>
	Private mafMatrix(,) As Single
	''' <summary>
	''' Boundaries per input: bin b covers (mafGrid(i, b-1), mafGrid(i, b)], the first bin is open
	''' below and the last open above. FindBin therefore reads at most manBins(i) - 1 entries of a
	''' row. For example, boundaries 1 and 3 give bins (-inf, 1], (1, 3] and (3, +inf).
	''' </summary>
	Private mafGrid(,) As Single
	''' <summary>
	''' Bin count per input, set only by SetBinArray from the input types, and not serialized.
	''' </summary>
	Private manBins() As Short
	''' <summary>
	''' SetBinArray only raises mnMaxBins and mnGridPoints through Max and nothing lowers them. They
	''' keep the largest values seen since the object was created, and the array sizes and table
	''' widths follow them.
	''' </summary>
	Private mnMaxBins As Short
	Private mnGridPoints As Short
	''' <summary>
	''' Target levels 0..GRID_POINTS, rising from the smallest to the largest bin average.
	''' CreateGrid builds them, and PerformTraining, Evolve and RescaleScore read them, so they must
	''' exist before training or rescaling.
	''' </summary>
	Private mafOutputGrid() As Single
	''' <summary>
	''' Per input, True when the grid was cut from sorted data (ordinary inputs) and False for type
	''' 1 or 2 inputs with fixed boundaries. Stored as the Perf column of the grid table.
	''' </summary>
	Private mabPerf() As Boolean
	''' <summary>
	''' Best fitness per generation, indexed by generation from 1 to mnLastEpoch, with slot 0
	''' unused. SaveMatrixData writes exactly that range.
	''' </summary>
	Private mafCertainty() As Single
	Private mnLastEpoch As Integer

	Private msPath As String

	''' <summary>
	''' Cancellation flag set through Quit. Long loops test it between steps and return early,
	''' leaving arrays partly filled.
	''' </summary>
	Private mbQuit As Boolean
	Private mnTrainFor As enuTrainFor

	Private mbAutomatic As Boolean
	Private mbDataMining As Boolean
	Private mbBackTest As Boolean
	Private mnBarsPriorTo As Integer
	Private mdLastDate As Date
	''' <summary>
	''' In global mode one matrix covers all symbols and tables have no Symbol column. Otherwise
	''' every query is filtered by symbol and every table key is the first column plus SYMBOL. The
	''' flag must match the mode the tables were created in.
	''' </summary>
	Private mbGlobal As Boolean
	Private mbManual As Boolean

	''' <summary>
	''' Per-input bin statistics, one slot per bin in each array. They are filled by CreateGrid or
	''' LoadMatrixStatistics, completed by CalculateStatistics, and read by GetScores, data-mining
	''' training and SaveMatrixData.
	''' </summary>
	Public matVariableStats() As tVariableStatistics

	Public Sub New()
		MyBase.New
	End Sub

	''' <summary>
	''' Reads back exactly the keys written by GetObjectData, with the same types. Adding a field to
	''' one method without the other makes the GetValue call fail.
	''' </summary>
	Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
		mafMatrix = CType(oData.GetValue("mafMatrix", GetType(Single(,))), Single(,))
		mnNumInputs = CType(oData.GetValue("mnNumInputs", GetType(Short)), Short)
		mnNumBins = CType(oData.GetValue("mnNumBins", GetType(Short)), Short)
		mnMaxSamples = CType(oData.GetValue("mnMaxSamples", GetType(Integer)), Integer)
		
		mabPerf = CType(oData.GetValue("mabPerf", GetType(Boolean())), Boolean())
		mafGrid = CType(oData.GetValue("mafGrid", GetType(Single(,))), Single(,))
		mafCertainty = CType(oData.GetValue("mafCertainty", GetType(Single())), Single())
		mnLastEpoch = CType(oData.GetValue("mnLastEpoch", GetType(Integer)), Integer)
		
		mbGlobal = CType(oData.GetValue("mbGlobal", GetType(Boolean)), Boolean)
		mdLastDate = CType(oData.GetValue("mdLastDate", GetType(Date)), Date)
		mnBarsPriorTo = CType(oData.GetValue("mnBarsPriorTo", GetType(Integer)), Integer)
		mbBackTest = CType(oData.GetValue("mbBackTest", GetType(Boolean)), Boolean)
		mbAutomatic = CType(oData.GetValue("mbAutomatic", GetType(Boolean)), Boolean)
		' The enum was stored as Integer, so it is read as Integer and converted back to
		' enuTrainFor.
		mnTrainFor = CType(oData.GetValue("mnTrainFor", GetType(Integer)), enuTrainFor)
		mnNumEpochs = CType(oData.GetValue("mnNumEpochs", GetType(Integer)), Integer)
		mnConvergenceStop = CType(oData.GetValue("mnConvergenceStop", GetType(Integer)), Integer)
		mbDataMining = CType(oData.GetValue("mbDataMining", GetType(Boolean)), Boolean)
	End Sub

	''' <summary>
	''' Writes the state that the protected constructor restores. The attribute demands
	''' serialization-formatter permission from callers.
	''' </summary>
	<System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
	Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
		oData.AddValue("mafMatrix", mafMatrix, GetType(Single(,)))
		oData.AddValue("mnNumInputs", mnNumInputs, GetType(Short))
		oData.AddValue("mnNumBins", mnNumBins, GetType(Short))
		oData.AddValue("mnMaxSamples", mnMaxSamples, GetType(Integer))
		
		oData.AddValue("mabPerf", mabPerf, GetType(Boolean()))
		oData.AddValue("mafGrid", mafGrid, GetType(Single(,)))
		oData.AddValue("mafCertainty", mafCertainty, GetType(Single()))
		oData.AddValue("mnLastEpoch", mnLastEpoch, GetType(Integer))
		
		oData.AddValue("mbGlobal", mbGlobal, GetType(Boolean))
		oData.AddValue("mdLastDate", mdLastDate, GetType(Date))
		oData.AddValue("mnBarsPriorTo", mnBarsPriorTo, GetType(Integer))
		oData.AddValue("mbBackTest", mbBackTest, GetType(Boolean))
		oData.AddValue("mbAutomatic", mbAutomatic, GetType(Boolean))
		oData.AddValue("mnTrainFor", mnTrainFor, GetType(Integer))
		oData.AddValue("mnNumEpochs", mnNumEpochs, GetType(Integer))
		oData.AddValue("mnConvergenceStop", mnConvergenceStop, GetType(Integer))
		oData.AddValue("mbDataMining", mbDataMining, GetType(Boolean))
	End Sub

	''' <summary>
	''' Clearing the matrix and grid is how load failures are reported to later calls:
	''' GetCoefficient returns 0, and GetMatrixRange returns False while either is Nothing.
	''' </summary>
	Public Sub ResetMatrix()
		mafGrid = Nothing
		mafMatrix = Nothing
	End Sub

	''' <summary>
	''' Reads the matrix, grid and output-grid tables of one side in ID order and returns False at
	''' the first one that is missing or empty. The certainty table is read in Epoch order but its
	''' absence does not fail the load. Statistics tables are read for _Stats1, _Stats2 and so on
	''' while they exist, growing adtStats by one each time. No symbol filter is applied here; the
	''' DataTable overload of LoadMatrix filters the rows.
	''' </summary>
	Public Function LoadDataTables(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String, ByRef dtDataMatrix As DataTable, _
	ByRef dtDataGrid As DataTable, ByRef dtDataOutputGrid As DataTable, ByRef dtInfo As DataTable, ByRef adtStats() As DataTable) As Boolean
		Dim sTable As String
		Dim nIndex As Integer

		sTable = sUniqueID & IIf(bLong, LONG_MATRIX_TABLE, SHORT_MATRIX_TABLE)

		If Not GetDataTable(oConn, sTable, "ID", dtDataMatrix) Then Return False

		sTable = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

		If Not GetDataTable(oConn, sTable, "ID", dtDataGrid) Then Return False

		sTable = sUniqueID & IIf(bLong, LONG_OUTPUT_GRID_TABLE, SHORT_OUTPUT_GRID_TABLE)

		If Not GetDataTable(oConn, sTable, "ID", dtDataOutputGrid) Then Return False

		sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
		' The result is ignored: dtInfo stays Nothing when the certainty table is absent or empty.
		GetDataTable(oConn, sTable, "Epoch", dtInfo)

		Do
			' Arithmetic binds tighter than &, so nIndex + 1 is added before concatenation. nIndex
			' 0 gives ID & "_Stats1-L".
			sTable = sUniqueID & "_Stats" & nIndex + 1 & IIf(bLong, "-L", "-S")
			If Not oConn.TableExists(sTable) Then Exit Do

			ReDim Preserve adtStats(nIndex)
			GetDataTable(oConn, sTable, "Bin", adtStats(nIndex))

			nIndex += 1
		Loop

		Return True
	End Function
	
	''' <summary>
	''' Fills the matrix, grid, Perf flags and output grid from tables read by LoadDataTables.
	''' Outside global mode it keeps only rows whose Symbol matches. Kept rows are packed from index
	''' 0 in table order, and each table restarts its counter. The result is True only when all
	''' three tables supplied at least one kept row. SetBinArray runs first because the array sizes
	''' depend on mnMaxBins and mnGridPoints.
	''' </summary>
	Public Function LoadMatrix(ByVal dtDataWih As DataTable, ByVal dtDataGrid As DataTable, ByVal dtDataOutputGrid As DataTable, ByVal sSymbol As String, ByVal anInputTypes() As Integer) As Boolean
		Dim nInput As Integer
		Dim nBin As Integer
		Dim nValidInput As Integer
		Dim bValid As Boolean
		Dim bExists As Boolean

		' 101 slots, matching the GRID_POINTS + 1 rows that SaveMatrixData writes to the
		' output-grid table.
		ReDim mafOutputGrid(100)
		ReDim mabPerf(mnNumInputs - 1)

		SetBinArray(anInputTypes)

		ReDim mafMatrix(mnNumInputs - 1, mnMaxBins - 1)
		ReDim mafGrid(mnNumInputs - 1, mnGridPoints - 1)

		For nInput = 0 To dtDataWih.Rows.Count - 1
			bValid = True

			If Not mbGlobal Then
				' The stored symbol goes through SQLFixup before comparison, the same function
				' applied to symbols placed into SQL text by AddNecessaryFields and
				' AddWhereStatement.
				bValid = sSymbol = SQLFixup(dtDataWih.Rows(nInput).Item("Symbol"))
			End If

			If bValid Then
				For nBin = 0 To mnMaxBins - 1
					' Columns H0..H(mnMaxBins - 1) follow the layout of CreateMatrixTable. The
					' row's Object value converts implicitly to Single because Option Strict is
					' off.
					mafMatrix(nValidInput, nBin) = dtDataWih.Rows(nInput).Item("H" & nBin)
				Next nBin
				nValidInput += 1
			End If
		Next nInput
		' bExists becomes True only if this table had a kept row, and the later tables are ANDed
		' in. The counter is reset because each table packs its own rows from index 0.
		bExists = nValidInput > 0
		nValidInput = 0 

		For nInput = 0 To dtDataGrid.Rows.Count - 1
			bValid = True

			If Not mbGlobal Then
				bValid = sSymbol = SQLFixup(dtDataGrid.Rows(nInput).Item("Symbol"))
			End If

			If bValid Then
				' Perf is stored as a BIT column and read through CInt, so any nonzero value
				' becomes True.
				mabPerf(nValidInput) = CInt(dtDataGrid.Rows(nInput).Item("Perf")) <> 0
				For nBin = 0 To mnGridPoints - 1
					mafGrid(nValidInput, nBin) = dtDataGrid.Rows(nInput).Item("Bound" & nBin)
				Next nBin
				nValidInput += 1
			End If
		Next nInput
		bExists = bExists And nValidInput > 0
		nValidInput = 0 

		For nInput = 0 To dtDataOutputGrid.Rows.Count - 1
			bValid = True

			If Not mbGlobal Then
				bValid = sSymbol = SQLFixup(dtDataOutputGrid.Rows(nInput).Item("Symbol"))
			End If

			If bValid Then
				mafOutputGrid(nValidInput) = dtDataOutputGrid.Rows(nInput).Item("Value")
				nValidInput += 1
			End If
		Next nInput
		bExists = bExists And nValidInput > 0

		Return bExists
	End Function
	
	''' <summary>
	''' Opens its own connection and returns False, with the matrix cleared, when the side has no
	''' certainty table. Outside global mode it also fails when the symbol is not among the trained
	''' ones. Otherwise it reads the matrix rows in ID order and the certainty history in descending
	''' Epoch order. It does not read the grid or output grid; LoadMatrixStatistics does that.
	''' </summary>
	Public Function LoadMatrix(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String) As Boolean
		Dim nInput As Integer
		Dim nBin As Integer

		Dim sSQL As String
		Dim bLongNet As Boolean
		Dim bShortNet As Boolean
		Dim sTable As String
		Dim dtData As DataTable
		Dim bSuccess As Boolean
		Dim oConn As CADOConnection

		oConn = New CADOConnection(DB_PROVIDER_STRING & msPath)

		oConn.Open()

		' Existence is judged by the certainty table names. bSuccess set to True here leads to the
		' early False return below rather than to success.
		CheckMatrixExistance(oConn, sUniqueID, bLongNet, bShortNet)
		If Not IIf(bLong, bLongNet, bShortNet) Then
			bSuccess = True
		End If

		If Not mbGlobal Then
			' IsTrainedSymbol looks up symbols in the first statistics table of each side, so a
			' symbol counts as trained only if statistics were saved for it.
			If Not IsTrainedSymbol(oConn, sUniqueID, sSymbol) Then
				bSuccess = True
			End If
		End If

		If bSuccess Then
			ResetMatrix()
			oConn.Close()
			oConn.Dispose()
			Return False
		End If

		Try

			sTable = sUniqueID & IIf(bLong, LONG_MATRIX_TABLE, SHORT_MATRIX_TABLE)

			' AddWhereStatement adds the symbol filter only outside global mode.
			sSQL = "SELECT * FROM [" & sTable & "]"
			sSQL &= AddWhereStatement(sSymbol)
			sSQL &= " ORDER BY ID ASC"
			dtData = oConn.GetDataTable(sSQL, sTable)
			If dtData Is Nothing OrElse dtData.Rows.Count = 0 Then
				ResetMatrix()
				If dtData IsNot Nothing Then dtData.Dispose()
				dtData = Nothing
				oConn.Close()
				oConn.Dispose()
				Return False
			End If

			' Sizes come from mnMaxBins and mnGridPoints, which are only set by SetBinArray, so
			' that call must come before this load.
			ReDim mafMatrix(mnNumInputs - 1, mnMaxBins - 1)
			ReDim mafGrid(mnNumInputs - 1, mnGridPoints - 1)
			ReDim mabPerf(mnNumInputs - 1)
			ReDim mafOutputGrid(100)

			For nInput = 0 To dtData.Rows.Count - 1
				For nBin = 0 To mnMaxBins - 1
					mafMatrix(nInput, nBin) = dtData.Rows(nInput).Item("H" & nBin)
				Next nBin
			Next nInput
			dtData.Dispose()
			dtData = Nothing

			sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

			sSQL = "SELECT * FROM [" & sTable & "]"
			sSQL &= AddWhereStatement(sSymbol)
			sSQL &= " ORDER BY Epoch DESC"

			' -1 stands for no certainty rows. ReDim mafCertainty(-1) then yields an empty array.
			mnLastEpoch = -1
			dtData = oConn.GetDataTable(sSQL, sTable)
			If dtData Is Nothing Then
				oConn.Close()
				oConn.Dispose()
				Return False
			End If
			If dtData.Rows.Count > 0 Then
				' Rows arrive in descending Epoch order, so the first row has the highest epoch
				' and sizes the array. Each row is then stored at its own epoch number; for
				' example, epochs 1..40 give an array of 41 entries with slot 0 left at 0.
				mnLastEpoch = dtData.Rows(0).Item("Epoch")
			End If
			ReDim mafCertainty(mnLastEpoch)
			For nInput = 0 To dtData.Rows.Count - 1
				mafCertainty(dtData.Rows(nInput).Item("Epoch")) = dtData.Rows(nInput).Item("Certainty")
			Next nInput
			dtData.Dispose()
			dtData = Nothing
		Catch
			' Any failure in the queries or value conversions clears the matrix and grid and
			' reports False.
			ResetMatrix()
			oConn.Close()
			oConn.Dispose()
			Return False
		End Try

		oConn.Close()
		oConn.Dispose()

		Return True
	End Function

	''' <summary>
	''' Loads, for one side, the grid with its Perf flags, then the output grid, then one statistics
	''' table per input, attempting each stage only if the previous one produced data. Bin bounds in
	''' the statistics are rebuilt from the grid, with the first bin open below and the last open
	''' above. On failure the matrix and grid are cleared and False is returned, while mabPerf and
	''' mafOutputGrid may keep whatever was already read.
	''' </summary>
	Public Function LoadMatrixStatistics(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String) As Boolean
		Dim nInput As Integer
		Dim nBin As Integer
		Dim nCounter As Integer

		Dim sSQL As String
		Dim sTable As String
		Dim dtData As DataTable
		Dim nBins As Integer
		Dim bData As Boolean
		Dim oConn As CADOConnection

		oConn = New CADOConnection(DB_PROVIDER_STRING & msPath)
		oConn.Open()

		Try
			sTable = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

			bData = oConn.TableExists(sTable)

			If bData Then
				sSQL = "SELECT * FROM [" & sTable & "]"
				sSQL &= AddWhereStatement(sSymbol)
				sSQL &= " ORDER BY ID ASC"
				dtData = oConn.GetDataTable(sSQL, sTable)
				If dtData Is Nothing Then
					bData = False
				End If

				If bData Then

					' Sized by mnNumInputs and mnGridPoints, so SetBinArray must already have run
					' with the current input types.
					ReDim mabPerf(mnNumInputs - 1)
					ReDim mafGrid(mnNumInputs - 1, mnGridPoints - 1)

					For nInput = 0 To dtData.Rows.Count - 1
						mabPerf(nInput) = CInt(dtData.Rows(nInput).Item("Perf")) <> 0
						For nBin = 0 To mnGridPoints - 1
							mafGrid(nInput, nBin) = dtData.Rows(nInput).Item("Bound" & nBin)
						Next nBin
					Next nInput
					dtData.Dispose()
					dtData = Nothing
				End If
			End If


			sTable = sUniqueID & IIf(bLong, LONG_OUTPUT_GRID_TABLE, SHORT_OUTPUT_GRID_TABLE)

			' AndAlso skips the existence check when the grid stage already failed, so a missing
			' grid also skips the output grid.
			bData = bData AndAlso oConn.TableExists(sTable)

			If bData Then
				sSQL = "SELECT * FROM [" & sTable & "]"
				sSQL &= AddWhereStatement(sSymbol)
				sSQL &= " ORDER BY ID ASC"
				dtData = oConn.GetDataTable(sSQL, sTable)
				If dtData Is Nothing Then
					bData = False
				End If

				If bData Then

					ReDim mafOutputGrid(GRID_POINTS)

					For nInput = 0 To dtData.Rows.Count - 1
						mafOutputGrid(nInput) = dtData.Rows(nInput).Item("Value")
					Next nInput
					dtData.Dispose()
					dtData = Nothing
				End If
			End If

			' Allocated even when earlier stages failed. The loop below then exits on its first
			' pass, leaving every entry without arrays.
			ReDim matVariableStats(mnNumInputs - 1)

			For nInput = 0 To mnNumInputs - 1
				If Not bData Then Exit For

				sTable = sUniqueID & "_Stats" & nInput + 1 & IIf(bLong, "-L", "-S")

				' A missing statistics table ends the loop without changing bData. The entries for
				' later inputs then keep no arrays while the method can still return True.
				If Not oConn.TableExists(sTable) Then Exit For

				sSQL = "SELECT * FROM [" & sTable & "]"
				sSQL &= AddWhereStatement(sSymbol)
				sSQL &= " ORDER BY BIN ASC"
				dtData = oConn.GetDataTable(sSQL, sTable)
				If dtData Is Nothing OrElse dtData.Rows.Count = 0 Then
					bData = False
					Exit For
				End If

				' The bin count is the number of rows present for this input and symbol, so the
				' arrays are only as long as the table.
				nBins = dtData.Rows.Count

				ReDim matVariableStats(nInput).afAvg(nBins - 1)
				ReDim matVariableStats(nInput).afBinHigh(nBins - 1)
				ReDim matVariableStats(nInput).afBinLow(nBins - 1)
				ReDim matVariableStats(nInput).afMax(nBins - 1)
				ReDim matVariableStats(nInput).afMin(nBins - 1)
				ReDim matVariableStats(nInput).afMedian(nBins - 1)
				ReDim matVariableStats(nInput).afQuartileDown(nBins - 1)
				ReDim matVariableStats(nInput).afQuartileUp(nBins - 1)
				ReDim matVariableStats(nInput).afStDev(nBins - 1)
				ReDim matVariableStats(nInput).anSamples(nBins - 1)

				For nBin = 0 To nBins - 1
					matVariableStats(nInput).anSamples(nBin) = dtData.Rows(nBin).Item("Samples")
					' Bins with no samples keep zeros for every value, including their bounds.
					If matVariableStats(nInput).anSamples(nBin) > 0 Then
						matVariableStats(nInput).afAvg(nBin) = dtData.Rows(nBin).Item("AvgTarget")
						If nBin = nBins - 1 Then
							matVariableStats(nInput).afBinHigh(nBin) = Single.PositiveInfinity
						Else
							matVariableStats(nInput).afBinHigh(nBin) = mafGrid(nInput, nBin)
						End If
						If nBin = 0 Then
							matVariableStats(nInput).afBinLow(nBin) = Single.NegativeInfinity
						Else
							matVariableStats(nInput).afBinLow(nBin) = mafGrid(nInput, nBin - 1)
						End If
						matVariableStats(nInput).afMax(nBin) = dtData.Rows(nBin).Item("Max")
						matVariableStats(nInput).afMin(nBin) = dtData.Rows(nBin).Item("Min")
						' Median is read only when the column exists, so tables without it still
						' load.
						If dtData.Columns.Contains("Median") Then
							matVariableStats(nInput).afMedian(nBin) = dtData.Rows(nBin).Item("Median")
						End If
						matVariableStats(nInput).afQuartileDown(nBin) = dtData.Rows(nBin).Item("LowerQuartile")
						matVariableStats(nInput).afQuartileUp(nBin) = dtData.Rows(nBin).Item("UpperQuartile")
						matVariableStats(nInput).afStDev(nBin) = dtData.Rows(nBin).Item("StDeviation")
					End If
				Next nBin
			Next nInput

			If Not bData Then
				ResetMatrix()
			End If

			If dtData IsNot Nothing Then
				dtData.Dispose()
				dtData = Nothing
			End If
		Catch
			bData = False
			ResetMatrix()
		End Try

		oConn.Close()
		oConn.Dispose()

		Return bData
	End Function

	''' <summary>
	''' Gives the smallest and largest coefficient of matrix row n - 1 after rescaling to 0..100.
	''' fMin starts at 100, the top of that scale. fMax is only raised from the value the caller
	''' passes in, so passing 0 yields the largest rescaled coefficient. It returns False when the
	''' grid or matrix is absent.
	''' </summary>
	Public Function GetMatrixRange(ByVal n As Integer, ByRef fMin As Single, ByRef fMax As Single) As Boolean
		Dim i As Integer

		If mafGrid Is Nothing Then Return False
		If mafMatrix Is Nothing Then Return False

		fMin = 100
		For i = 0 To manBins(n - 1) - 1
			fMin = Min(fMin, RescaleScore(mafMatrix(n - 1, i)))
			fMax = Max(fMax, RescaleScore(mafMatrix(n - 1, i)))
		Next i

		Return True
	End Function

	''' <summary>
	''' Walks the bins of one input in order and returns the 1-based number of the first bin whose
	''' interval (fLow, fHigh] contains fValue, returning the bounds through fLow and fHigh.
	''' Example: boundaries 1 and 3 with three bins and fValue 2 give bin 1 as (-inf, 1], then bin 2
	''' as (1, 3], which matches, so the result is 2.
	''' </summary>
	Private Function FindBin(ByVal nInput As Integer, ByVal fValue As Single, ByRef fLow As Single, ByRef fHigh As Single) As Integer
		Dim nBin As Integer

		For nBin = 0 To manBins(nInput) - 1
			If nBin = 0 Then
				fLow = Single.NegativeInfinity
			Else
				fLow = mafGrid(nInput, nBin - 1)
			End If

			If nBin = manBins(nInput) - 1 Then
				fHigh = Single.PositiveInfinity
			Else
				fHigh = mafGrid(nInput, nBin)
			End If

			' When a boundary is not above the one before it (repeated grid values), only fValue >
			' fLow is tested. The value then lands in the first such bin whose lower bound it
			' exceeds.
			If fLow >= fHigh Then
				If fValue > fLow Then
					Exit For
				End If
			Else
				If fValue > fLow And fValue <= fHigh Then
					Exit For
				End If
			End If
		Next nBin

		Return nBin + 1
	End Function

	''' <summary>
	''' Returns 0 and leaves the out arguments untouched when the matrix or grid is absent.
	''' Otherwise nBin comes back 1-based and the coefficient is read from column nBin - 1.
	''' </summary>
	Public Function GetCoefficient(ByVal nInput As Integer, ByVal fValue As Single, ByRef fLow As Single, ByRef fHigh As Single, ByRef nBin As Integer) As Single
		If mafMatrix Is Nothing Then Return 0
		If mafGrid Is Nothing Then Return 0

		nBin = FindBin(nInput, fValue, fLow, fHigh)

		Return mafMatrix(nInput, nBin - 1)
	End Function

	''' <summary>
	''' Both outputs are 1-based: slot b + 1 holds bin b and slot 0 stays 0. Actual scores are the
	''' bin averages from matVariableStats, and predicted scores stay 0 when no matrix is loaded.
	''' Both pass through RescaleScore, so the output grid and the statistics must be loaded, while
	''' only a missing grid gives False.
	''' </summary>
	Public Function GetScores(ByVal nInput As Integer, ByRef afPredictedScore() As Single, ByRef afActualScore() As Single) As Boolean
		Dim nBin As Integer
		Dim nBins As Integer

		If mafGrid Is Nothing Then Return False

		nBins = manBins(nInput)
		ReDim afPredictedScore(nBins), afActualScore(nBins)
		For nBin = 0 To nBins - 1
			If Not mafMatrix Is Nothing Then
				afPredictedScore(nBin + 1) = RescaleScore(mafMatrix(nInput, nBin))
			End If
			afActualScore(nBin + 1) = RescaleScore(matVariableStats(nInput).afAvg(nBin))
		Next nBin

		Return True
	End Function

	''' <summary>
	''' Uses the same 1-based layout as GetScores but returns raw values, plus the smallest and
	''' largest of all predicted and average values. Example: averages 2, 5 and 3 with no matrix
	''' give fMinScale 2, fMaxScale 5 and predicted values 2, 2, 2.
	''' </summary>
	Public Function GetMatrixPrediction(ByVal nInput As Integer, ByVal afAvgTargetIn() As Single, ByRef afAvgTarget() As Single, ByRef afPredictedTarget() As Single, ByRef fMinScale As Single, ByRef fMaxScale As Single) As Boolean
		Dim nBin As Integer
		Dim nBins As Integer

		fMinScale = Single.PositiveInfinity
		fMaxScale = Single.NegativeInfinity

		nBins = manBins(nInput)
		ReDim afPredictedTarget(nBins), afAvgTarget(nBins)

		For nBin = 0 To nBins - 1
			If Not mafMatrix Is Nothing Then
				afPredictedTarget(nBin + 1) = mafMatrix(nInput, nBin)
				fMinScale = Min(fMinScale, mafMatrix(nInput, nBin))
				fMaxScale = Max(fMaxScale, mafMatrix(nInput, nBin))
			End If

			afAvgTarget(nBin + 1) = afAvgTargetIn(nBin)
			fMinScale = Min(fMinScale, afAvgTargetIn(nBin))
			fMaxScale = Max(fMaxScale, afAvgTargetIn(nBin))
		Next nBin

		' Without a matrix every predicted slot takes the overall minimum, so that series is flat
		' at the bottom of the range.
		If mafMatrix Is Nothing Then
			For nBin = 0 To nBins - 1
				afPredictedTarget(nBin + 1) = fMinScale
			Next
		End If

		Return True
	End Function

	''' <summary>
	''' For each bin that already has samples, re-reads that bin's targets in ascending order from
	''' the data table. It fills the sample standard deviation around the stored average (dividing
	''' by n - 1) and picks the quartiles by position in the sorted list. Bins with a single sample
	''' keep zero spread and zero quartiles. The method returns early when Quit is set.
	''' </summary>
	Private Sub CalculateStatistics(ByVal sUniqueID As String, ByVal sSymbol As String, ByVal bLong As Boolean)
		Dim nIndex As Integer
		Dim nBin As Integer
		Dim nInput As Integer
		Dim nBins As Integer
		Dim asTarget() As Single
		Dim nSamples As Integer
		Dim fMean As Single
		Dim fC As Single
		Dim sMessage As String

		sMessage = TL("Calculating Statistics for " & IIf(bLong, "Long", "Short") & " Matrix.")

		RaiseEvent Message(sMessage, TL("%1%", Format(0, "#.00")))

		For nInput = 0 To mnNumInputs - 1
			nBins = manBins(nInput)
			With matVariableStats(nInput)

				For nBin = 0 To nBins - 1

					If .anSamples(nBin) > 0 Then
						fC = 0
						nSamples = 0
						fMean = .afAvg(nBin)
						' The query range comes from afBinLow and afBinHigh. Discrete bins store
						' equal bounds, which make GetSortedTargetPerBin match the value exactly.
						nSamples = GetSortedTargetPerBin(sUniqueID, asTarget, bLong, sSymbol, nInput + 1, .afBinLow(nBin), .afBinHigh(nBin))
						For nIndex = 0 To nSamples - 1
							fC += CSng((asTarget(nIndex) - fMean) ^ 2)
						Next nIndex

						If nSamples > 1 Then
							.afStDev(nBin) = Sqrt(fC / (nSamples - 1))
							' The positions are Doubles converted implicitly with rounding.
							' Example: 9 sorted targets give a lower index of 2.25, rounded to 2,
							' and an upper index of 6.75, rounded to 7. Min caps the upper index
							' at the last element.
							.afQuartileUp(nBin) = asTarget(Min(nSamples - 1, nSamples / 4 * 3))
							.afQuartileDown(nBin) = asTarget(nSamples / 4)
						End If
					End If

					' Progress counts the inputs already done plus the share of this input's bins.
					' Example: input index 1 of 4 at bin 3 of 10 gives (1/4 + 3/40) × 100 = 32.5.
					RaiseEvent Message(sMessage, TL("%1%", Format((nInput / mnNumInputs + (nBin + 1) / (mnNumInputs * nBins)) * 100, "#.00")))
					If mbQuit Then Exit Sub

					goProcess.DoEvents(True)
				Next nBin

			End With
		Next nInput

	End Sub

	''' <summary>
	''' For each input, finds the bin its value falls in and builds a WHERE clause requiring every
	''' input to lie in its bin and every condition flag to equal the given one. The matching
	''' samples are passed to a sample report. Infinite bounds add no term. If the data table is
	''' missing, it shows a message and returns.
	''' </summary>
	Public Sub DisplaySampleReport(ByVal sUniqueID As String, ByVal afValues() As Single, ByVal abValues() As Boolean, ByVal bLong As Boolean)
		Dim oConn As CADOConnection
		Dim oReport As CConsensusSampleReport
		Dim sTable As String
		Dim sSQL As String
		Dim i As Integer
		Dim nBin As Integer
		Dim oData As DataSet
		Dim fValue As Single
		Dim fLow As Single
		Dim fHigh As Single

		oConn = New CADOConnection(DB_PROVIDER_STRING & msPath)
		oReport = New CConsensusSampleReport

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)

		If Not oConn.TableExists(sTable) Then
			MsgBox(TL("The sample data is not available. The report cannot be displayed."), vbExclamation, TL("No samples available"))
			oConn.Close()
			oConn.Dispose()
			Exit Sub
		End If

		For i = 0 To afValues.Length - 1
			' Called only for the bin bounds it returns. The coefficient and bin number are not
			' used.
			fValue = GetCoefficient(i, afValues(i), fLow, fHigh, nBin)
			If fLow > Single.NegativeInfinity Then
				sSQL &= "(Input" & (i + 1).ToString & " > " & NumericToUS(fLow) & ") AND "
			End If
			If fHigh < Single.PositiveInfinity Then
				sSQL &= "(Input" & (i + 1).ToString & " <= " & NumericToUS(fHigh) & ") AND "
			End If
			' Booleans are written as -1 for True and 0 for False.
			sSQL &= "(Condition" & (i + 1).ToString & " = " & IIf(abValues(i), -1, 0) & ") AND "
		Next i

		' Removes the trailing " AND " (five characters) left after the last term.
		sSQL = sSQL.Substring(0, sSQL.Length - 5)

		sSQL = "SELECT Symbol, [Date], TargetDate, Target FROM [" & sTable & "] WHERE " & sSQL

		oData = oConn.GetDataSet(sSQL, "[" & sTable & "]")

		oReport.Initialize(sUniqueID, oData)

		oReport.GenerateReport(False)

		oData.Dispose()
		oConn.Close()
		oConn.Dispose()
	End Sub

	''' <summary>
	''' Rebuilds one bin's bounds from the grid with the same open-ended rules as FindBin, then
	''' lists the samples of that input in that bin whose condition flag is set. The summary values
	''' passed in go to the report unchanged.
	''' </summary>
	Public Sub DisplayBinReport(ByVal sUniqueID As String, ByVal nInputIndex As Integer, ByVal nBinIndex As Integer, ByVal sVariable As String, ByVal sCondition As String, ByVal sBin As String, _
	ByVal nNumSamples As Integer, ByVal fAvgTarget As Single, ByVal fMaxTarget As Single, ByVal fMinTarget As Single, _
	ByVal fUpperQuartile As Single, ByVal fLowerQuartile As Single, ByVal fStDeviation As Single, ByVal bLong As Boolean)
		Dim oConn As CADOConnection
		Dim oReport As CConsensusBinReport
		Dim sTable As String
		Dim sSQL As String
		Dim oData As DataSet
		Dim fLow As Single
		Dim fHigh As Single

		oConn = New CADOConnection(DB_PROVIDER_STRING & msPath)
		oReport = New CConsensusBinReport

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)

		If nBinIndex > 0 Then
			fLow = mafGrid(nInputIndex, nBinIndex - 1)
		Else
			fLow = Single.NegativeInfinity
		End If

		If nBinIndex = manBins(nInputIndex) - 1 Then
			fHigh = Single.PositiveInfinity
		Else
			fHigh = mafGrid(nInputIndex, nBinIndex)
		End If

		sSQL = "SELECT Symbol, [Date], TargetDate, Target FROM [" & sTable & "] WHERE "
		If fLow > Single.NegativeInfinity Then
			sSQL &= "Input" & (nInputIndex + 1).ToString & " > " & NumericToUS(fLow) & " And "
		End If
		' The upper bound is left out when it is not above the lower one, so a bin with repeated
		' boundaries shows every sample above fLow.
		If fHigh < Single.PositiveInfinity AndAlso fHigh > fLow Then
			sSQL &= "Input" & (nInputIndex + 1).ToString & " <= " & NumericToUS(fHigh) & " And "
		End If
		sSQL &= "Condition" & (nInputIndex + 1).ToString & " = -1"

		oData = oConn.GetDataSet(sSQL, "[" & sTable & "]")

		oReport.Initialize(sUniqueID, sVariable, sCondition, sBin, nNumSamples, fAvgTarget, fMaxTarget, fMinTarget, fUpperQuartile, fLowerQuartile, fStDeviation, oData)

		oReport.GenerateReport(False)

		oData.Dispose()
		oConn.Close()
		oConn.Dispose()
	End Sub

	''' <summary>
	''' Returns False and leaves dtData as Nothing both for a failed query and for an empty result,
	''' disposing the empty table, so callers treat the two cases the same way.
	''' </summary>
	Private Function GetDataTable(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal sOrderField As String, ByRef dtData As DataTable) As Boolean
		Dim sSQL As String

		sSQL = "SELECT * FROM [" & sTable & "]"
		sSQL &= " ORDER BY " & sOrderField & " ASC"
		dtData = oConn.GetDataTable(sSQL, sTable)

		If dtData Is Nothing OrElse dtData.Rows.Count = 0 Then
			If dtData IsNot Nothing Then dtData.Dispose()
			dtData = Nothing
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Creates any missing tables on one connection, then inserts rows. Nothing is deleted first;
	''' DeleteResults, DeleteMatrix and DeleteStats drop the tables when a fresh save is needed.
	''' </summary>
	Public Sub SaveMatrix(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal bMining As Boolean)
		Dim oConn As CADOConnection

		oConn = New CADOConnection(DB_PROVIDER_STRING & msPath)
		oConn.Open()

		CreateAllTables(oConn, bLong, sUniqueID, bMining)

		SaveMatrixData(oConn, bLong, sUniqueID, sSymbol, bMining)

		oConn.Close()
		oConn.Dispose()
	End Sub

	''' <summary>
	''' The matrix and certainty tables are always created. The grid, output-grid and statistics
	''' tables are created only in mining mode, matching what SaveMatrixData inserts.
	''' </summary>
	Public Sub CreateAllTables(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal bMining As Boolean)
		CreateMatrixTable(oConn, bLong, sUniqueID)
		CreateInfoTable(oConn, bLong, sUniqueID)
		If bMining Then
			CreateGridTable(oConn, bLong, sUniqueID)
			CreateOutputGridTable(oConn, bLong, sUniqueID)
			CreateStatTables(oConn, bLong, sUniqueID)
		End If
	End Sub

	''' <summary>
	''' Text placed right after the key column's type. In global mode it makes that column the
	''' primary key. Otherwise it adds a SYMBOL column, and CreateConstraint later keys on both, for
	''' example "[ID] INT , [SYMBOL] TEXT(255) NOT NULL".
	''' </summary>
	Private Function CreateNecessaryFields() As String

		If mbGlobal Then
			Return "PRIMARY KEY NOT NULL"
		Else
			Return ", [SYMBOL] TEXT(255) NOT NULL"
		End If
	End Function

	''' <summary>
	''' Value-list counterpart of CreateNecessaryFields. Outside global mode the quoted symbol
	''' becomes the second value, the position of the SYMBOL column; in global mode it adds nothing.
	''' </summary>
	Private Function AddNecessaryFields(ByVal sSymbol As String) As String
		Dim sSQL As String = ""

		If Not mbGlobal Then
			sSQL &= "'" & SQLFixup(sSymbol) & "', "
		End If

		Return sSQL
	End Function

	''' <summary>
	''' Outside global mode, adds a primary key on the given column plus SYMBOL. Global tables
	''' already received their key from CreateNecessaryFields, so nothing happens for them.
	''' </summary>
	Private Sub CreateConstraint(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal sFirstField As String, ByVal sConstraint As String)
		Dim sSQL As String

		If mbGlobal Then Exit Sub

		sSQL = "ALTER TABLE [" & sTable & "] ADD CONSTRAINT " & sConstraint & " PRIMARY KEY ([" & sFirstField & "]"

		If Not mbGlobal Then
			sSQL &= ", [SYMBOL]"
		End If

		sSQL &= ")"

		oConn.ExecuteNonQuery(sSQL)
	End Sub

	''' <summary>
	''' Columns are ID, then SYMBOL outside global mode, then H0..H(mnMaxBins - 1). The width is
	''' fixed when the table is created.
	''' </summary>
	Private Sub CreateMatrixTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sTable As String
		Dim sSQL As String
		Dim nBin As Integer

		sTable = sUniqueID & IIf(bLong, LONG_MATRIX_TABLE, SHORT_MATRIX_TABLE)

		If Not oConn.TableExists(sTable) Then
			sSQL = "CREATE TABLE [" & sTable & "] ([ID] INT " & CreateNecessaryFields

			For nBin = 0 To mnMaxBins - 1
				sSQL &= ", [H" & nBin & "] FLOAT NOT NULL"
			Next nBin

			sSQL &= ")"
			oConn.ExecuteNonQuery(sSQL)

			CreateConstraint(oConn, sTable, "ID", "Matrix")
		End If
	End Sub

	''' <summary>
	''' Columns are ID, then SYMBOL outside global mode, then Perf and Bound0..Bound(mnGridPoints -
	''' 1).
	''' </summary>
	Public Sub CreateGridTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sTable As String
		Dim sSQL As String
		Dim nBin As Integer


		sTable = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

		If Not oConn.TableExists(sTable) Then
			sSQL = "CREATE TABLE [" & sTable & "] ([ID] INT " & CreateNecessaryFields

			sSQL &= ", [Perf] BIT NOT NULL, "

			For nBin = 0 To mnGridPoints - 1
				sSQL &= "[Bound" & nBin & "] FLOAT NOT NULL, "
			Next nBin

			' Cuts the ", " left by the loop before closing the column list.
			sSQL = sSQL.Substring(0, sSQL.Length - 2) & ")"

			oConn.ExecuteNonQuery(sSQL)

			CreateConstraint(oConn, sTable, "ID", "Bounds")
		End If
	End Sub

	''' <summary>
	''' One Value row per output-grid level, keyed by ID.
	''' </summary>
	Public Sub CreateOutputGridTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sSQL As String
		Dim sTable As String

		sTable = sUniqueID & IIf(bLong, LONG_OUTPUT_GRID_TABLE, SHORT_OUTPUT_GRID_TABLE)

		If Not oConn.TableExists(sTable) Then
			sSQL = "CREATE TABLE [" & sTable & "] ([ID] INT " & CreateNecessaryFields
			sSQL &= ", [Value] FLOAT NOT NULL)"

			oConn.ExecuteNonQuery(sSQL)

			CreateConstraint(oConn, sTable, "ID", "OutputGrid")
		End If
	End Sub

	''' <summary>
	''' Keyed by Epoch, with one Certainty value per generation. The existence of this table is what
	''' marks a side as trained.
	''' </summary>
	Private Sub CreateInfoTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sSQL As String
		Dim sTable As String

		sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

		If Not oConn.TableExists(sTable) Then
			sSQL = "CREATE TABLE [" & sTable & "] ([Epoch] INT " & CreateNecessaryFields
			sSQL &= ", [Certainty] FLOAT NOT NULL)"

			oConn.ExecuteNonQuery(sSQL)

			CreateConstraint(oConn, sTable, "Epoch", "Info")
		End If
	End Sub

	''' <summary>
	''' One table per input, numbered from 1, with one row per bin keyed by Bin. Inserts in
	''' SaveMatrixData list values without column names, so the column order here must match that
	''' VALUES order.
	''' </summary>
	Private Sub CreateStatTables(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sSQL As String
		Dim sTable As String
		Dim nInput As Integer

		For nInput = 0 To mnNumInputs - 1
			sTable = sUniqueID & "_Stats" & nInput + 1 & IIf(bLong, "-L", "-S")

			If Not oConn.TableExists(sTable) Then
				sSQL = "CREATE TABLE [" & sTable & "] ([Bin] INT " & CreateNecessaryFields
				sSQL &= ", [AvgTarget] FLOAT NOT NULL, [Max] FLOAT NOT NULL, [Min] FLOAT NOT NULL, [Median] FLOAT NOT NULL, [LowerQuartile] FLOAT NOT NULL, [UpperQuartile] FLOAT NOT NULL, [StDeviation] FLOAT NOT NULL, [Samples] INT NOT NULL)"

				oConn.ExecuteNonQuery(sSQL)

				CreateConstraint(oConn, sTable, "Bin", "Stats")
			End If
		Next nInput
	End Sub

	''' <summary>
	''' Inserts matrix rows with ID equal to the input index from 0. In mining mode it then inserts
	''' the grid rows and the 101 output-grid rows. It inserts certainty rows for epochs
	''' 1..mnLastEpoch, and in mining mode a statistics row per bin with Bin counted from 1. Values
	''' are positional, so each statement follows the column order of the matching CREATE TABLE. It
	''' returns at once when no matrix exists.
	''' </summary>
	Private Sub SaveMatrixData(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal bMining As Boolean)
		Dim sTable As String
		Dim sSQL As String
		Dim sStatement As String
		Dim nInput As Integer
		Dim nBin As Integer

		If mafMatrix Is Nothing Then Exit Sub

		sTable = sUniqueID & IIf(bLong, LONG_MATRIX_TABLE, SHORT_MATRIX_TABLE)

		For nInput = 0 To mnNumInputs - 1
			' Each row starts with the input index as ID and, outside global mode, the quoted
			' symbol. Numbers pass through NumericToUS before going into the SQL text.
			sSQL = NumericToUS(nInput) & ", " & AddNecessaryFields(sSymbol)

			For nBin = 0 To mnMaxBins - 1
				sSQL &= NumericToUS(mafMatrix(nInput, nBin)) & ", "
			Next nBin

			sSQL = sSQL.Substring(0, sSQL.Length - 2)

			sStatement = "INSERT INTO [" & sTable
			sStatement &= "] VALUES(" & sSQL & ")"

			oConn.ExecuteNonQuery(sStatement)
		Next nInput

		sTable = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

		If bMining Then
			For nInput = 0 To mnNumInputs - 1
				sSQL = NumericToUS(nInput) & ", " & AddNecessaryFields(sSymbol)
				' The Boolean is concatenated as its text, True or False.
				sSQL &= mabPerf(nInput) & ", "
				For nBin = 0 To mnGridPoints - 1
					sSQL &= NumericToUS(mafGrid(nInput, nBin)) & ", "
				Next nBin

				sSQL = sSQL.Substring(0, sSQL.Length - 2)

				sStatement = "INSERT INTO [" & sTable
				sStatement &= "] VALUES(" & sSQL & ")"

				oConn.ExecuteNonQuery(sStatement)
			Next nInput
		End If

		sTable = sUniqueID & IIf(bLong, LONG_OUTPUT_GRID_TABLE, SHORT_OUTPUT_GRID_TABLE)
		If bMining Then
			For nBin = 0 To GRID_POINTS
				sSQL = NumericToUS(nBin) & ", " & AddNecessaryFields(sSymbol)

				sStatement = "INSERT INTO [" & sTable
				sStatement &= "] VALUES(" & sSQL & NumericToUS(mafOutputGrid(nBin)) & ")"

				oConn.ExecuteNonQuery(sStatement)
			Next nBin
		End If

		sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
		For nInput = 1 To mnLastEpoch
			sSQL = NumericToUS(nInput) & ", " & AddNecessaryFields(sSymbol)

			' Negative certainties are written as -1, the exact value that ResultDescription
			' reports as non-convergence.
			sSQL &= NumericToUS(CSng(IIf((mafCertainty(nInput) < 0), -1, mafCertainty(nInput))))

			sStatement = "INSERT INTO [" & sTable
			sStatement &= "] VALUES(" & sSQL & ")"

			oConn.ExecuteNonQuery(sStatement)
		Next nInput

		' Statistics are written only when they exist and mining is on.
		If matVariableStats Is Nothing Then Exit Sub
		If Not bMining Then Exit Sub

		For nInput = 0 To mnNumInputs - 1

			sTable = sUniqueID & "_Stats" & nInput + 1 & IIf(bLong, "-L", "-S")

			For nBin = 0 To manBins(nInput) - 1
				sSQL = NumericToUS(nBin + 1) & ", " & AddNecessaryFields(sSymbol)
				With matVariableStats(nInput)
					sSQL &= NumericToUS(.afAvg(nBin)) & ", " & NumericToUS(.afMax(nBin)) & ", " & NumericToUS(.afMin(nBin)) & ", " & NumericToUS(.afMedian(nBin)) & ", " & NumericToUS(.afQuartileDown(nBin)) & ", " & NumericToUS(.afQuartileUp(nBin)) & ", " & NumericToUS(.afStDev(nBin)) & ", " & NumericToUS(.anSamples(nBin))
				End With

				sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sSQL & ")"

				oConn.ExecuteNonQuery(sSQL)
			Next nBin
		Next nInput

	End Sub

	''' <summary>
	''' For the long side and then the short side, drops the sample, matrix, certainty, grid,
	''' output-grid and statistics tables, each helper on its own connection, then compacts the
	''' database.
	''' </summary>
	Public Shared Sub DeleteResults(ByVal sPath As String, ByVal sUniqueID As String, ByVal bResume As Boolean)
		DeleteSamples(sPath, sUniqueID, True)
		DeleteMatrix(sPath, sUniqueID, True)
		DeleteStats(sPath, sUniqueID, True)

		DeleteSamples(sPath, sUniqueID, False)
		DeleteMatrix(sPath, sUniqueID, False)
		DeleteStats(sPath, sUniqueID, False)

		DBCompact(sPath)
	End Sub

	''' <summary>
	''' Drops the grid and output-grid tables, then _Stats1, _Stats2 and so on up to the first
	''' missing number.
	''' </summary>
	Public Shared Sub DeleteStats(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean)
		Dim nIndex As Integer
		Dim oConn As CADOConnection
		Dim sTable As String
		
		oConn = New CADOConnection(DB_PROVIDER_STRING & sPath)

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
		If oConn.TableExists(sTable) Then
			oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
		End If

		sTable = sUniqueID & IIf(bLong, LONG_OUTPUT_GRID_TABLE, SHORT_OUTPUT_GRID_TABLE)
		If oConn.TableExists(sTable) Then
			oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
		End If
		' The loop ends at the first missing number, so tables after a gap remain.
		Do While oConn.TableExists(sUniqueID & "_Stats" & nIndex + 1 & IIf(bLong, "-L", "-S"))
			oConn.ExecuteNonQuery("DROP TABLE [" & sUniqueID & "_Stats" & nIndex + 1 & IIf(bLong, "-L", "-S") & "]")
			nIndex += 1
		Loop

		oConn.Close()
		oConn.Dispose()
	End Sub

	Public Shared Sub DeleteSamples(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean)
		Dim oConn As CADOConnection
		Dim sTable As String
		
		oConn = New CADOConnection(DB_PROVIDER_STRING & sPath)

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)

		If oConn.TableExists(sTable) Then
			oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
		End If

		oConn.Close()
		oConn.Dispose()
	End Sub

	Public Shared Sub DeleteMatrix(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean)
		Dim oConn As CADOConnection
		Dim sTable As String
		
		oConn = New CADOConnection(DB_PROVIDER_STRING & sPath)

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_MATRIX_TABLE, SHORT_MATRIX_TABLE)

		If oConn.TableExists(sTable) Then
			oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
		End If

		sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

		If oConn.TableExists(sTable) Then
			oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
		End If

		oConn.Close()
		oConn.Dispose()
	End Sub

	''' <summary>
	''' Reports only whether the output grid exists in memory; the database is not checked.
	''' </summary>
	Public Function CheckGridExistance() As Boolean
		Return Not (mafOutputGrid Is Nothing)
	End Function

	''' <summary>
	''' A side's matrix counts as present when its certainty table exists; the matrix table itself
	''' is not checked.
	''' </summary>
	Public Function CheckMatrixExistance(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef bLongNet As Boolean, ByRef bShortNet As Boolean) As Boolean
		bLongNet = oConn.TableExists(sUniqueID & LONG_INFO_TABLE)
		bShortNet = oConn.TableExists(sUniqueID & SHORT_INFO_TABLE)

		Return bLongNet Or bShortNet
	End Function

	Public Function CheckDataExistance(ByVal oConn As CADOConnection, ByVal sUniqueID As String, Optional ByRef bLongNet As Boolean = False, Optional ByRef bShortNet As Boolean = False) As Boolean
		bLongNet = oConn.TableExists(sUniqueID & LONG_DATA_TABLE)
		bShortNet = oConn.TableExists(sUniqueID & SHORT_DATA_TABLE)

		Return bLongNet Or bShortNet
	End Function

	''' <summary>
	''' Checks only the first statistics table of each side.
	''' </summary>
	Public Function CheckStatsExistance(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef bLongStats As Boolean, ByRef bShortStats As Boolean) As Boolean
		bLongStats = oConn.TableExists(sUniqueID & "_Stats1-" & "L")
		bShortStats = oConn.TableExists(sUniqueID & "_Stats1-" & "S")

		Return bLongStats Or bShortStats
	End Function

	''' <summary>
	''' Builds the long and short descriptions. When either exists, it appends the timeframe and the
	''' data-collection range, both read through CIni, to the long text. When neither exists, the
	''' long text becomes a "not trained" notice.
	''' </summary>
	Public Sub GetNetworkInfo(ByVal sPath As String, ByVal sUniqueID As String, ByVal sSymbol As String, ByRef sResultLong As String, ByRef sResultShort As String)
		Dim sLong As String
		Dim sShort As String
		Dim dStartDate As Date
		Dim dEndDate As Date
		Dim oPeriodicity As enuPeriodicity
		Dim nCompression As Short
		Dim oIni As CIni

		sResultLong = ResultDescription(sPath, sUniqueID, True, sSymbol)
		sResultShort = ResultDescription(sPath, sUniqueID, False, sSymbol)

		If sResultLong.Length + sResultShort.Length = 0 Then
			sResultLong = TL("No matrices for this Consensus block were trained yet.")
		Else
			oIni = New CIni(sPath, sUniqueID)
			dStartDate = oIni.LoadData("Samples", "StartDate", Today)
			dEndDate = oIni.LoadData("Samples", "EndDate", #1/1/1970#)
			oPeriodicity = oIni.LoadData("Train", "Periodicity", -100)
			nCompression = oIni.LoadData("Train", "Compression", 0)
			oIni.Dispose()

			' -100 is the default passed to LoadData, so the timeframe line appears only when a
			' periodicity was stored.
			If Not oPeriodicity = -100 Then
				sResultLong &= vbNewLine & "Timeframe: " & CPeriod.GetDescription(New CPeriod(oPeriodicity, nCompression), CPeriod.enuCPeriodDescription.enuLong) & "."
			End If

			' Both dates are compared against the defaults passed to LoadData, so the range line
			' appears only when both were stored.
			If dStartDate < Today And dEndDate > #1/1/1970# Then
				sResultLong &= vbNewLine & "Data Collection Date Range: " & dStartDate & " to " & dEndDate & "." & vbCrLf & vbCrLf
				If sResultLong.Length = 0 Then
					sResultLong = vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & sResultLong
				End If
			End If
		End If
	End Sub


	''' <summary>
	''' Returns empty text when the side has no certainty table. Otherwise it states when that table
	''' was last updated, read through DAO's TableDefs.LastUpdated on a separate database handle. It
	''' adds the iteration count and final certainty, or a non-convergence note. In data-mining mode
	''' the sentence is replaced by a data-mining one. In global mode it appends the sample count
	''' stored under NumLong or NumShort when that count is positive.
	''' </summary>
	Private Function ResultDescription(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String) As String
		Dim nCount As Integer
		Dim dbCurrent As DAO.Database
		Dim sDate As String
		Dim sTable As String
		Dim fCertainty As Single
		Dim oConn As CADOConnection
		
		oConn = New CADOConnection(DB_PROVIDER_STRING & sPath)
		sTable = IIf(bLong, sUniqueID & LONG_INFO_TABLE, sUniqueID & SHORT_INFO_TABLE)

		oConn.Open()
		If Not oConn.TableExists(sTable) Then
			oConn.Close()
			oConn.Dispose()
			Return ""
		End If
		oConn.Close()
		
		GetFinalCertainty(sPath, sUniqueID, bLong, sSymbol, nCount, fCertainty)

		dbCurrent = goDBEngine.OpenDatabase(sPath, False, True)

		sDate = dbCurrent.TableDefs(sTable).LastUpdated

		dbCurrent.Close()

		ResultDescription = TL("A matrix for " & IIf(bLong, "longs", "shorts") & " was trained on " & sDate) & ". " & vbNewLine

		' Compared as text, so only an exact -1, the value SaveMatrixData writes for negative
		' certainties, selects the non-convergence note.
		If CStr(fCertainty) = "-1" Then
			ResultDescription &= TL("The training process did not converge. " & vbNewLine & vbNewLine)
		ElseIf mbDataMining Then
			ResultDescription = TL("Data mining for " & IIf(bLong, "longs", "shorts") & " was performed on " & sDate) & ". " & vbNewLine
		ElseIf mbGlobal OrElse (sSymbol IsNot Nothing AndAlso sSymbol.Length > 0) Then
			ResultDescription &= TL("Number of iterations: ") & nCount & ". " & vbNewLine & TL("Final certainty: ") & fCertainty & " %. " & vbNewLine
		End If

		' The sample count is read only in global mode, from the Samples section under NumLong or
		' NumShort.
		If mbGlobal Then
			Dim nNumRecords As Integer
			Dim oIni As CIni

			oIni = New CIni(sPath, sUniqueID)
			nNumRecords = oIni.LoadData("Samples", IIf(bLong, "NumLong", "NumShort"), 0)
			oIni.Dispose()
			If nNumRecords > 0 Then
				ResultDescription &= TL("Number of collected samples: ") & nNumRecords & ". " & vbNewLine
			End If
		End If

		If mbDataMining Then
			ResultDescription &= vbNewLine & vbNewLine
		End If

	End Function

	''' <summary>
	''' Walks the certainty rows in ascending Epoch order and keeps the last one, so nCount and
	''' fCertainty end as the highest epoch and its certainty. With no rows, or a failed query, both
	''' keep their incoming values.
	''' </summary>
	Private Sub GetFinalCertainty(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByRef nCount As Integer, ByRef fCertainty As Single)
		Dim oConn As CADOConnection
		Dim dtInfo As DataTable
		Dim sTable As String
		Dim sSQL As String
		Dim dtFirstDate As Date = #1/1/1970#

		oConn = New CADOConnection(DB_PROVIDER_STRING & sPath)

		oConn.Open()

		If bLong Then
			sTable = sUniqueID & LONG_INFO_TABLE
		Else
			sTable = sUniqueID & SHORT_INFO_TABLE
		End If

		sSQL = "SELECT * FROM [" & sTable & "]"
		sSQL &= AddWhereStatement(sSymbol)
		sSQL &= " ORDER BY Epoch ASC"
		dtInfo = oConn.GetDataTable(sSQL, sTable)
		If Not dtInfo Is Nothing Then
			If dtInfo.Rows.Count = 0 Then
				bLong = False
			Else
				For i As Integer = 0 To dtInfo.Rows.Count - 1
					nCount = dtInfo.Rows(i).Item("Epoch")
					fCertainty = dtInfo.Rows(i).Item("Certainty")
				Next i
			End If
			dtInfo.Dispose()
			dtInfo = Nothing
		End If

		oConn.Close()
		oConn.Dispose()
		oConn = Nothing

	End Sub

	''' <summary>
	''' True when the symbol appears among the trained symbols of either side. The function
	''' otherwise ends without Return, which yields False for a Boolean.
	''' </summary>
	Public Function IsTrainedSymbol(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal sSymbol As String) As Boolean
		Dim asSymbols() As String
		Dim sData As String

		If GetTrainedNets(oConn, sUniqueID, asSymbols) Then
			For Each sData In asSymbols
				If sData = sSymbol Then
					Return True
				End If
			Next sData
		End If
	End Function


	''' <summary>
	''' Merges the symbol lists read from the first statistics table of each side and returns False
	''' when neither side yields any. The passed connection is used only for the existence check;
	''' the symbol lists are read through GetNetArrays on msPath.
	''' </summary>
	Public Function GetTrainedNets(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef asSymbols() As String) As Boolean
		Dim sData As String
		Dim nIndex As Integer
		Dim asSymbolsLong() As String = Nothing
		Dim asSymbolsShort() As String = Nothing
		Dim adtFirstDateLong() As Date = Nothing
		Dim adtFirstDateShort() As Date = Nothing
		Dim anNumberrCordsLong() As Integer = Nothing
		Dim anNumberrCordsShort() As Integer = Nothing
		Dim bLongStats As Boolean
		Dim bShortStats As Boolean

		asSymbols = Nothing

		If Not CheckStatsExistance(oConn, sUniqueID, bLongStats, bShortStats) Then
			Return False
		End If

		If bLongStats Then
			GetNetArrays(msPath, sUniqueID, True, asSymbolsLong)
		End If

		If bShortStats Then
			GetNetArrays(msPath, sUniqueID, False, asSymbolsShort)
		End If

		If asSymbolsLong Is Nothing AndAlso asSymbolsShort Is Nothing Then
			Return False
		ElseIf asSymbolsShort Is Nothing Then
			asSymbols = asSymbolsLong
		ElseIf asSymbolsLong Is Nothing Then
			asSymbols = asSymbolsShort
		Else
			' The short-side symbols not already present are appended one at a time with ReDim
			' Preserve.
			asSymbols = asSymbolsLong
			For Each sData In asSymbolsShort
				nIndex = UBound(asSymbols)
				If Array.IndexOf(asSymbols, sData) < 0 Then
					ReDim Preserve asSymbols(nIndex + 1)
					asSymbols(nIndex + 1) = sData
				End If
			Next sData
		End If

		Return True
	End Function

	''' <summary>
	''' Reads the Bin = 1 row of the side's first statistics table, one row per symbol, and collects
	''' the distinct Symbol values in the order read. It leaves asSymbols untouched when TrainFor
	''' excludes the side or the query fails.
	''' </summary>
	Private Sub GetNetArrays(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByRef asSymbols() As String)
		Dim sTable As String
		Dim nIndex As Integer
		Dim nCount As Integer
		Dim sSQL As String
		Dim sSymbol As String
		Dim dtData As DataTable
		Dim oConn As CADOConnection

		oConn = New CADOConnection(DB_PROVIDER_STRING & sPath)

		' enuLong skips the short side and enuShort skips the long side.
		If (bLong AndAlso mnTrainFor = enuTrainFor.enuShort) OrElse Not bLong AndAlso mnTrainFor = enuTrainFor.enuLong Then Exit Sub

		oConn.Open()

		sTable = sUniqueID & "_Stats1-" & IIf(bLong, "L", "S")

		sSQL = "SELECT * FROM [" & sTable & "] WHERE Bin = 1"
		If Not mbGlobal Then
			sSQL &= " ORDER BY Symbol ASC"
		End If
		dtData = oConn.GetDataTable(sSQL, sTable)

		If dtData Is Nothing Then
			oConn.Close()
			oConn.Dispose()
			Exit Sub
		End If

		For nIndex = 0 To dtData.Rows.Count - 1
			sSymbol = dtData.Rows(nIndex).Item("Symbol")
			If asSymbols Is Nothing OrElse Array.IndexOf(asSymbols, sSymbol) < 0 Then
				ReDim Preserve asSymbols(nCount)
				asSymbols(nCount) = sSymbol
				nCount += 1
			End If
		Next nIndex

		dtData.Dispose()
		dtData = Nothing

		oConn.Close()
		oConn.Dispose()
		oConn = Nothing

	End Sub

	''' <summary>
	''' Fills each side's certainty history, but only for a side with more than one iteration;
	''' otherwise that array is left as passed in. GetInfo writes row i at index i + 1, so the array
	''' is sized one past the count and then cut back. Example: 40 epochs size it 0..40 for GetInfo,
	''' then ReDim Preserve keeps indices 0..39.
	''' </summary>
	Public Sub GetCertainty(ByVal sPath As String, ByVal sUniqueID As String, ByVal bGlobal As Boolean, ByVal sSymbol As String, ByRef nLongIterations As Integer, ByRef afCertaintyLong() As Single, ByRef nShortIterations As Integer, ByRef afCertaintyShort() As Single)
		Dim oConn As CADOConnection

		oConn = New CADOConnection(DB_PROVIDER_STRING & sPath)

		oConn.Open()

		' Or evaluates both checks. Either table's presence sends both sides through
		' GetNoOfIterations, which returns 0 for a side without a table.
		If oConn.TableExists(sUniqueID & LONG_INFO_TABLE) Or oConn.TableExists(sUniqueID & SHORT_INFO_TABLE) Then
			nLongIterations = GetNoOfIterations(sPath, sUniqueID, True, sSymbol)
			If nLongIterations > 1 Then
				ReDim afCertaintyLong(nLongIterations)
				GetInfo(sPath, sUniqueID, True, sSymbol, afCertaintyLong)
				ReDim Preserve afCertaintyLong(nLongIterations - 1)
			End If

			nShortIterations = GetNoOfIterations(sPath, sUniqueID, False, sSymbol)
			If nShortIterations > 1 Then
				ReDim afCertaintyShort(nShortIterations)
				GetInfo(sPath, sUniqueID, False, sSymbol, afCertaintyShort)
				ReDim Preserve afCertaintyShort(nShortIterations - 1)
			End If
		Else
			nLongIterations = 0
			nShortIterations = 0
		End If

		oConn.Close()
		oConn.Dispose()
	End Sub

	''' <summary>
	''' Returns the Epoch of the last row in ascending order, that is, the highest epoch rather than
	''' the row count. It returns 0 when the table is absent, the query fails or there are no rows.
	''' </summary>
	Public Function GetNoOfIterations(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String) As Integer
		Dim nCount As Integer
		Dim sSQL As String
		Dim bData As Boolean
		Dim dtFirstDate As Date
		Dim nIndex As Integer
		Dim sTable As String
		Dim dtInfo As DataTable
		Dim oConn As CADOConnection

		oConn = New CADOConnection(DB_PROVIDER_STRING & sPath)

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

		bData = oConn.TableExists(sTable)

		dtFirstDate = #1/1/1970#
		If bData Then
			sSQL = "SELECT * FROM [" & sTable & "]"
			sSQL &= AddWhereStatement(sSymbol)
			sSQL &= " ORDER BY Epoch ASC"
			dtInfo = oConn.GetDataTable(sSQL, sTable)
			If dtInfo Is Nothing Then
				oConn.Close()
				oConn.Dispose()
				Return 0
			End If
			For nIndex = 0 To dtInfo.Rows.Count - 1
				nCount = dtInfo.Rows(nIndex).Item("Epoch")
			Next nIndex
			dtInfo.Dispose()
			dtInfo = Nothing
		Else
			nCount = 0
		End If

		oConn.Close()
		oConn.Dispose()

		Return nCount
	End Function

	''' <summary>
	''' Writes the certainties in epoch order into afError starting at index 1, so the caller must
	''' size afError to at least the row count plus one.
	''' </summary>
	Public Sub GetInfo(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByRef afError() As Single)
		Dim i As Integer
		Dim sSQL As String
		Dim dtFirstDate As Date
		Dim sTable As String
		Dim dtInfo As DataTable
		Dim oConn As CADOConnection

		oConn = New CADOConnection(DB_PROVIDER_STRING & sPath)

		dtFirstDate = #1/1/1970#

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

		sSQL = "SELECT * FROM [" & sTable & "]"
		sSQL &= AddWhereStatement(sSymbol)
		sSQL &= " ORDER BY Epoch ASC"
		dtInfo = oConn.GetDataTable(sSQL, sTable)
		If dtInfo Is Nothing Then
			oConn.Close()
			oConn.Dispose()
			Exit Sub
		End If
		For i = 0 To dtInfo.Rows.Count - 1
			afError(i + 1) = dtInfo.Rows(i).Item("Certainty")
		Next i
		dtInfo.Dispose()
		dtInfo = Nothing

		oConn.Close()
		oConn.Dispose()
	End Sub

	''' <summary>
	''' Type 1 inputs get 2 bins and type 2 inputs get 3, with as many grid points as bins;
	''' CreateGrid stores 0, 1 and 2 there. Any other type gets NumBins bins and NumBins - 1
	''' boundaries. Example: types (0, 1, 2) with NumBins 10 give bins (10, 2, 3), mnMaxBins 10 and
	''' mnGridPoints 9.
	''' </summary>
	Public Sub SetBinArray(ByVal anInputTypes() As Integer)
		Dim nInput As Integer

		ReDim manBins(mnNumInputs - 1)

		For nInput = 0 To mnNumInputs - 1
			Select Case anInputTypes(nInput)
				Case 1
					manBins(nInput) = 2
					mnGridPoints = Max(mnGridPoints, 2)
				Case 2
					manBins(nInput) = 3
					mnGridPoints = Max(mnGridPoints, 3)
				Case Else
					manBins(nInput) = mnNumBins
					mnGridPoints = Max(mnGridPoints, mnNumBins - 1)
			End Select
			mnMaxBins = Max(mnMaxBins, manBins(nInput))
		Next nInput

	End Sub

	''' <summary>
	''' Writes straight into the array, so the matrix must already be allocated by a load,
	''' CreateGrid, PerformTraining or ResetMatrixDimension.
	''' </summary>
	Public Sub SetCoefficient(ByVal nInput As Integer, ByVal nBin As Integer, ByVal fCoefficient As Single)
		mafMatrix(nInput, nBin) = fCoefficient
	End Sub

	Public Sub SetGridValue(ByVal nInput As Integer, ByVal nBin As Integer, ByVal fValue As Single)
		mafGrid(nInput, nBin) = fValue
	End Sub

	Public Sub SetOutputGridValue(ByVal nBin As Integer, ByVal fValue As Single)
		mafOutputGrid(nBin) = fValue
	End Sub

	''' <summary>
	''' Sizes the arrays from NumBins alone, with NumBins columns and NumBins - 1 boundaries,
	''' instead of from the per-input bin counts. Previous contents are discarded.
	''' </summary>
	Public Sub ResetMatrixDimension()
		ReDim mafMatrix(mnNumInputs - 1, mnNumBins - 1)
		ReDim mafGrid(mnNumInputs - 1, mnNumBins - 2)

		ReDim mafOutputGrid(100)
	End Sub

	''' <summary>
	''' Genetic search for the matrix. mnPopulation + mnSurvivors candidate matrices are seeded with
	''' random values inside output-grid intervals. Each generation Evolve breeds and mutates them,
	''' every candidate is scored on the samples, and the population is sorted best first. Fitness
	''' is 100 minus the RMS gap between the target and RunFuzzyLogic's output over samples with at
	''' least one active condition. The best candidate becomes the matrix, and the return value is
	''' the Quit flag, so True means cancelled.
	''' </summary>
	Public Function PerformTraining(ByVal afDataSet(,) As Single, ByVal abDataSet(,) As Boolean, ByVal afTarget() As Single, ByRef afCertainty() As Single,  ByRef nLastEpoch As Integer, ByVal bCheckConvergence As Boolean, ByVal anInputTypes() As Integer) As Boolean
		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim nIndex As Integer
		Dim nSample As Integer
		Dim nEpoch As Integer
		Dim afInput() As Single
		Dim abInput() As Boolean
		Dim fSignal As Single
		Dim fTarget As Single
		Dim fError As Single
		Dim bContinue As Boolean
		Dim afFitness() As Single
		Dim afPopulation(,,) As Single
		Dim fMaxCertainty As Single
		Dim fMaxTemp As Single
		Dim bChanged As Boolean
		Dim afTemp(,) As Single
		Dim fTemp As Single
		Dim nCount As Integer
		Dim nPrime As Integer

		' A pending cancellation returns True before any array is touched.
		If mbQuit Then Return True

		SetBinArray(anInputTypes)

		ReDim afCertainty(mnNumEpochs)

		ReDim afInput(mnNumInputs - 1)
		ReDim abInput(mnNumInputs - 1)

		ReDim afPopulation(mnPopulation + mnSurvivors - 1, mnNumInputs - 1, mnMaxBins - 1)
		ReDim afFitness(mnPopulation + mnSurvivors - 1)

		ReDim mafMatrix(mnNumInputs - 1, mnMaxBins - 1)

		' Data mining skips the search: each coefficient is its bin's average target, and the
		' result is False.
		If mbDataMining Then

			For i = 0 To mnNumInputs - 1
				For j = 0 To matVariableStats(i).afAvg.Length - 1
					mafMatrix(i, j) = matVariableStats(i).afAvg(j)
				Next j
			Next i

			Return False

		End If

		Randomize()

		For nIndex = 0 To mnPopulation + mnSurvivors - 1
			For nSample = 0 To mnNumInputs - 1
				For nEpoch = 0 To manBins(nSample) - 1
					' Rnd() lies in [0, 1), so nPrime rounds to 1..100. The seed is drawn
					' uniformly between output-grid levels nPrime - 1 and nPrime, which keeps
					' every seed within the span of the bin averages.
					nPrime = CInt(Max(((Rnd() * 99) + 1), 1))
					afPopulation(nIndex, nSample, nEpoch) = mafOutputGrid(nPrime - 1) + Rnd() * (mafOutputGrid(nPrime) - mafOutputGrid(nPrime - 1))
				Next nEpoch
			Next nSample
		Next nIndex

		Do
			nCount += 1
			fTemp = Single.PositiveInfinity
			fMaxCertainty = Single.NegativeInfinity

			' Evolve runs before scoring, so even the first generation is bred from the random
			' seeds. Later, the top mnSurvivors of the previous sort are carried over unchanged.
			Evolve(afPopulation)

			For nIndex = 0 To mnPopulation + mnSurvivors - 1
				fSignal = 0
				For i = 0 To mnNumInputs - 1
					For j = 0 To manBins(i) - 1
						' Each candidate is copied into mafMatrix because RunFuzzyLogic reads the
						' field rather than a parameter.
						mafMatrix(i, j) = afPopulation(nIndex, i, j)
					Next j
				Next i

				nSample = 0
				For i = 0 To afTarget.Length - 1
					For j = 0 To mnNumInputs - 1
						afInput(j) = afDataSet(j, i)
					Next j
					' bContinue is reused here to mean that some condition is active. Samples with
					' no active input are skipped and not counted.
					bContinue = False
					For j = 0 To mnNumInputs - 1
						abInput(j) = abDataSet(j, i)
						bContinue = bContinue Or abInput(j)
					Next j
					If bContinue Then
						fTarget = RunFuzzyLogic(afInput, abInput)
						fError = afTarget(i)
						' The squared gap between afTarget(i) and the fuzzy output is accumulated.
						fSignal += (fError - fTarget) ^ 2
						nSample += 1
					End If
				Next i

				If nSample > 0 Then
					' Example: squared gaps summing to 400 over 4 samples give an RMS of 10 and a
					' fitness of 90. With no usable sample, the fitness keeps its value from the
					' previous generation.
					afFitness(nIndex) = 100 - Sqrt(fSignal / nSample)
				End If
				fMaxCertainty = Max(fMaxCertainty, afFitness(nIndex))
				goProcess.DoEvents(True)
			Next nIndex

			' Exchange sort in descending fitness order that swaps whole candidate matrices along
			' with their fitness, so index 0 ends as the best and the top entries become the
			' survivors for the next Evolve.
			ReDim afTemp(mnNumInputs - 1, mnMaxBins - 1)
			For nIndex = 0 To mnPopulation + mnSurvivors - 2
				For i = nIndex + 1 To mnPopulation + mnSurvivors - 1
					If afFitness(nIndex) < afFitness(i) Then
						For j = 0 To mnNumInputs - 1
							For k = 0 To mnMaxBins - 1
								afTemp(j, k) = afPopulation(i, j, k)
								afPopulation(i, j, k) = afPopulation(nIndex, j, k)
								afPopulation(nIndex, j, k) = afTemp(j, k)
							Next k
						Next j
						fMaxTemp = afFitness(i)
						afFitness(i) = afFitness(nIndex)
						afFitness(nIndex) = fMaxTemp
					End If
				Next i
			Next nIndex

			' The best fitness is stored at the generation number, so index 0 of afCertainty stays
			' unused.
			afCertainty(nCount) = fMaxCertainty
			RaiseEvent Run(nCount, afCertainty)


			' Training goes on while the generation count is below mnNumEpochs and Quit has not
			' been requested.
			If bCheckConvergence Then
				bContinue = nCount < mnNumEpochs And Not bChanged And Not mbQuit
			Else
				bContinue = nCount < mnNumEpochs And Not mbQuit
			End If

			' Plateau stop: once more than mnConvergenceStop generations have run, training ends
			' if the best certainty equals the value recorded mnConvergenceStop generations
			' earlier. Example: with a stop of 20, generation 35 is compared with generation 15.
			If nCount > mnConvergenceStop Then
				bContinue = bContinue And Not afCertainty(nCount - mnConvergenceStop) = afCertainty(nCount)
			End If
		Loop While bContinue

		For i = 0 To mnNumInputs - 1
			For j = 0 To mnMaxBins - 1
				mafMatrix(i, j) = afPopulation(0, i, j)
			Next j
		Next i

		' nLastEpoch receives the number of generations run.
		nLastEpoch = CShort(nCount)

		Return mbQuit
	End Function

	''' <summary>
	''' Pairs candidates 2i and 2i + 1 among the first mnPopulation and writes their crossed
	''' children from index mnSurvivors onward, so the top mnSurvivors, the best after the last
	''' sort, survive unchanged. Then each bred slot from mnSurvivors to mnPopulation - 1 gets one
	''' random coefficient redrawn from the output grid with probability MutationRate percent.
	''' </summary>
	Public Sub Evolve(ByRef afPopulation(,,) As Single)
		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim nPrime As Integer
		Dim nRandomInput As Short
		Dim nRandomElement As Short
		Dim afCross(,,) As Single

		ReDim afCross(mnPopulation + mnSurvivors - 1, mnNumInputs - 1, mnMaxBins - 1)

		Randomize()

		For i = 0 To mnPopulation / 2 - 1
			' The cut point lies in 0..mnNumInputs - 1. Inputs before it keep their own parent's
			' bins and the rest are swapped. Example: with 4 inputs and a cut at 2, each child
			' keeps inputs 0 and 1 and takes inputs 2 and 3 from the other parent.
			nRandomInput = CShort(Rnd() * (mnNumInputs - 1) + 0.5)
			For j = 0 To mnNumInputs - 1
				For k = 0 To manBins(j) - 1
					If j < nRandomInput Then
						afCross(2 * i, j, k) = afPopulation(2 * i, j, k)
						afCross(2 * i + 1, j, k) = afPopulation(2 * i + 1, j, k)
					Else
						afCross(2 * i, j, k) = afPopulation(2 * i + 1, j, k)
						afCross(2 * i + 1, j, k) = afPopulation(2 * i, j, k)
					End If
				Next k
			Next j
		Next i

		' Children overwrite slots mnSurvivors to mnSurvivors + mnPopulation - 1.
		For i = 0 To mnPopulation - 1
			For j = 0 To mnNumInputs - 1
				For k = 0 To manBins(j) - 1
					afPopulation(i + mnSurvivors, j, k) = afCross(i, j, k)
				Next k
			Next j
		Next i

		For i = mnSurvivors To mnPopulation - 1
			' MutationRate is read as a percentage: with 5, about one bred candidate in twenty
			' gets a new value.
			If mnMutationRate > Rnd() * 100 Then
				nRandomInput = CShort(Rnd() * mnNumInputs - 0.5)
				nRandomElement = CShort(Rnd() * mnMaxBins - 0.5)
				nPrime = CInt(Max(((Rnd() * 99) + 1), 1))
				afPopulation(i, nRandomInput, nRandomElement) = mafOutputGrid(nPrime - 1) + Rnd() * (mafOutputGrid(nPrime) - mafOutputGrid(nPrime - 1))
			End If
		Next i

	End Sub
	
	''' <summary>
	''' Averages the coefficients of the bins that the active inputs fall in; inputs whose flag is
	''' False are ignored. Example: two active inputs with coefficients 4 and 8 give 6. The result
	''' is 0 when no input is active or no matrix is loaded.
	''' </summary>
	Public Function RunFuzzyLogic(ByVal afInputs() As Single, ByVal abInputs() As Boolean) As Single
		Dim nInput As Integer
		Dim fActive As Single
		Dim fSum As Single
		Dim nSamples As Integer
		Dim fUnknown As Single
		Dim fHigh As Single
		Dim nCenter As Integer

		If mafMatrix Is Nothing Then Exit Function

		For nInput = 0 To mnNumInputs - 1
			If abInputs(nInput) Then
				fActive = GetCoefficient(nInput, afInputs(nInput), fUnknown, fHigh, nCenter)
				fSum += fActive
				nSamples += 1
			End If
		Next nInput

		If nSamples = 0 Then
			RunFuzzyLogic = 0
		Else
			RunFuzzyLogic = fSum / nSamples
		End If
	End Function

	''' <summary>
	''' Maps a value to its output-grid interval number: 0 at or below the lowest level, n when it
	''' lies in (level n - 1, level n], and 100 above the top. Example: levels 0, 0.1, ..., 10 and
	''' the value 2.55 give 26.
	''' </summary>
	Public Function RescaleScore(ByVal fValue As Double) As Single
		Dim n As Integer

		If fValue <= mafOutputGrid(0) Then Return 0

		' find bin
		For n = 1 To GRID_POINTS
			If fValue > mafOutputGrid(n - 1) And fValue <= mafOutputGrid(n) Then
				Return n
			End If
		Next n

		Return 100
	End Function

	''' <summary>
	''' In per-symbol mode, or when the data hold fewer than 5% more samples than requested, it
	''' returns copies of the input arrays and marks every row of the data table as used. Otherwise
	''' it draws nNumSamples distinct rows at random, copies them out, and sets Use on each chosen
	''' row's Rec (index + 1). GetSortedData and GetSortedTargetPerBin read only rows marked Use.
	''' Rows not drawn keep whatever Use value they already had.
	''' </summary>
	Public Function ResizeDataSet(ByVal afDataSetIn(,) As Single, ByVal abConditionIn(,) As Boolean, ByVal afTargetIn() As Single, _
	ByRef	afDataSetOut(,) As Single, ByRef abConditionOut(,) As Boolean, ByRef afTargetOut() As Single, _
	ByVal nSize As Integer, ByVal nNumSamples As Integer, _
	ByVal sUniqueID As String, ByVal bLong As Boolean) As Integer

		Dim abFound() As Boolean
		Dim nIndex As Integer
		Dim nInput As Integer
		Dim nRandomIndex As Integer
		Dim nHigh As Integer
		Dim nLow As Integer
		Dim sTable As String
		Dim oConn As CADOConnection

		oConn = New CADOConnection(DB_PROVIDER_STRING & msPath)
		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)

		' Example: with 10,000 rows and 9,600 requested, 10,000 is below 1.05 × 9,600 = 10,080, so
		' every row is kept.
		If nSize < 1.05 * nNumSamples Or Not mbGlobal Then
			afDataSetOut = CType(afDataSetIn.Clone, Single(,))
			abConditionOut = CType(abConditionIn.Clone, Boolean(,))
			afTargetOut = CType(afTargetIn.Clone, Single())

			oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Use] = True")

			oConn.Close()
			oConn.Dispose()

			Return nSize
		End If

		nHigh = nSize - 1
		nLow = 0

		Try
			ReDim abFound(nHigh)
			ReDim afTargetOut(nNumSamples - 1)
			ReDim afDataSetOut(mnNumInputs - 1, nNumSamples - 1)
			ReDim abConditionOut(mnNumInputs - 1, nNumSamples - 1)
			ReDim abConditionOut(mnNumInputs - 1, nNumSamples - 1)
			
			For nIndex = 0 To nNumSamples - 1
TryAgain:
				Randomize()
				' Uniform index in nLow..nHigh. Randomize reseeds before every draw.
				nRandomIndex = Int((nHigh - nLow + 1) * Rnd()) + nLow
				If Not abFound(nRandomIndex) = True Then
					For nInput = 0 To mnNumInputs - 1
						afDataSetOut(nInput, nIndex) = afDataSetIn(nInput, nRandomIndex)
					Next nInput
					For nInput = 0 To mnNumInputs - 1
						abConditionOut(nInput, nIndex) = abConditionIn(nInput, nRandomIndex)
					Next nInput
					afTargetOut(nIndex) = afTargetIn(nRandomIndex)
					oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Use] = True WHERE [Rec] = " & nRandomIndex + 1)
					abFound(nRandomIndex) = True
				Else
					' A row already drawn causes another draw, so the loop slows as the chosen
					' share grows.
					GoTo TryAgain
				End If


				If nIndex Mod 250 = 0 Then
					RaiseEvent Message("", TL("%1%", Format(nIndex / nNumSamples * 100, "#.00")))
				End If

			Next nIndex

			RaiseEvent Message("", TL("%1%", Format(GRID_POINTS, "#.00")))

			oConn.Close()
			oConn.Dispose()

			Return nNumSamples

		Catch eOutOfMemory As System.OutOfMemoryException
			' Running out of memory shows advice and rethrows the error wrapped in CException. Any
			' other error is rethrown after the connection is closed.
			oConn.Close()
			oConn.Dispose()
			MsgBox(TL("Try collecting fewer data samples (use a smaller data collection period and/or symbol list)."), vbExclamation, TL("Insufficient memory"))
			Throw New CException(Err.Number, Err.Description, eOutOfMemory)
		Catch eOther As System.Exception
			oConn.Close()
			oConn.Dispose()
			Throw

		End Try

	End Function

	''' <summary>
	''' Builds the bin layout and statistics of every input, then the output grid. Ordinary inputs
	''' read their values sorted ascending from the used rows and are cut into NumBins bins of
	''' roughly equal counts of active samples, each cut value becoming a boundary. Type 1 and 2
	''' inputs get fixed boundaries and statistics over the rows whose value equals the bin number.
	''' CalculateStatistics then adds spread and quartiles, and the output grid spans the smallest
	''' to the largest bin average in GRID_POINTS equal steps.
	''' </summary>
	Public Sub CreateGrid(ByVal afDataSet(,) As Single, ByVal afTarget() As Single, ByVal abCondition(,) As Boolean,ByVal lSize As Long, ByVal anInputTypes() As Integer, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String)
		Dim nInput As Integer
		Dim nBin As Integer
		Dim nIndex As Integer
		Dim nCount As Integer
		Dim nPrevBin As Integer
		Dim abCondPerf() As Boolean
		Dim afDataPerf() As Single
		Dim afTargetPerf() As Single
		Dim nNumber As Integer
		Dim nSum As Integer
		Dim nPass As Integer
		Dim fSum As Single
		Dim fSum2 As Single
		Dim fMin As Single
		Dim fMax As Single
		Dim fValue As Single
		Dim nSamples As Integer
		Dim sMessage As String
		Dim nSize As Integer
		Dim afMatrix(,) As Single

		' The output grid is recreated empty here and filled only at the very end, so a
		' cancellation leaves it all zeros.
		ReDim mafOutputGrid(GRID_POINTS)

		ReDim mabPerf(mnNumInputs - 1)

		SetBinArray(anInputTypes)

		ReDim mafGrid(mnNumInputs - 1, mnGridPoints - 1)

		ReDim afMatrix(mnNumInputs - 1, mnMaxBins - 1)

		ReDim matVariableStats(mnNumInputs - 1)

		For nInput = 0 To mnNumInputs - 1
			nSize = manBins(nInput)
			ReDim matVariableStats(nInput).afAvg(nSize - 1)
			ReDim matVariableStats(nInput).afMedian(nSize - 1)
			ReDim matVariableStats(nInput).afMax(nSize - 1)
			ReDim matVariableStats(nInput).afMin(nSize - 1)
			ReDim matVariableStats(nInput).afBinHigh(nSize - 1)
			ReDim matVariableStats(nInput).afBinLow(nSize - 1)
			ReDim matVariableStats(nInput).anSamples(nSize - 1)

			ReDim matVariableStats(nInput).afStDev(nSize - 1)
			ReDim matVariableStats(nInput).afQuartileUp(nSize - 1)
			ReDim matVariableStats(nInput).afQuartileDown(nSize - 1)

			With matVariableStats(nInput)
				' Any type other than 1 or 2 takes the sorted, equal-count path below.
				mabPerf(nInput) = Not anInputTypes(nInput) = 1 And Not anInputTypes(nInput) = 2

				If mabPerf(nInput) Then
					nNumber = GetSortedData(sUniqueID, afDataPerf, abCondPerf, afTargetPerf, bLong, sSymbol, nInput + 1)
					If nNumber > 0 Then
						nSum = 0
						For nIndex = 0 To nNumber - 1
							If abCondPerf(nIndex) Then nSum += 1
						Next nIndex

						' Target count per bin is the active samples divided by NumBins, rounded
						' on assignment; for example, 1,000 active samples and 10 bins give 100.
						nPass = nSum / mnNumBins

						nCount = 0
						nIndex = 0
						fSum = 0
						fSum2 = 0
						fMin = Single.PositiveInfinity
						fMax = Single.NegativeInfinity

						For nBin = 0 To nNumber - 1
							If abCondPerf(nBin) Then
								nIndex += 1
								nSamples += 1

								fValue = afTargetPerf(nBin)

								fSum += fValue
								' fSum2 accumulates the input value, and its mean is stored in
								' afMedian.
								fSum2 += afDataPerf(nBin)

								fMin = Min(fMin, fValue)
								fMax = Max(fMax, fValue)

								' nIndex is the running count of active samples. A bin closes when
								' that count reaches nPass, and the input value at that point
								' becomes the boundary.
								If nIndex >= nPass Then
									If nCount < mnNumBins - 1 Then
										mafGrid(nInput, nCount) = afDataPerf(nBin)
									End If

									' Following rows with the same input value are pulled into the
									' closing bin, so equal values never straddle a boundary and a
									' bin can hold more than its target count.
									Do While nBin < nNumber - 1 AndAlso afDataPerf(nBin + 1) = afDataPerf(nBin)
										nBin = nBin + 1
										If abCondPerf(nBin) Then
											nIndex += 1
											nSamples += 1

											fValue = afTargetPerf(nBin)

											fSum += fValue
											fSum2 += afDataPerf(nBin)

											fMin = Min(fMin, fValue)
											fMax = Max(fMax, fValue)

										End If
									Loop

									' The sample count and its bounds are recorded for the bin
									' being closed, numbered by nCount.
									.anSamples(nCount) = nSamples

									If nCount = 0 Then
										.afBinLow(nCount) = Single.NegativeInfinity
									Else
										.afBinLow(nCount) = mafGrid(nInput, nCount - 1)
									End If
									If nCount = mnNumBins - 1 Then

										.afBinHigh(nCount) = Single.PositiveInfinity
									Else
										.afBinHigh(nCount) = mafGrid(nInput, nCount)
									End If

									.afAvg(nCount) = fSum / nSamples
									.afMedian(nCount) = fSum2 / nSamples
									.afMin(nCount) = fMin
									.afMax(nCount) = fMax

									nCount += 1
									fSum = 0
									fSum2 = 0
									nSamples = 0
									fMin = Single.PositiveInfinity
									fMax = Single.NegativeInfinity

									' The next threshold is the total already binned plus one more
									' share, capped at the total. Example: with 1,000 active
									' samples and 10 bins, a first bin that closed at 104 because
									' of ties gives a next threshold of 204.
									nPass = 0
									For nPrevBin = 0 To nCount - 1
										nPass += .anSamples(nPrevBin)
									Next nPrevBin
									nPass += CInt(nSum / mnNumBins)

									If nPass > nSum Then
										nPass = nSum
									End If
									' The scan stops once NumBins bins are closed.
									If nCount = mnNumBins Then Exit For
								End If
							End If
						Next nBin
					End If
				Else


					' Type 1 and 2 inputs store the category values themselves as boundaries, so
					' FindBin puts the value 0 in the first bin, 1 in the second and 2 in the
					' third.
					mafGrid(nInput, 0) = 0
					mafGrid(nInput, 1) = 1
					If anInputTypes(nInput) = 2 Then
						mafGrid(nInput, 2) = 2
					End If


					sMessage = TL("Creating Grid for " & IIf(bLong, "Long", "Short") & " Matrix (Variable " & nInput + 1 & " of " & mnNumInputs & ").")
					' nSize is this input's bin count, set at the top of the loop.
					For nBin = 0 To nSize - 1
						nNumber = 0
						fSum2 = 0
						nSamples = 0
						fMin = Single.PositiveInfinity
						fMax = Single.NegativeInfinity

						For nIndex = 0 To lSize - 1
							' Only rows whose value equals the bin number and whose condition is
							' active count, and lSize bounds the scan.
							If afDataSet(nInput, nIndex) = nBin AndAlso abCondition(nInput, nIndex) Then
								fValue = afTarget(nIndex)

								fMin = Min(fMin, fValue)
								fMax = Max(fMax, fValue)

								fSum2 += fValue
								nNumber += 1
							End If


							If nIndex Mod 250 = 0 Then
								RaiseEvent Message(sMessage, TL("%1%", Format((nIndex * (nBin + 1) / (lSize * nSize)) * 100, "#.00")))
							End If

						Next nIndex

						If nNumber > 0 Then
							.afAvg(nBin) = fSum2 / nNumber
							.afMin(nBin) = fMin
							.afMax(nBin) = fMax
							.anSamples(nBin) = nNumber

						End If
						' Discrete bins record their own number as the median and as both bounds.
						' The equal bounds make GetSortedTargetPerBin select that exact value.
						.afMedian(nBin) = nBin
						.afBinLow(nBin) = nBin
						.afBinHigh(nBin) = nBin
					Next nBin

				End If

				goProcess.DoEvents(True)

				If mbQuit Then Exit Sub

			End With
		Next nInput

		' Runs after every input has its bins and averages, and the output grid below depends on
		' those averages.
		CalculateStatistics(sUniqueID, sSymbol, bLong)
		If mbQuit Then Exit Sub

		fMin = Single.PositiveInfinity
		fMax = Single.NegativeInfinity
		For nInput = 0 To mnNumInputs - 1
			With matVariableStats(nInput)
				For nBin = 0 To manBins(nInput) - 1
					fMin = Min(.afAvg(nBin), fMin)
					fMax = Max(.afAvg(nBin), fMax)
				Next nBin
			End With
		Next nInput

		' Example: bin averages from -2 to 8 give levels -2, -1.9, ..., 8, one per step of (8 -
		' -2) / GRID_POINTS.
		For nBin = 0 To GRID_POINTS
			mafOutputGrid(nBin) = fMin + (fMax - fMin) * nBin / GRID_POINTS
		Next nBin

	End Sub

	''' <summary>
	''' Loads every sample of one side into column-per-sample arrays: inputs, condition flags and
	''' the target. A COUNT query sizes them first. In global mode rows are read in chunks of
	''' 100,000 by the Rec column until a chunk is empty; in per-symbol mode a single query filtered
	''' by symbol reads them all. Returns the count, or 0 when the table is missing or holds no
	''' matching rows.
	''' </summary>
	Public Function GetDataSet(ByVal sUniqueID As String, ByRef afData(,) As Single, ByRef abCondition(,) As Boolean, ByRef afTarget() As Single, ByVal bLong As Boolean, ByVal sSymbol As String) As Integer
		Dim nIndex As Integer
		Dim nInput As Integer
		Dim sTable As String
		Dim sSQL As String
		Dim dtData As DataTable
		Dim nNumber As Integer
		Dim nRows As Integer
		Dim nCount As Integer
		Dim nIteration As Integer
		Dim nFinal As Integer
		Dim sMessage As String
		Dim bTableExists As Boolean
		Dim cmdCount As System.Data.OleDb.OleDbCommand
		Dim conMain As System.Data.OleDb.OleDbConnection
		Dim oConn As CADOConnection

		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)
		oConn = New CADOConnection(DB_PROVIDER_STRING & msPath)
		oConn.Open()
		bTableExists = oConn.TableExists(sTable)
		oConn.Close()
		oConn.Dispose()

		If Not bTableExists Then Exit Function

		conMain = New System.Data.OleDb.OleDbConnection(DB_PROVIDER_STRING & msPath)

		sSQL = "SELECT COUNT (*) FROM [" & sTable & "]" & AddWhereStatement(sSymbol)

		conMain.Open()
		cmdCount = New System.Data.OleDb.OleDbCommand(sSQL, conMain)

		nNumber = CInt(cmdCount.ExecuteScalar())
		cmdCount.Dispose()
		cmdCount = Nothing
		conMain.Close()
		conMain.Dispose()

		If nNumber <= 0 Then
			Exit Function
		End If

		Try
			ReDim afData(mnNumInputs - 1, nNumber - 1)
			ReDim abCondition(mnNumInputs - 1, nNumber - 1)
			ReDim afTarget(nNumber - 1)

			oConn = New CADOConnection(DB_PROVIDER_STRING & msPath)
			oConn.Open()

			sSQL = "SELECT * FROM [" & sTable & "]" & AddWhereStatement(sSymbol)

			Do
				RaiseEvent Message("", TL("%1%", Format(0, "#.00")) & IIf(nIteration > 0, " (" & nIteration + 1 & ").", ""))

				nCount = nIteration * 100000
				nFinal = (nIteration + 1) * 100000
				' Chunk k covers Rec in (k × 100,000, (k + 1) × 100,000]. Each row goes to nCount
				' plus its position in the chunk, so the fifth row of chunk 2 lands at index
				' 200,004.
				dtData = oConn.GetDataTable(sSQL & IIf(mbGlobal, " WHERE [Rec] > " & nCount & " AND [Rec] <= " & nFinal, ""), sTable)
				If dtData Is Nothing OrElse dtData.Rows.Count = 0 Then Exit Do
				nRows = dtData.Rows.Count

				For nIndex = 0 To nRows - 1
					afTarget(nCount + nIndex) = dtData.Rows(nIndex).Item("Target")
					For nInput = 1 To mnNumInputs
						afData(nInput - 1, nCount + nIndex) = dtData.Rows(nIndex).Item("Input" & nInput)
					Next nInput
					For nInput = 1 To mnNumInputs
						' Condition columns convert implicitly to Boolean.
						abCondition(nInput - 1, nCount + nIndex) = dtData.Rows(nIndex).Item("Condition" & nInput)
					Next nInput

					If nIndex Mod 250 = 0 Then
						sMessage = TL("%1%", Format(nIndex / nRows * 100, "#.00"))
						If nIteration > 0 Then
							sMessage &= " (" & nIteration + 1 & ")."
						End If
						RaiseEvent Message("", sMessage)
					End If

				Next nIndex

				dtData.Dispose()
				dtData = Nothing

				' Per-symbol mode reads everything in one query, so it leaves after the first
				' pass.
				If Not mbGlobal Then Exit Do

				nIteration += 1
			Loop

			oConn.Close()
			oConn.Dispose()

			RaiseEvent Message("", TL("%1%", Format(GRID_POINTS, "#.00")))

			GetDataSet = nNumber

		Catch eOutOfMemory As System.OutOfMemoryException
			MsgBox(TL("Try collecting fewer data samples (use a smaller data collection period and/or symbol list)."), vbExclamation, TL("Insufficient memory"))
			Throw New CException(Err.Number, Err.Description, eOutOfMemory)

		End Try
	End Function

	''' <summary>
	''' Reads one input's values, condition flags and targets from the rows marked Use, sorted
	''' ascending by that input, which CreateGrid's equal-count cutting depends on. Returns nIndex,
	''' which equals the row count after the loop and 0 when the query fails.
	''' </summary>
	Private Function GetSortedData(ByVal sUniqueID As String, ByRef afData() As Single, ByRef abCondition() As Boolean, ByRef afTarget() As Single, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal nVariable As Integer) As Integer
		Dim nIndex As Integer
		Dim sSQL As String
		Dim sTable As String
		Dim dtData As DataTable
		Dim nNumber As Integer
		Dim sStatus As String
		Dim sInput As String
		Dim sCondition As String
		Dim sTarget As String
		Dim oConn As CADOConnection

		oConn = New CADOConnection(DB_PROVIDER_STRING & msPath)
		sStatus = TL("Creating Grid for " & IIf(bLong, "Long", "Short") & " Matrix (Variable " & nVariable & " of " & mnNumInputs & ").")
		sInput = "Input" & nVariable
		sCondition = "Condition" & nVariable
		sTarget = "Target"

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)
		sSQL = "SELECT " & sInput & ", " & sCondition & ", " & sTarget & " FROM [" & sTable & "]" & AddWhereStatement(sSymbol)
		' AddWhereStatement adds a WHERE clause only outside global mode, so the Use filter joins
		' with WHERE in global mode and with AND otherwise.
		sSQL &= IIf(mbGlobal, " WHERE ", " AND ") & "USE = True"
		sSQL &= " ORDER BY " & sInput & " ASC"

		dtData = oConn.GetDataTable(sSQL, sTable)
		If Not dtData Is Nothing Then
			nNumber = dtData.Rows.Count

			ReDim afData(nNumber - 1)
			ReDim abCondition(nNumber - 1)
			ReDim afTarget(nNumber - 1)
			For nIndex = 0 To nNumber - 1
				afTarget(nIndex) = dtData.Rows(nIndex).Item(sTarget)
				afData(nIndex) = dtData.Rows(nIndex).Item(sInput)
				abCondition(nIndex) = dtData.Rows(nIndex).Item(sCondition)

				If nIndex Mod 250 = 0 Then
					RaiseEvent Message(sStatus, TL("%1%", Format(nIndex / nNumber * 100, "#.00")))
				End If
			Next nIndex

			RaiseEvent Message(sStatus, TL("%1%", Format(GRID_POINTS, "#.00")))

			dtData.Dispose()
			dtData = Nothing
		End If

		oConn.Close()
		oConn.Dispose()

		Return nIndex
	End Function

	''' <summary>
	''' Returns, in ascending order, the targets of used rows whose input lies in (fBinLow,
	''' fBinHigh] and whose condition is active. The ascending order lets CalculateStatistics pick
	''' quartiles by position.
	''' </summary>
	Private Function GetSortedTargetPerBin(ByVal sUniqueID As String, ByRef afTarget() As Single, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal nVariable As Integer, ByVal fBinLow As Single, ByVal fBinHigh As Single) As Integer
		Dim nIndex As Integer
		Dim sSQL As String
		Dim sTable As String
		Dim dtData As DataTable
		Dim nNumber As Integer
		Dim oConn As CADOConnection

		oConn = New CADOConnection(DB_PROVIDER_STRING & msPath)

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)

		sSQL = "SELECT * FROM [" & sTable & "]" & AddWhereStatement(sSymbol)
		sSQL &= IIf(mbGlobal, " WHERE ", " AND ") & "USE = True"
		' Equal bounds match the value exactly, and an infinite bound drops that side of the
		' range.
		If fBinLow = fBinHigh Then
			sSQL &= " AND Input" & nVariable & " = " & NumericToUS(fBinHigh)
		Else
			If Not Single.IsNegativeInfinity(fBinLow) Then
				sSQL &= " AND Input" & nVariable & " > " & NumericToUS(fBinLow)
			End If
			If Not Single.IsPositiveInfinity(fBinHigh) Then
				sSQL &= " AND Input" & nVariable & " <= " & NumericToUS(fBinHigh)
			End If
		End If
		sSQL &= " AND Condition" & nVariable & " = True"
		sSQL &= " ORDER BY Target ASC"
		dtData = oConn.GetDataTable(sSQL, sTable)
		If Not dtData Is Nothing Then
			nNumber = dtData.Rows.Count

			ReDim afTarget(nNumber - 1)

			For nIndex = 0 To nNumber - 1
				afTarget(nIndex) = dtData.Rows(nIndex).Item("Target")
			Next nIndex

			dtData.Dispose()
			dtData = Nothing
		End If

		oConn.Close()
		oConn.Dispose()

		Return nNumber
	End Function

	''' <summary>
	''' Empty in global mode. Otherwise it is a WHERE clause on Symbol with a leading space, so
	''' callers add further conditions with AND.
	''' </summary>
	Public Function AddWhereStatement(ByVal sSymbol As String) As String
		Dim sSQL As String = ""

		If Not mbGlobal Then
			sSQL &= " WHERE Symbol = '" & SQLFixup(sSymbol) & "'"
		End If

		AddWhereStatement = sSQL
	End Function

	''' <summary>
	''' Changing Inputs or NumBins does not resize any array; SetBinArray and a reload or rebuild
	''' must follow before binning.
	''' </summary>
	Public Property Inputs() As Short
		Get
			Inputs = mnNumInputs
		End Get
		Set(ByVal Value As Short)
			mnNumInputs = Value
		End Set
	End Property

	Public Property NumBins() As Short
		Get
			NumBins = mnNumBins
		End Get
		Set(ByVal Value As Short)
			mnNumBins = Value
		End Set
	End Property

	Public Property Population() As Integer
		Get
			Population = mnPopulation
		End Get
		Set(ByVal Value As Integer)
			mnPopulation = Value
		End Set
	End Property

	Public Property Survivors() As Short
		Get
			Survivors = mnSurvivors
		End Get
		Set(ByVal Value As Short)
			mnSurvivors = Value
		End Set
	End Property

	Public Property MutationRate() As Short
		Get
			MutationRate = mnMutationRate
		End Get
		Set(ByVal Value As Short)
			mnMutationRate = Value
		End Set
	End Property

	Public Property ConvergenceStop() As Integer
		Get
			ConvergenceStop = mnConvergenceStop
		End Get
		Set(ByVal Value As Integer)
			mnConvergenceStop = Value
		End Set
	End Property

	Public Property Epochs() As Integer
		Get
			Epochs = mnNumEpochs
		End Get
		Set(ByVal Value As Integer)
			mnNumEpochs = Value
		End Set
	End Property

	Public Property MaxSamples() As Integer
		Get
			MaxSamples = mnMaxSamples
		End Get
		Set(ByVal Value As Integer)
			mnMaxSamples = Value
		End Set
	End Property

	Public Property WarmUp() As Integer
		Get
			WarmUp = mnWarmUp
		End Get
		Set(ByVal Value As Integer)
			mnWarmUp = Value
		End Set
	End Property

	''' <summary>
	''' Only sets the flag. Training, grid building and statistics loops notice it at their next
	''' check and return early.
	''' </summary>
	Public Sub Quit(ByVal bStop As Boolean)
		mbQuit = bStop
	End Sub

	Public Property Path() As String
		Get
			Path = msPath
		End Get
		Set(ByVal Value As String)
			msPath = Value
		End Set
	End Property

	Public Property TrainFor() As enuTrainFor
		Get
			TrainFor = mnTrainFor
		End Get
		Set(ByVal Value As enuTrainFor)
			mnTrainFor = Value
		End Set
	End Property

	Public Property Automatic() As Boolean
		Get
			Automatic = mbAutomatic
		End Get
		Set(ByVal Value As Boolean)
			mbAutomatic = Value
		End Set
	End Property

	Public Property DataMining() As Boolean
		Get
			DataMining = mbDataMining
		End Get
		Set(ByVal Value As Boolean)
			mbDataMining = Value
		End Set
	End Property

	Public Property BackTest() As Boolean
		Get
			BackTest = mbBackTest
		End Get
		Set(ByVal Value As Boolean)
			mbBackTest = Value
		End Set
	End Property

	Public Property BarsPriorTo() As Integer
		Get
			BarsPriorTo = mnBarsPriorTo
		End Get
		Set(ByVal Value As Integer)
			mnBarsPriorTo = Value
		End Set
	End Property

	Public Property LastDate() As Date
		Get
			LastDate = mdLastDate
		End Get
		Set(ByVal Value As Date)
			mdLastDate = Value
		End Set
	End Property

	''' <summary>
	''' Controls the table layout and every query filter, so it must match the mode in which the
	''' tables were created.
	''' </summary>
	Public Property [Global]() As Boolean
		Get
			[Global] = mbGlobal
		End Get
		Set(ByVal Value As Boolean)
			mbGlobal = Value
		End Set
	End Property

	Public Property Manual() As Boolean
		Get
			Manual = mbManual
		End Get
		Set(ByVal Value As Boolean)
			mbManual = Value
		End Set
	End Property

	''' <summary>
	''' Keeps the passed array itself as the certainty history, with the epoch count that
	''' SaveMatrixData loops up to. An array from PerformTraining fits, since it is indexed by
	''' generation from 1.
	''' </summary>
	Public Sub SetCertainty(ByVal nLastEpoch As Integer, ByVal afCertainty() As Single)
		mnLastEpoch = nLastEpoch
		mafCertainty = afCertainty
	End Sub

End Class
