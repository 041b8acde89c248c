' Declares the hub that hands out market data: per-symbol real-time data objects, data series by
' periodicity and compression, and single field values. Symbols are always named by the same
' four-part key of symbol, country, exchange and symbol type. Listeners come in two kinds,
' IOTDataNotify and IOTDataNotifyTicks, and each kind has its own add, remove, subscribe and
' unsubscribe methods. The interface inherits IDisposable.
Imports System.Runtime.InteropServices
<Guid("7D4D3FD6-7A1E-43C3-957E-370FC34C1866")>
Public Interface IDataManager
  Inherits System.IDisposable

  ''' <summary>
  ''' AddNotify and RemoveNotify register or drop a listener as a whole. Notify and UnNotify further
  ''' down also take the four-part key, which ties a listener to one symbol. Pair each call with its
  ''' counterpart.
  ''' </summary>
  Sub AddNotify(ByVal oDataNotify As IOTDataNotify)
  Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
  Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)
  Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
  Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
  Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
  Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
  Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
  ''' <summary>
  ''' Returns the series for one symbol at a given periodicity and compression, typed as CNSDPBase.
  ''' </summary>
  Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                 ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
  Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
  ''' <summary>
  ''' GetDataObject returns the IOTRTData for a key and FreeDataObject releases it.
  ''' ContainsDataObject checks whether a key is present without fetching it.
  ''' </summary>
  Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTRTData
  Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  ''' <summary>
  ''' Returns the field as a Double and passes the value's time stamp back through dTimeStamp.
  ''' GetRTFieldValueEx does the same from an IOTRTData already in hand instead of the four-part
  ''' key.
  ''' </summary>
  Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                           ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
  Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, _
                             ByVal nRTField As enuField, _
                             ByVal bRealTime As Boolean, _
                             ByRef dTimeStamp As Date) As Double
  ''' <summary>
  ''' Passes back three results by reference for a series: the end record index, the end date and
  ''' the last close.
  ''' </summary>
  Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)
  ''' <summary>
  ''' All three tSymbol arguments are ByRef. The outcome lands in tSymbolResolved, and the Boolean
  ''' reports success.
  ''' </summary>
  Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean
  ''' <summary>
  ''' Obtains one data object by key. The plural FreeDataObjects and ObtainDataObjects take no key.
  ''' </summary>
  Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  Sub FreeDataObjects()
  Sub ObtainDataObjects()
End Interface
