' Contract for a realtime server connection. Initialize takes host, credentials and timeout.
' OpenSymbol yields an Integer handle, which is used to request bars and fields and is released
' with CloseSymbol. Advise registers an IOTRealTimeClient for callbacks, and Terminate ends the
' session.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("215459FE-6436-4D87-9AE3-79433DCDE1F1")>
Public Interface IOTRealTimeV2

    ReadOnly Property VendorName() As String
    ''' <summary>
    ''' This is the default property, so oRT(nService) reads Connected for that service.
    ''' </summary>
    Default ReadOnly Property Connected(ByVal nService As enuService) As Boolean
    Sub Initialize(ByVal sHost As String, ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short)
    Sub Terminate()

    Function OpenSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUsePrePostMarketData As Boolean) As Integer
    Function RequestData(ByVal lSymbolHandle As Integer, ByVal dStartDatetime As Date, ByVal dEndDateTime As Date, ByVal nNumRecs As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nDownloadCompression As Short, ByVal bDownloadPrePostMarketData As Boolean) As Boolean
    Property RequestFields(ByVal lSymbolHandle As Integer) As Integer
    Sub CloseSymbol(ByVal lSymbolHandle As Integer)
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
    ''' <summary>
    ''' Advise returns an Integer cookie, which Unadvise takes back. oRTClient is passed ByRef, and
    ''' lAdvEventMask is an Integer mask.
    ''' </summary>
    Function Advise(ByRef oRTClient As IOTRealTimeClient, ByVal lAdvEventMask As Integer) As Integer
    Sub Unadvise(ByVal lCookie As Integer)
    ReadOnly Property EnableFastNotify As Boolean
    Function IsDataDelayed(ByVal lSymbolHandle As Integer) As Boolean

End Interface
