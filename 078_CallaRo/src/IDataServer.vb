' Declares the data feed's contract: connection, enable and end-of-day state, a default indexer
' that returns an IPeriod per timeframe, symbol priority by source, and the getting and freeing of
' real-time data references.
Imports System.Runtime.InteropServices

<Guid("9B0DB1EA-5FF0-4B12-B367-85E17B677BF2")> _
Public Interface IDataServer

  Property UIDetectorFeatureEnabled() As Boolean
  ''' <summary>
  ''' Because this is the default property, server(nPeriodicity, nCompression) yields the IPeriod
  ''' for that timeframe.
  ''' </summary>
  Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod
  ReadOnly Property IntradayDataFeed() As Boolean
  ReadOnly Property Connected() As Boolean
  Property Enabled() As Boolean
  Property EOD() As Boolean
  Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
  Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)

  ''' <summary>
  ''' A reference is obtained together with its notify objects. FreeDataReference takes the data
  ''' object and both notify objects back, so release with the same objects that were passed here.
  ''' </summary>
  Function GetDataReference(ByVal sSymbol As String, _
                             ByVal sCountry As String, _
                             ByVal sExchange As String, _
                             ByVal nSymbolType As enuSymbolType, _
                             ByVal oNotify As IOTDataNotify, _
                             ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData

  Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)

  Function ContainsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
  Sub Pause(ByVal bPaused As Boolean)
  Function GetIBSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
  Function DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
  ''' <summary>
  ''' Starting from a reference timeframe and an Integer selector, passes back by reference a target
  ''' timeframe, its base timeframe, a short description and a non-time-based flag, and returns a
  ''' Boolean.
  ''' </summary>
  Function GetUpperLowerTimeframe(ByVal nRefPeriodicity As enuPeriodicity, ByVal nRefCompression As Short, ByVal nUpperLower As Integer, _
                                  ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, _
                                  ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short, _
                                  ByRef sShortTimeframeDesc As String, ByRef bNonTimeBased As Boolean) As Boolean

End Interface
