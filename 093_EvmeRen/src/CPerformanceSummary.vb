' Builds a performance summary report of back-test and forward-test trade statistics for a
' profile's strategies, either across all symbols or for one symbol at a time. Initialize must run
' first: it stores the report settings, checks that at least one strategy has orders, and creates
' the schema-based DataSet that GenerateReport needs. Each Setup routine loads orders through a
' single reused COrders object and writes one row per item into the Perf_Summ tables. Each row
' holds an "All Strategies" total, a named strategy or the best strategy. SetDataSources binds
' these tables to a Crystal report, and string parameters supply the title, profile, period,
' strategy, symbol and scope.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports dao
Imports CallaRo
Imports CallaRo.enuResultsType
Imports PelviLix

<ComClass("2A4F9725-F068-4E7C-8F76-E04C6904B10A", "9533A956-75FA-400E-BBA1-CC8C49AB4504")>
Public Class CPerformanceSummary
#Region "  DECLARATIONS"
	' Main Data Disk items
	' NOTE: This was passed from the Data Manager DLL,  so I don't have to instantiate a Data Manager
	' to get to the database.  This will save memory as well as allow me to update the sub population.
	Private moDBResults As Database
	
	''' <summary>
	''' The table and column names written by the Setup routines must all exist in this schema,
	''' because rows are built from the tables it defines.
	''' </summary>
	Private Const STATS_DS_SCHEMA_NAME As String = "Performance_Summary.xsd"
	Private Const STATS_DS_NAME As String = "Performance_Summary"
	Private Const REPORT_TITLE As String = "Performance Summary Report"
	Private msProfileName As String
	Private masStrategyNames() As String
	Private msBestStrategy As String
	''' <summary>
	''' Together with mnCompression, this is passed to every LoadOrders and GetSymbols call and used
	''' to build the PERIODICITY report text.
	''' </summary>
	Private mnPeriodicity As enuPeriodicity
	Private mnCompression As Short
	Private mtSettings As CallaRo.TypeAnalyzeSettings
	Private moStats As DataSet
#End Region
	
	Public Sub New()
		MyBase.New()
	End Sub
	
	Public Sub New(ByVal oDBResults As Database)
		MyBase.New()
		
		Call SetResultsDatabase(oDBResults)
	End Sub
	
	Public Sub SetResultsDatabase(ByVal oDBResults As Database)
		moDBResults = oDBResults
	End Sub
	
	''' <summary>
	''' Returns True only when the DataSet was created; a False result leaves any existing moStats
	''' unchanged, so GenerateReport keeps using whatever state it already had.
	''' </summary>
	Public Function Initialize(ByVal sProfileName As String, ByRef asStrategyNames() As String, ByVal sBestStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As CallaRo.TypeAnalyzeSettings) As Boolean
		
		Dim nIndex As Integer
		Dim oOrders As COrders
		Dim bNoTrades As Boolean
		
		msProfileName = sProfileName
		masStrategyNames = asStrategyNames
		' An empty or missing best-strategy name falls back to the combined "All Strategies" label
		' used elsewhere.
		If Not String.IsNullOrEmpty(sBestStrategy) Then
			msBestStrategy = sBestStrategy
		Else
			msBestStrategy = "All Strategies"
		End If
		mnPeriodicity = nPeriodicity
		mnCompression = nCompression
		mtSettings = tSettings
		
		' When the name array is Nothing or empty, both checks fail, the function keeps its
		' default False, and moStats is not created.
		If Not masStrategyNames Is Nothing Then
			If masStrategyNames.Length > 0 Then
				'----- GET BEST STRODIES -----
				oOrders = New COrders(moDBResults)
				' This starts True and is ANDed with "this strategy has no orders" for each
				' strategy. With order counts 0, 5, 0 it goes True, False, False, so one strategy
				' with orders is enough to continue.
				bNoTrades = True
				For nIndex = 0 To masStrategyNames.Length - 1
					' The same COrders instance is re-initialized and reloaded for each strategy,
					' then disposed once after the loop.
					Call oOrders.Initialize(masStrategyNames(nIndex), mtSettings, goProfileIni.LoadData("OmniScans", "ActiveList", ""))
					Call oOrders.LoadOrders(mnPeriodicity, mnCompression)
					bNoTrades = bNoTrades And (oOrders.NumOrders(enuTradeTypes.enuBoth) <= 0)
				Next 
				Call oOrders.Dispose()
				If bNoTrades Then
					Initialize = False
					Exit Function
				End If
				moStats = New DataSet(STATS_DS_NAME)
				Call CCrystalUtils.SetFromXMLSchema(moStats, STATS_DS_SCHEMA_NAME)
				Initialize = True
			End If
		End If
	End Function
	
	''' <summary>
	''' Does nothing until a successful Initialize has created moStats; the strategy report type
	''' shows the Crystal report directly, and any other type opens the symbol picker.
	''' </summary>
	Public Sub GenerateReport(ByVal bPrint As Boolean, ByVal nReportType As enuReportTypes)
		If (moStats Is Nothing) Then
			Exit Sub
		End If
		If nReportType = enuReportTypes.enuStrategyReport Then
			Call GenerateStrategySummary(bPrint)
		Else
			Call GenerateSymbolSummary()
		End If
	End Sub
	
    ''' <summary>
    ''' Rows are cleared from every table before refilling, so repeated calls for different symbols
    ''' each show only that symbol's rows.
    ''' </summary>
    Friend Function GetSymbolReport(ByVal sSymbol As String) As CReportPerformanceSummary
        Dim oRpt As CReportPerformanceSummary
        Dim oTable As DataTable

        oRpt = New CReportPerformanceSummary
        For Each oTable In moStats.Tables
            oTable.Rows.Clear()
        Next

        Call SetupSymbolSummary(sSymbol)
        Call CCrystalUtils.SetDataSources(oRpt, moStats)

        oRpt.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
        oRpt.SetParameterValue("PROFILE_NAME", msProfileName)
        oRpt.SetParameterValue("PERIODICITY", CProfile.GetPeriod(mnPeriodicity, mnCompression).DescriptionNiceCaseTL())
        oRpt.SetParameterValue("STRATEGY_NAME", msBestStrategy)
        oRpt.SetParameterValue("SYMBOL", sSymbol)
        oRpt.SetParameterValue("REPORT_ON", "Symbol-Strategy")

        GetSymbolReport = oRpt
    End Function
	
	''' <summary>
	''' Fills the tables, binds them and sets the parameters before ShowReport, because the report
	''' reads both the data and the parameters when it is displayed or printed.
	''' </summary>
	Private Sub GenerateStrategySummary(ByVal bPrint As Boolean)
		Dim oRpt As CReportPerformanceSummary
		
		oRpt = New CReportPerformanceSummary

		Call SetupStrategySummary()
		Call CCrystalUtils.SetDataSources(oRpt, moStats)

		' A DSS run is marked only in the title; the data rows are built the same way.
		If mtSettings.bDSSEnabled = True Then
			Call oRpt.SetParameterValue("REPORT_TITLE", REPORT_TITLE & " (DSS)")
		Else
			Call oRpt.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
		End If
		Call oRpt.SetParameterValue("PROFILE_NAME", msProfileName)
		Call oRpt.SetParameterValue("PERIODICITY", CProfile.GetPeriod(mnPeriodicity, mnCompression).DescriptionNiceCaseTL())
		Call oRpt.SetParameterValue("STRATEGY_NAME", msBestStrategy)
		Call oRpt.SetParameterValue("SYMBOL", "ALL SYMBOLS")
		Call oRpt.SetParameterValue("REPORT_ON", "Strategy")
		
		Call CCrystalUtils.ShowReport(oRpt, enuReportTypes.enuCrystalReport, REPORT_TITLE, Nothing, bPrint, True)
	End Sub
	
	''' <summary>
	''' The symbol list comes from the "All Strategies" order set and is handed to the modal form
	''' together with this object; the form is disposed once the dialog closes.
	''' </summary>
	Private Sub GenerateSymbolSummary()
		Dim oSymbolReport As New frmSymbolReport
		Dim oOrders As COrders
		Dim asSymbols() As String
		
		oOrders = New COrders(moDBResults)
		Call oOrders.Initialize("All Strategies", mtSettings, goProfileIni.LoadData("OmniScans", "ActiveList", ""))
		asSymbols = oOrders.GetSymbols(mnPeriodicity, mnCompression)
		Call oOrders.Dispose()
		
		Call oSymbolReport.Initialize(Me, asSymbols)
		Call oSymbolReport.ShowDialog()
		Call oSymbolReport.Dispose()
		
	End Sub
	
	''' <summary>
	''' Each of the Both, Longs and Shorts tables gets the "All Strategies" row first and then one
	''' row per strategy, so two strategies give three rows per table; the best strategy goes only
	''' to the three AVG tables, one row each.
	''' </summary>
	Private Sub SetupStrategySummary()
		Dim nIndex As Integer
		Dim sStrategy As String
		Dim oOrders As COrders
		
		oOrders = New COrders(moDBResults)
		Call oOrders.Initialize("All Strategies", mtSettings, goProfileIni.LoadData("OmniScans", "ActiveList", ""))
		Call oOrders.LoadOrders(mnPeriodicity, mnCompression)
        Call SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, enuTradeTypes.enuBoth, "All Strategies", "", False)
        Call SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, enuTradeTypes.enuLongs, "All Strategies", "", False)
        Call SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, enuTradeTypes.enuShorts, "All Strategies", "", False)
		
		For nIndex = 0 To masStrategyNames.Length - 1
			sStrategy = masStrategyNames(nIndex)
			Call oOrders.Initialize(sStrategy, mtSettings, goProfileIni.LoadData("OmniScans", "ActiveList", ""))
            Call oOrders.LoadOrders(mnPeriodicity, mnCompression)
            Call SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, enuTradeTypes.enuBoth, sStrategy, "", False)
            Call SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, enuTradeTypes.enuLongs, sStrategy, "", False)
            Call SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, enuTradeTypes.enuShorts, sStrategy, "", False)
		Next 
		
        ' When no best strategy was given, msBestStrategy is "All Strategies", so the AVG tables
        ' repeat the totals row.
        Call oOrders.Initialize(msBestStrategy, mtSettings, goProfileIni.LoadData("OmniScans", "ActiveList", ""))
        Call oOrders.LoadOrders(mnPeriodicity, mnCompression)
        Call SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Both"), oOrders, enuTradeTypes.enuBoth, msBestStrategy, "", False)
        Call SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Longs"), oOrders, enuTradeTypes.enuLongs, msBestStrategy, "", False)
        Call SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Shorts"), oOrders, enuTradeTypes.enuShorts, msBestStrategy, "", False)
		
		Call oOrders.Dispose()
	End Sub
	
	''' <summary>
	''' Uses the same row order as SetupStrategySummary, but passes the symbol and asks for
	''' symbol-based names, so each figure is limited to that symbol.
	''' </summary>
	Private Sub SetupSymbolSummary(ByVal sSymbol As String)
		Dim nIndex As Integer
		Dim sStrategy As String
		Dim oOrders As COrders
		
		oOrders = New COrders(moDBResults)
		Call oOrders.Initialize("All Strategies", mtSettings, goProfileIni.LoadData("OmniScans", "ActiveList", ""))
		Call oOrders.LoadOrders(mnPeriodicity, mnCompression)

		Call SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, enuTradeTypes.enuBoth, "All Strategies", sSymbol, True)
        Call SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, enuTradeTypes.enuLongs, "All Strategies", sSymbol, True)
        Call SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, enuTradeTypes.enuShorts, "All Strategies", sSymbol, True)
		
		For nIndex = 0 To masStrategyNames.Length - 1
			sStrategy = masStrategyNames(nIndex)
			Call oOrders.Initialize(sStrategy, mtSettings, goProfileIni.LoadData("OmniScans", "ActiveList", ""))
			Call oOrders.LoadOrders(mnPeriodicity, mnCompression)

			Call SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, enuTradeTypes.enuBoth, sStrategy, sSymbol, True)
            Call SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, enuTradeTypes.enuLongs, sStrategy, sSymbol, True)
            Call SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, enuTradeTypes.enuShorts, sStrategy, sSymbol, True)
		Next 
		
		Call oOrders.Initialize(msBestStrategy, mtSettings, goProfileIni.LoadData("OmniScans", "ActiveList", ""))
		Call oOrders.LoadOrders(mnPeriodicity, mnCompression)
        Call SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Both"), oOrders, enuTradeTypes.enuBoth, msBestStrategy, sSymbol, True)
        Call SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Longs"), oOrders, enuTradeTypes.enuLongs, msBestStrategy, sSymbol, True)
        Call SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Shorts"), oOrders, enuTradeTypes.enuShorts, msBestStrategy, sSymbol, True)
		
		Call oOrders.Dispose()
	End Sub
	
	''' <summary>
	''' Adds exactly one row to oTable; the Item column labels the row for the report.
	''' </summary>
	Private Sub SetupSummaryData(ByVal oTable As DataTable, ByVal oOrders As COrders, ByVal nOrderType As enuTradeTypes,  ByVal sStrategy As String, ByVal sSymbol As String, ByVal bSymbolBased As Boolean)
		Dim oRow As DataRow
		Dim sName As String
		
		If bSymbolBased Then
			' Symbol rows are named "symbol-strategy", so symbol XYZ with strategy S1 gives
			' "XYZ-S1"; strategy rows use the strategy name alone.
			sName = sSymbol & "-" & sStrategy
		Else
			sName = sStrategy
		End If
		
		oRow = oTable.NewRow
		oRow.Item("Item") = sName
		Call SetupSummaryRow(oRow, oOrders, nOrderType, sSymbol)
		Call oTable.Rows.Add(oRow)
	End Sub
	
	''' <summary>
	''' The statistics for the best-test period (BT columns) and the forward-test period (FT
	''' columns) use the same six COrders calls, each filtered by the symbol and trade type. When
	''' the symbol is the empty string passed by strategy rows, each call receives that value
	''' unchanged.
	''' </summary>
	Private Sub SetupSummaryRow(ByVal oRow As DataRow, ByVal oOrders As COrders, ByVal nOrderType As enuTradeTypes, ByVal sSymbol As String)
		With oRow
			.Item("BTTotalTrades") = oOrders.NumberofTrades(sSymbol, enuTestPeriod.enuBestTest, nOrderType)
			.Item("BTProfitableTrades") = oOrders.ProfitableTrades(sSymbol, enuTestPeriod.enuBestTest, nOrderType)
			.Item("BTAvgHitRate") = oOrders.AverageHitRate(sSymbol, enuTestPeriod.enuBestTest, nOrderType)
            .Item("BTAvgNetProfitSymbol") = oOrders.AverageNetProfitPctSymbol(sSymbol, enuTestPeriod.enuBestTest, nOrderType)
            .Item("BTAvgNetProfitTrade") = oOrders.AverageNetProfitPct(sSymbol, enuTestPeriod.enuBestTest, nOrderType)
			.Item("BTAvgTradeLength") = oOrders.AverageTradeLength(sSymbol, enuTestPeriod.enuBestTest, nOrderType)
			
			.Item("FTTotalTrades") = oOrders.NumberofTrades(sSymbol, enuTestPeriod.enuForwardTest, nOrderType)
			.Item("FTProfitableTrades") = oOrders.ProfitableTrades(sSymbol, enuTestPeriod.enuForwardTest, nOrderType)
			.Item("FTAvgHitRate") = oOrders.AverageHitRate(sSymbol, enuTestPeriod.enuForwardTest, nOrderType)
            .Item("FTAvgNetProfitSymbol") = oOrders.AverageNetProfitPctSymbol(sSymbol, enuTestPeriod.enuForwardTest, nOrderType)
            .Item("FTAvgNetProfitTrade") = oOrders.AverageNetProfitPct(sSymbol, enuTestPeriod.enuForwardTest, nOrderType)
			.Item("FTAvgTradeLength") = oOrders.AverageTradeLength(sSymbol, enuTestPeriod.enuForwardTest, nOrderType)
		End With
	End Sub
End Class
