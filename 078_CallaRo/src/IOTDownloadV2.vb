Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' IOTDownloadV2: Data class to connect and retrieve Historical Data.
''' </summary>
''' <remarks></remarks>
<Guid("63790122-0578-40C0-A7BF-038D9F714135")>
Public Interface IOTDownloadV2
    ''' <summary>
    ''' This interface does not inherit IOTDownload, so a plug-in offering both must implement each.
    ''' Here a symbol is identified by symbol, country and exchange. The timeout and retry limits
    ''' are Short, at most 32767.
    ''' </summary>
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)
    Function Connect() As Boolean 'Fucntion connect to the OTDownload
    Sub Disconnect() 'Closes the connection
    'History data download
    Function GetHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    'Quotes Download returns NumSymbol and Symbol string containing the RT data assigned symbol
    'Then the quote data will be returned for each symbol
    Function GetQuote(ByVal nNumSymbols As Short, ByRef asArrSymbol() As String, ByRef asArrCountry() As String, ByRef asArrExchange() As String, ByRef anArrOTSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    ''' <summary>
    ''' Takes the same symbol, country, exchange and type as GetHistory.
    ''' </summary>
    Function VendorSymbol(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As String
    ReadOnly Property Connected As Boolean 'return true if connected to OTDownload
    ReadOnly Property VendorName As String
    ReadOnly Property QuotesSeperate As Boolean
End Interface
