' Callbacks that a real-time data source raises on its listener, covering connection lifecycle,
' per-symbol and general errors, status and user text, seconds since the last update, and data
' updates. Bar data arrives as parallel arrays next to a record count. Quote fields arrive either
' as parallel field and value arrays or as an array of t_RTFieldChange records. The Guid attribute
' fixes the COM identity, so editing it gives the interface a new identity.
Imports System
Imports System.Runtime.InteropServices

<Guid("D49001F3-63D5-423E-9946-CD7A43BCD674")> Public Interface IRTManagerEvents
    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
    Sub OnConnect()
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)
    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)
    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
    Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields() As enuField, ByVal avValues() As Object, ByVal bCorrection As Boolean)
    Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange)
    ''' <summary>
    ''' Unlike the other data callbacks, this one names the series by country, exchange, symbol
    ''' type, symbol and bar size, not by a symbol handle.
    ''' </summary>
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
