Option Strict Off
Option Explicit On

''' <summary>
''' The GUID fixes this interface's COM identity. Keep it, and the member order, stable for COM
''' clients.
''' </summary>
<System.Runtime.InteropServices.Guid("7DC32C6C-0160-424E-B16D-45099E3E055F")> _
Public Interface IOTDPMgr
  Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP
  ''' <summary>
  ''' Same as GetDPEx plus bKeepReference. tDPSymbol is ByRef in both, so the call can change it.
  ''' </summary>
  Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByVal bKeepReference As Boolean) As IOTDP
  ''' <summary>
  ''' oRTData comes back ByRef. FreeDataReference takes that same object to release it.
  ''' </summary>
  Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP
  Sub FreeDataReference(ByVal oRTData As IOTRTData)
  'The following is temporary, since I don't want to make timezone information available
  'from the IOTDP interface. This should be done in the CTimeFrame object (Implemented from
  'IPeriod). These need be moved there right after I make a trade period object that also
  'abides by the timezone of the exchange in question.
  Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
  ''' <summary>
  ''' The ByRef symbol, country, exchange and type arguments return the confirming symbol for nType.
  ''' </summary>
  Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType)
  Function GetSymbolObject(ByVal oDP As IOTDP) As LandeBex
  'Retrieve the object reference of the specified DP.
  'The DP is not ensured during this call since it is meant for internal use only.
  Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTimeframe As IPeriod) As IOTDP
  ''' <summary>
  ''' All three structures are ByRef. The resolved symbol comes back in tSymbolResolved.
  ''' </summary>
  Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean
  Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
  ''' <summary>
  ''' GetFundamentalsSingle and GetFundamentalsDate take the same arguments. One returns Single
  ''' values, the other Date values.
  ''' </summary>
  Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single()
  Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()

End Interface
