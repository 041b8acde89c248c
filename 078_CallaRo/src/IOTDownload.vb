Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' IOTDownload: Data class to connect and retrieve Historical Data.
''' </summary>
''' <remarks></remarks>
<Guid("DF34569A-D8C4-49DA-B089-880F2DD9D8F6")>
Public Interface IOTDownload
    ''' <summary>
    ''' The timeout and retry counts are Short, so none can exceed 32767.
    ''' </summary>
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)
    Function Connect() As Boolean 'Fucntion connect to the OTDownload
    Sub Disconnect() 'Closes the connection

    'History data download
    Function GetHistory(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    'Quotes Download returns NumSymbol and Symbol string containing the RT data assigned symbol
    'Then the quote data will be returned for each symbol
    Function GetQuote(ByVal nNumSymbols As Short, ByRef asArrOTSymbol() As String, ByRef asArrOTExchange() As String, ByRef anArrOTSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    ReadOnly Property Connected As Boolean 'return true if connected to OTDownload
    ReadOnly Property VendorName As String
    ReadOnly Property QuotesSeperate As Boolean
    ''' <summary>
    ''' Takes the same symbol, exchange and type arguments as GetHistory and returns the vendor's
    ''' symbol text.
    ''' </summary>
    Function VendorSymbol(sOTSymbol As String, sOTExchange As String, nSymbolType As enuSymbolType) As String

End Interface
