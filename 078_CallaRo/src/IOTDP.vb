' Declares the data provider for one symbol at one periodicity and compression. It holds price
' bars as parallel open, high, low, close, volume, open interest, date and TBO arrays, with
' per-record accessors, plus attached calculations, derived providers and symbol lookups.
' Initialize binds symbol identity, tick size, timeframe, trade period, the manager and the COT
' and seasonality sources. Bars then arrive through AddBar, AddBarsToDP or the Set calls, and
' NumRec gives the record count.
Option Strict Off
Option Explicit On
''' <summary>
''' The Guid fixes this interface's COM identity, so changing it or reordering members breaks binary
''' clients compiled against it.
''' </summary>
<System.Runtime.InteropServices.Guid("F1FE5EE5-3CFD-41C0-A12E-9FF82702F5E4")> _
Public Interface IOTDP
  ''' <summary>
  ''' Receives identity, tick size and every collaborator object in one call. TickSize, Periodicity,
  ''' Compression and TradePeriodPC are read-only, so no other member here sets them.
  ''' </summary>
  Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData)
  'Symbol
  ReadOnly Property Symbol() As String
  'Country
  ReadOnly Property Country() As String
  'Exchange
  ReadOnly Property Exchange() As String
  'SymbolType
  ReadOnly Property SymbolType() As enuSymbolType
  'Periodicity
  ReadOnly Property Periodicity() As enuPeriodicity
  'Compression
  ReadOnly Property Compression() As Short
  'TickSize
  ReadOnly Property TickSize() As Double
  'LastUpdated
  ReadOnly Property LastUpdated() As Date
  'InitialSize
  Property InitialSize() As Integer
  'TradePeriodPC
  ReadOnly Property TradePeriodPC() As INSTradePeriodPC
  'NumRec
  ReadOnly Property NumRec() As Integer
  'ArrOpen
  ReadOnly Property ArrOpen() As Single()
  'ArrHigh
  ReadOnly Property ArrHigh() As Single()
  'ArrLow
  ReadOnly Property ArrLow() As Single()
  'ArrClose
  ReadOnly Property ArrClose() As Single()
  'ArrVolume
  ReadOnly Property ArrVolume() As Single()
  'ArrDate
  ReadOnly Property ArrDate() As Date()
  'ArrTBO
  ReadOnly Property ArrTBO() As Integer()
  'ArrOpenInt
  ReadOnly Property ArrOpenInt() As Single()
  'Open()
  Default ReadOnly Property Open(ByVal lRec As Integer) As Single
  'High()
  ReadOnly Property High(ByVal lRec As Integer) As Single
  'Low() ()
  ReadOnly Property Low(ByVal lRec As Integer) As Single
  'Close()
  ReadOnly Property Close(ByVal lRec As Integer) As Single
  'Volume()
  ReadOnly Property Volume(ByVal lRec As Integer) As Single
  'Date()
  ReadOnly Property [Date](ByVal lRec As Integer) As Date
  'TBO()
  Property TBO(ByVal lRec As Integer) As Integer
  'OpenInt()
  ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
  'ProfitData
  Property ProfitData() As IProfitData
  'Dirty
  ReadOnly Property Dirty() As Boolean
  'FindRecordByDate
  Function FindRecordByDate(ByVal dDate As Date) As Integer
  'FindRecordByTBO
  Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
  'ConvertDateToTBO
  Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
  'ConvertTBOToDate
  Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
  'RemoveCalculations
  Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
  'AddCalculation
  Sub AddCalculation(ByVal oCalculations As INSCalculations)
  'CalculationExist
  Function CalculationExist(ByVal sIdentifier As String) As Boolean
  'GetCalculation
  Function GetCalculation(ByVal sIdentifier As String) As INSCalculations
  'RemoveCalculation
  Sub RemoveCalculation(ByVal oCalculations As INSCalculations)
  'UpdateCalculations
  Sub UpdateCalculations(ByVal lStartRec As Integer)
  'GetDPCalculation
  Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations
  'Copy
  Function Copy() As IOTDP
  ''' <summary>
  ''' Takes a record count, unlike the parameterless overload. Both return IOTDP, so the result
  ''' supports the full interface, including further copies.
  ''' </summary>
  Function Copy(ByVal nNumRec As Integer) As IOTDP
  'AddBar
  Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
  'AddBarsToDP
  Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer
  'GetDP
  Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
  'GetDPEx
  Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
  'GetDPExEx  - Specify with bKeepReference to keep a reference from the confirmed down to the base data provider.
  Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As IOTDP
  'SetPriceArr for price output
  Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single _
                  , ByRef adDate() As Date, ByRef afOpenInt() As Single)
  ''' <summary>
  ''' Supplies TBO values apart from SetPriceArr, which carries dates but no TBO. TBO(lRec) is the
  ''' only per-record property that is also writable.
  ''' </summary>
  Sub SetArrTBO(ByRef alTBO() As Integer)
  ''' <summary>
  ''' Changes the count alone, whereas SetPriceArr takes lNumRec together with its arrays.
  ''' </summary>
  Sub SetNumRec(ByVal lNumRec As Integer)
  ''' <summary>
  ''' Despite its name, lNumRec selects the record whose single bar values are written; the date
  ''' goes through SetDate.
  ''' </summary>
  Sub SetPrice(ByVal lNumRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
  ''' <summary>
  ''' dDate is ByRef, unlike the ByVal prices in SetPrice, so the callee can write to the caller's
  ''' variable.
  ''' </summary>
  Sub SetDate(ByVal lNumRec As Integer, ByRef dDate As Date)
  ''' <summary>
  ''' Yields the same LandeBex type that IOTDPMgr.GetSymbolObject returns when handed a provider.
  ''' </summary>
  Function GetSymbolObject() As LandeBex
  ''' <summary>
  ''' Besides Initialize, this is the only member that sets symbol, country, exchange and symbol
  ''' type, all of which are read-only properties.
  ''' </summary>
  Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  ''' <summary>
  ''' Returns an Integer, as FindRecordByDate does, rather than a price.
  ''' </summary>
  Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
  ''' <summary>
  ''' IOTDPMgr.GetFundamentalsSingle takes the same enum, with symbol, dates and record count given
  ''' explicitly.
  ''' </summary>
  Function ArrFundamentalsSingle(ByVal nFundamental As enuFundamentalHistoricalField) As Single()

  ''' <summary>
  ''' The properties a chart's graph of the profile gives through IOTGraph.GetProperties (096's option
  ''' finder asks for the outline drawn on the chart, Graphpoly). The chart is the host's.
  ''' </summary>
  Enum enuDPGraphProperties
    ''' <summary>
    ''' The explicit value 1 leaves 0 unnamed, so an uninitialised enuDPGraphProperties variable
    ''' holds 0 and matches no member.
    ''' </summary>
    Graphpoly = 1
  End Enum

End Interface
