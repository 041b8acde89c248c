' Event sink that a realtime server calls. It receives logon, connect and disconnect events, field
' updates and bar data per symbol, symbol and server errors, messages, time since the last update,
' and corrections. Symbols arrive as Integer handles, the type that IOTRealTimeV2.OpenSymbol
' returns and RequestData takes.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' IOTRealTimeClient: Realtime Client to receive realtime updates
''' </summary>
''' <remarks></remarks>
<Guid("5368ED1E-8912-435B-AF87-4A83D426CB06")>
Public Interface IOTRealTimeClient

    'logon/disconnect sequence of events
    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
    Sub OnConnect()

    'realtime data update
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anArrFields() As enuField, ByVal aoArrvalues() As Object, ByVal bCorrection As Boolean)
    ''' <summary>
    ''' Bar times arrive as Double in adArrDateTime, not as Date. nNumRecs comes with seven parallel
    ''' arrays, and bEndOfData and bCorrection come as separate flags.
    ''' </summary>
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adArrDateTime() As Double, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)

    'realtime server messages
    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)
    'server correction management
    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
    Sub OnTimeSinceLastUpdate(ByVal lNumSeconds As Integer)
    ''' <summary>
    ''' Names the symbol by country, exchange, type and symbol string rather than by handle, and
    ''' gives the affected time frame.
    ''' </summary>
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
