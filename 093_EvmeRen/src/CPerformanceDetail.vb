' Computes performance statistics from stored orders and delivers them as a strategy report, a
' per-symbol report, or a keyed list for CSFData. The results database must be set through the
' constructor or SetResultsDatabase before Initialize, which loads orders into COrders and builds
' the schema-backed moStats DataSet. Every fill clears moStats and writes six tables of one row
' each: Long, Short and Both trades for the BT and FT periods, with each value requested from
' COrders. moStats is therefore shared working state that holds only the most recent fill.
Imports CallaRo
Imports PelviLix

''' <summary>
''' Exposes the class to COM with fixed class and interface GUIDs; existing COM callers bind to
''' these values, so they must not change.
''' </summary>
<ComClass("840ABA5B-4D78-4277-8D0E-64D82E6F54AD", "0A069BD4-3116-402D-99F9-A0568D16FFEC")>
Public Class CPerformanceDetail
''' <summary>
''' The schema must define the six Perf_Detail tables and every column name that AddStatsRow writes,
''' or the fill fails.
''' </summary>
Private Const STATS_DS_SCHEMA_NAME = "Performance_Detail.xsd"
Private Const STATS_DS_NAME = "Performance_Detail"
Private Const REPORT_TITLE As String = "Performance Detail Report"
''' <summary>
''' Handed to the COrders instance created in Initialize, so it must be set before Initialize runs.
''' </summary>
Private moDBResults As DAO.Database
Private msProfileName As String
Private msStrategyName As String
Private mnPeriodicity As enuPeriodicity
''' <summary>
''' Together with mnPeriodicity, selects the bar period used both to load orders and for the
''' PERIODICITY header.
''' </summary>
Private mnCompression As Short

Private mtSettings As TypeAnalyzeSettings

''' <summary>
''' Stays Nothing until Initialize runs; the report entry points check it before doing any work.
''' </summary>
Private moOrders As COrders
Private moStats As Data.DataSet

''' <summary>
''' COM creation needs a parameterless constructor; callers then use SetResultsDatabase before
''' Initialize.
''' </summary>
Public Sub New()
End Sub

Public Sub New(oDBResults As DAO.Database)
    SetResultsDatabase(oDBResults)
End Sub

Public Sub SetResultsDatabase(oDBResults As DAO.Database)
    moDBResults = oDBResults
End Sub

Public Sub Dispose()
    ' Only the order set is released, and only if Initialize created it.
    If (Not moOrders Is Nothing) Then moOrders.Dispose()
End Sub

''' <summary>
''' Returns False when no orders load. In that case moStats is not built on a first call, so
''' GenerateReport exits silently.
''' </summary>
Public Function Initialize(sProfileName As String, sStrategyName As String, nPeriodicity As enuPeriodicity, nCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
    msProfileName = sProfileName
    msStrategyName = sStrategyName
    mnPeriodicity = nPeriodicity
    mnCompression = nCompression
    mtSettings = tSettings
    ' A Nothing or empty strategy name becomes "All Strategies". That value goes to COrders and
    ' into the STRATEGY_NAME header.
    If ((msStrategyName Is Nothing) OrElse (msStrategyName.Length = 0)) Then msStrategyName = "All Strategies"
    
    moOrders = New COrders(moDBResults)
            
    ' The third argument is read from the profile settings under OmniScans/ActiveList, with an
    ' empty string as the default.
    moOrders.Initialize(msStrategyName, tSettings, goProfileIni.LoadData("OmniScans", "ActiveList", ""))
    moOrders.LoadOrders(mnPeriodicity, mnCompression)
            
    ' A Both count of zero or less ends initialization before the statistics DataSet exists.
    If moOrders.NumOrders(enuTradeTypes.Both) <= 0 Then
        Return False
    End If
            
    moStats = New Data.DataSet(STATS_DS_NAME)
    SetFromXMLSchema(moStats, STATS_DS_SCHEMA_NAME)
    
    Return True
End Function

''' <summary>
''' Any report type other than the strategy report opens the symbol picker. bPrint only affects the
''' strategy path.
''' </summary>
Public Overloads Sub GenerateReport(bPrint As Boolean, nReportType As enuReportTypes)
    If (moOrders Is Nothing) Then Exit Sub
    If (moStats Is Nothing) Then Exit Sub
            
    If (nReportType = enuReportTypes.enuStrategyReport) Then
        GenerateStrategyDetail(bPrint)
    Else
        GenerateSymbolDetail()
    End If
End Sub

''' <summary>
''' Expects a successful Initialize. It refills the tables with the all-symbol figures, then copies
''' the first row of each into oSFData.
''' </summary>
Public Sub GetReportData(oSFData As CSFData)
    
    SetupStrategyDetails()
    SetupSFData(oSFData)
        
End Sub

''' <summary>
''' Builds the report for one symbol but does not show it, leaving that to the caller. The shared
''' tables are cleared first, so they hold only this symbol's six rows afterwards.
''' </summary>
Friend Function GetSymbolReport(sSymbol As String) As CReportPerformanceDetail
    
    Dim rpt As New CReportPerformanceDetail
    Dim oTable As DataTable
    
    ' Clear all rows
    For Each oTable In moStats.Tables
        oTable.Rows.Clear()
    Next
    
    AddStatsRow(moStats.Tables("BT_Perf_Detail_Longs"), enuTradeTypes.Long, enuTestPeriod.BT, sSymbol)
    AddStatsRow(moStats.Tables("BT_Perf_Detail_Shorts"), enuTradeTypes.Short, enuTestPeriod.BT, sSymbol)
    AddStatsRow(moStats.Tables("BT_Perf_Detail_Both"), enuTradeTypes.Both, enuTestPeriod.BT, sSymbol)
    
    AddStatsRow(moStats.Tables("FT_Perf_Detail_Longs"), enuTradeTypes.Long, enuTestPeriod.FT, sSymbol)
    AddStatsRow(moStats.Tables("FT_Perf_Detail_Shorts"), enuTradeTypes.Short, enuTestPeriod.FT, sSymbol)
    AddStatsRow(moStats.Tables("FT_Perf_Detail_Both"), enuTradeTypes.Both, enuTestPeriod.FT, sSymbol)
    
    SetDataSources(rpt, moStats)
    rpt.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
    rpt.SetParameterValue("PROFILE_NAME", msProfileName)
    rpt.SetParameterValue("PERIODICITY", CProfile.GetPeriod(mnPeriodicity, mnCompression).DescriptionNiceCaseTL)
    rpt.SetParameterValue("STRATEGY_NAME", msStrategyName)
    rpt.SetParameterValue("SYMBOL", sSymbol)
    
    Return rpt
End Function

Private Sub GenerateStrategyDetail(bPrint As Boolean)
    Dim rpt As New CReportPerformanceDetail
        
    SetupStrategyDetails()
    
    SetDataSources(rpt, moStats)
    ' The DSS setting changes only the title printed on the report. ShowReport still receives the
    ' plain title.
    If (mtSettings.bDSSEnabled = True) Then
        rpt.SetParameterValue("REPORT_TITLE", "Performance Detail Report (DSS)")
    Else
        rpt.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
    End If
    rpt.SetParameterValue("PROFILE_NAME", msProfileName)
    rpt.SetParameterValue("PERIODICITY", CProfile.GetPeriod(mnPeriodicity, mnCompression).DescriptionNiceCaseTL)
    rpt.SetParameterValue("STRATEGY_NAME", msStrategyName)
    ' The header says ALL SYMBOLS because SetupStrategyDetails fills the rows with an empty
    ' symbol.
    rpt.SetParameterValue("SYMBOL", "ALL SYMBOLS")
    ShowReport(rpt, enuReportTypes.enuPerformanceDetailReport, REPORT_TITLE, Nothing, bPrint, True)

End Sub

''' <summary>
''' An empty symbol is used for the all-symbols figures, matching the "ALL SYMBOLS" header. The
''' tables are cleared before the rows are added.
''' </summary>
Private Sub SetupStrategyDetails()
        Dim oTable As DataTable
        For Each oTable In moStats.Tables
            oTable.Rows.Clear()
        Next

        AddStatsRow(moStats.Tables("BT_Perf_Detail_Longs"), enuTradeTypes.Long, enuTestPeriod.BT, "")
        AddStatsRow(moStats.Tables("BT_Perf_Detail_Shorts"), enuTradeTypes.Short, enuTestPeriod.BT, "")
        AddStatsRow(moStats.Tables("BT_Perf_Detail_Both"), enuTradeTypes.Both, enuTestPeriod.BT, "")
        
        AddStatsRow(moStats.Tables("FT_Perf_Detail_Longs"), enuTradeTypes.Long, enuTestPeriod.FT, "")
        AddStatsRow(moStats.Tables("FT_Perf_Detail_Shorts"), enuTradeTypes.Short, enuTestPeriod.FT, "")
        AddStatsRow(moStats.Tables("FT_Perf_Detail_Both"), enuTradeTypes.Both, enuTestPeriod.FT, "")

End Sub

Private Sub GenerateSymbolDetail()
    Dim fsr As New frmSymbolReport
    Dim tSymbols() As String
        
    ' Only symbols that have orders in the current periodicity and compression are offered.
    tSymbols = moOrders.GetSymbols(mnPeriodicity, mnCompression)
    
    ' The form receives this instance so it can request reports for the chosen symbol. It is shown
    ' modally and disposed once closed.
    fsr.Initialize(Me, tSymbols)
    fsr.ShowDialog()
    fsr.Dispose()
    
End Sub

''' <summary>
''' Adds one row of statistics for the given table, trade type and test period. Each column is
''' computed by COrders from the same symbol, period and type triple, so the six calls per fill
''' issue about 29 queries each.
''' </summary>
Private Sub AddStatsRow(oTable As DataTable, nOrderType As enuTradeTypes, nTestPeriod As enuTestPeriod, sSymbol As String)
    Dim dr As DataRow
                    
    dr = oTable.NewRow()
    With dr
        .Item("NumberofTrades") = moOrders.NumberofTrades(sSymbol, nTestPeriod, nOrderType)
        .Item("NumProfitableTrades") = moOrders.ProfitableTrades(sSymbol, nTestPeriod, nOrderType)
        .Item("AvgHitRate") = moOrders.AverageHitRate(sSymbol, nTestPeriod, nOrderType)
        .Item("AvgNetProfitSymbol") = moOrders.AverageNetProfitPctSymbol(sSymbol, nTestPeriod, nOrderType)
        .Item("AvgTradeLength") = moOrders.AverageTradeLength(sSymbol, nTestPeriod, nOrderType)
        .Item("AvgNetProfitTrade") = moOrders.AverageNetProfitPct(sSymbol, nTestPeriod, nOrderType)
        .Item("AvgTradeAPR") = moOrders.AverageAPR(sSymbol, nTestPeriod, nOrderType)
        .Item("LongestTrade") = moOrders.LongestTrade(sSymbol, nTestPeriod, nOrderType)
        .Item("ShortestTrade") = moOrders.ShortestTrade(sSymbol, nTestPeriod, nOrderType)
        .Item("TotalTradeLength") = moOrders.TotalTradeLength(sSymbol, nTestPeriod, nOrderType)
        .Item("PercentInTrade") = moOrders.PercentInTrade(sSymbol, nTestPeriod, nOrderType)
        .Item("AverageProfit") = moOrders.AverageProfitNotLoss(sSymbol, nTestPeriod, nOrderType)
        .Item("HighestProfit") = moOrders.HighestProfit(sSymbol, nTestPeriod, nOrderType)
        .Item("LowestProfit") = moOrders.LowestProfit(sSymbol, nTestPeriod, nOrderType)
        .Item("ConsecutiveWins") = moOrders.ConsecutiveWins(sSymbol, nTestPeriod, nOrderType)
        .Item("AverageLoss") = moOrders.AverageLoss(sSymbol, nTestPeriod, nOrderType)
        .Item("HighestLoss") = moOrders.HighestLoss(sSymbol, nTestPeriod, nOrderType)
        .Item("LowestLoss") = moOrders.LowestLoss(sSymbol, nTestPeriod, nOrderType)
        .Item("ConsecutiveLosses") = moOrders.ConsecutiveLosses(sSymbol, nTestPeriod, nOrderType)
        ' Some column names differ from their COrders sources: WorstDrawDown comes from WorstWDD,
        ' and OptimalLeverage further down comes from OptimalAlpha.
        .Item("WorstDrawDown") = moOrders.WorstWDD(sSymbol, nTestPeriod, nOrderType)
        .Item("LargestUnrealizedGain") = moOrders.LargestUnrealGain(sSymbol, nTestPeriod, nOrderType)
        .Item("TradingEfficiency") = moOrders.AverageEfficiency(sSymbol, nTestPeriod, nOrderType)
        .Item("EPR") = moOrders.EPR(sSymbol, nTestPeriod, nOrderType)
        .Item("LPR") = moOrders.LPR(sSymbol, nTestPeriod, nOrderType)
        .Item("OptimalLeverage") = moOrders.OptimalAlpha(sSymbol, nTestPeriod, nOrderType)
        .Item("EPROptimal") = moOrders.EPROptimal(sSymbol, nTestPeriod, nOrderType)
        .Item("LPROptimal") = moOrders.LPROptimal(sSymbol, nTestPeriod, nOrderType)
        .Item("StandardDeviation") = moOrders.StandardDeviation(sSymbol, nTestPeriod, nOrderType)
        .Item("Kurtosis") = moOrders.Kurtosis(sSymbol, nTestPeriod, nOrderType)
        
    End With
            
    ' NewRow only creates a row that matches the table's columns. The row becomes part of the
    ' table, and visible to reports and AddSFData, only after this Add.
    oTable.Rows.Add(dr)

End Sub

Private Sub SetupSFData(oSFData As CSFData)
    ' The comparer makes keys case-insensitive, so "bt longs" finds the "BT Longs" entry.
    Dim colReport As New SortedList(New CaseInsensitiveComparer)
    
    ' colReport is handed to oSFData while still empty. The six entries are added afterwards to
    ' that same SortedList object.
    oSFData.SetReportData(colReport)
    AddSFData(colReport, "BT_Perf_Detail_Longs", "BT Longs")
    AddSFData(colReport, "BT_Perf_Detail_Shorts", "BT Short")
    AddSFData(colReport, "BT_Perf_Detail_Both", "BT Both")
                    
    AddSFData(colReport, "FT_Perf_Detail_Longs", "FT Longs")
    AddSFData(colReport, "FT_Perf_Detail_Shorts", "FT Short")
    AddSFData(colReport, "FT_Perf_Detail_Both", "FT Both")
End Sub

''' <summary>
''' Nests one case-insensitive list of named statistics under sKey. It reads Rows(0), so
''' SetupStrategyDetails must have filled the table first.
''' </summary>
Private Sub AddSFData(colReport As SortedList, sTable As String, sKey As String)
    Dim oSort As New SortedList(New CaseInsensitiveComparer)
    Dim oTable As DataTable
    
    ' SortedList.Add throws on a duplicate key, so each sKey may appear only once per colReport.
    colReport.Add(sKey, oSort)
    oTable = moStats.Tables(sTable)
    With oTable.Rows(0)
        ' Counts and lengths are converted to Integer and rates and amounts to Single. For
        ' example, a stored 12 trades becomes the Integer 12 and a hit rate of 0.5 becomes the
        ' Single 0.5.
        oSort.Add("NumberofTrades", CInt(.Item("NumberofTrades")))
        oSort.Add("NumProfitableTrades", CInt(.Item("NumProfitableTrades")))
        oSort.Add("AvgHitRate", CSng(.Item("AvgHitRate")))
        oSort.Add("AvgNetProfitSymbol", CSng(.Item("AvgNetProfitSymbol")))
        oSort.Add("AvgTradeLength", CSng(.Item("AvgTradeLength")))
        oSort.Add("AvgNetProfitTrade", CSng(.Item("AvgNetProfitTrade")))
        oSort.Add("AvgTradeAPR", CSng(.Item("AvgTradeAPR")))
        oSort.Add("LongestTrade", CInt(.Item("LongestTrade")))
        oSort.Add("ShortestTrade", CInt(.Item("ShortestTrade")))
        oSort.Add("TotalTradeLength", CInt(.Item("TotalTradeLength")))
        oSort.Add("PercentInTrade", CSng(.Item("PercentInTrade")))
        oSort.Add("AverageProfit", CSng(.Item("AverageProfit")))
        oSort.Add("HighestProfit", CSng(.Item("HighestProfit")))
        oSort.Add("LowestProfit", CSng(.Item("LowestProfit")))
        oSort.Add("ConsecutiveWins", CInt(.Item("ConsecutiveWins")))
        oSort.Add("AverageLoss", CSng(.Item("AverageLoss")))
        oSort.Add("HighestLoss", CSng(.Item("HighestLoss")))
        oSort.Add("LowestLoss", CSng(.Item("LowestLoss")))
        oSort.Add("ConsecutiveLosses", CInt(.Item("ConsecutiveLosses")))
        oSort.Add("WorstDrawDown", CSng(.Item("WorstDrawDown")))
        oSort.Add("LargestUnrealizedGain", CSng(.Item("LargestUnrealizedGain")))
        oSort.Add("TradingEfficiency", CSng(.Item("TradingEfficiency")))
        oSort.Add("EPR", CSng(.Item("EPR")))
        oSort.Add("LPR", CSng(.Item("LPR")))
        oSort.Add("OptimalLeverage", CSng(.Item("OptimalLeverage")))
        oSort.Add("EPROptimal", CSng(.Item("EPROptimal")))
        oSort.Add("LPROptimal", CSng(.Item("LPROptimal")))
    End With
End Sub
End Class
