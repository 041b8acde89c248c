Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CallaRo

''' <summary>
''' The brokerage reports of one broker (079's CReporting): the data set of each report (its table
''' and the columns the brokerage engine fills) and the report that shows or prints it, with its
''' title, broker, account and dates. Accounts, open positions, closed positions and open orders have
''' their report classes here; Schedule D is the closed positions' report under its own title, and
''' the transaction history, which has no report class in the part, is the engine's plain report of
''' its table. The class was in no folder and is written for this project from CReporting's calls.
''' </summary>
Public Class CBrokerage
    Implements IDisposable

    Private msBroker As String

    Public Sub New(ByVal sBroker As String)
        msBroker = sBroker
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

#Region "Data set schemas"
    Public Sub GetAccountDataSchema(ByVal oDS As DataSet)
        AddTable(oDS, "Accounts", "AccountName", "AccountNumber", "Margin:D", "Cash:D", "Equity:D", "BuyingPower:D", "RealizedPL:D")
    End Sub

    Public Sub GetPositionDataSchema(ByVal oDS As DataSet)
        AddTable(oDS, "Positions", "AccountName", "AccountNumber", "Symbol", "Country", "Exchange", "SymbolType:I", "EntryDate:T", "ExitDate:T",
                 "EntryPrice:D", "ExitPrice:D", "Quantity:D", "PL:D", "Commission:D", "Net PL:D", "Buy/Sell", "Memo")
    End Sub

    Public Sub GetOrderDataSchema(ByVal oDS As DataSet)
        AddTable(oDS, "Orders", "AccountName", "AccountNumber", "OrderNumber", "Symbol", "Country", "Exchange", "SymbolType:I", "Date:T",
                 "OrderAction", "OrderType", "Quantity:D", "Price:D", "StopPrice:D", "OrderEvent")
    End Sub

    Public Sub GetTransactionDataSchema(ByVal oDS As DataSet)
        AddTable(oDS, "Transactions", "AccountName", "AccountNumber", "Symbol", "Country", "Exchange", "SymbolType:I", "TransactionDate:T",
                 "TransactionType", "OrderAction", "OrderType", "Quantity:D", "TransactionAmount:D", "Memo")
    End Sub

    ' A table of text columns, or of numbers (:D), whole numbers (:I) and dates (:T)
    Private Shared Sub AddTable(ByVal oDS As DataSet, ByVal sTable As String, ByVal ParamArray asColumns() As String)
        Dim oTable As DataTable = oDS.Tables.Add(sTable)
        For Each sColumn As String In asColumns
            Dim asPart() As String = sColumn.Split(":"c)
            Dim oType As Type = GetType(String)
            If asPart.Length > 1 Then oType = If(asPart(1) = "D", GetType(Double), If(asPart(1) = "I", GetType(Integer), GetType(Date)))
            oTable.Columns.Add(asPart(0), oType)
        Next
    End Sub
#End Region

#Region "Reports"
    Public Sub GenerateAccountSummary(ByVal oDS As DataSet, ByVal bPrint As Boolean)
        Dim oRpt As New CReportBrokerageAccounts
        ShowReport(oRpt, oDS, enuReportTypes.PortfolioAccountSummary, modLocalize.TL("Account Summary"), "", bPrint)
    End Sub

    Public Sub GenerateOpenPositionSummary(ByVal oDS As DataSet, ByVal sAccountName As String, ByVal bPrint As Boolean)
        Dim oRpt As New CReportBrokerageOpenPositions
        ShowReport(oRpt, oDS, enuReportTypes.PortfolioOpenPositions, modLocalize.TL("Open Positions"), sAccountName, bPrint)
    End Sub

    Public Sub GenerateClosedPositionSummary(ByVal oDS As DataSet, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bPrint As Boolean)
        Dim oRpt As New CReportBrokerageClosedPositions
        oRpt.SetParameterValue("Begin Date", dBeginDate)
        oRpt.SetParameterValue("End Date", dEndDate)
        ShowReport(oRpt, oDS, enuReportTypes.enuPortfolioClosedPositions, modLocalize.TL("Closed Positions"), sAccountName, bPrint)
    End Sub

    Public Sub GenerateOpenOrdersSummary(ByVal oDS As DataSet, ByVal sAccountName As String, ByVal bPrint As Boolean)
        Dim oRpt As New CReportBrokerageOpenOrders
        ShowReport(oRpt, oDS, enuReportTypes.PortfolioOrdersPending, modLocalize.TL("Open Orders"), sAccountName, bPrint)
    End Sub

    Public Sub GenerateScheduleD(ByVal oDS As DataSet, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal sReport As String, ByVal bPrint As Boolean)
        Dim oRpt As New CReportBrokerageClosedPositions
        oRpt.SetParameterValue("Begin Date", dBeginDate)
        oRpt.SetParameterValue("End Date", dEndDate)
        ShowReport(oRpt, oDS, enuReportTypes.ScheduleD, modLocalize.TL("Schedule D") & " - " & modLocalize.TL(sReport), sAccountName, bPrint)
    End Sub

    Public Sub GenerateTransactionSummary(ByVal oDS As DataSet, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bPrint As Boolean)
        Dim oRpt As New ReportClass
        oRpt.SetParameterValue("Begin Date", dBeginDate)
        oRpt.SetParameterValue("End Date", dEndDate)
        ShowReport(oRpt, oDS, enuReportTypes.enuPortfolioTransactionHistory, modLocalize.TL("Transaction History"), sAccountName, bPrint)
    End Sub

    ' The report's data, title, broker and account (none for the account summary), then shown or printed
    Private Sub ShowReport(ByVal oRpt As ReportDocument, ByVal oDS As DataSet, ByVal nReportType As enuReportTypes, ByVal sTitle As String, ByVal sAccountName As String, ByVal bPrint As Boolean)
        CCrystalUtils.SetDataSources(oRpt, oDS)
        oRpt.SetParameterValue("REPORT_TITLE", sTitle)
        oRpt.SetParameterValue("Broker", msBroker)
        If sAccountName <> "" Then oRpt.SetParameterValue("Account Name", sAccountName)
        CCrystalUtils.ShowReport(oRpt, nReportType, sTitle, Nothing, bPrint, True)
    End Sub
#End Region

End Class
