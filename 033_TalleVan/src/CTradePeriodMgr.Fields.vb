Option Strict Off

' The members of CTradePeriodMgr that its other half uses and that no file held, written for this
' project from their use: the trade periods loaded from the exchange database, keyed "Country;Exchange"
' (LoadTradingPeriods), the default exchange, the symbols-database country, the currency symbols,
' the database's path, whether InitializeADO finished, and the database versions that
' CheckDatabaseVersion steps through (modDBUtils' Version table).
Partial Public Class CTradePeriodMgr

    Private Const DBExInfoVersion2007PR4D As String = "OT2007 PR4D"
    Private Const DBExInfoVersion2008PR2D As String = "OT2008 PR2D"
    Private Const DBExInfoVersion2008PR3C As String = "OT2008 PR3C"

    Private mcolTradePeriods As SortedList
    Private msDefCountry As String = ""
    Private msDefExchange As String = ""
    Private msSymbolsDBCountry As String = ""
    Private mcolCurrencySymbols As CallaRo.CNSCollection
    Private msExchageFile As String = ""
    Private mbInitialized As Boolean

End Class
