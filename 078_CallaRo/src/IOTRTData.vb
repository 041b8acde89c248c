' Contract for one realtime symbol. It holds identity and reference properties and reads fields by
' enuField as date, string or double. State is kept per time frame, keyed by periodicity and
' compression. Callers register field interest, read values, load, reload or save data, and query
' whether the initial load finished or the data is outdated for a time frame. DP returns the data
' object for a time frame.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' IOTRTData: A object that adapts the realtime servers' data export to the application's conventions.
''' </summary>
''' <remarks></remarks>
<Guid("9C3C61EC-3D89-43A1-BFFC-6353670D0F0B")>
Public Interface IOTRTData
    ''' <summary>
    ''' Returns an Integer for the field registered.
    ''' </summary>
    Function AddFieldInterest(ByVal nField As enuField) As Integer
    Function GetRTFieldDate(ByVal nField As enuField) As Date
    Function GetRTFieldString(ByVal nField As enuField) As String
    Function GetRTFieldDouble(ByVal nField As enuField) As Double
    Function GetRTStatistic(ByVal nField As enuField) As String
    Function GetRTStatisticEx(ByVal nField As enuChartField, ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short, ByVal bShort As Boolean) As String
    ''' <summary>
    ''' The value's timestamp comes back through the ByRef dTimeStamp beside the returned Single.
    ''' </summary>
    Function GetEODSingle(ByVal nField As enuField, ByRef dTimeStamp As Date) As Single
    Sub LoadData(ByVal sPath As String, ByVal nSourceIndex As Short)
    ''' <summary>
    ''' The bDelete and bDownload pair matches the bDeleteData and bDownloadData flags of
    ''' IOTProcessCallback.CmdRequestAddDataItem.
    ''' </summary>
    Sub ReLoadData(ByVal bDelete As Boolean, ByVal bDownload As Boolean)
    Sub SaveData()
    Sub Dispose()

    Property Symbol() As String
    Property Name() As String
    Property Country() As String
    Property Exchange() As String
    Property ExchangeAll() As String
    Property SymbolType() As enuSymbolType
    Property Group As String
    Property SymbolClass As enuSymbolClass
    Property RelativeSymbol() As String
    Property EarningsDate() As Date
    Property ConsensusEstimate() As Single
    Property AllSessions() As Boolean

    ReadOnly Property DataLoadDone() As Boolean
    ''' <summary>
    ''' This is the default property, so oRTData(nPeriodicity, nCompression) reads DataLoadDonePC
    ''' without naming it.
    ''' </summary>
    Default ReadOnly Property DataLoadDonePC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property InitialDataLoaded() As Boolean
    ReadOnly Property InitialDataLoadedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property DataOutdated() As Boolean
    ReadOnly Property DataOutdatedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property DP(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    ReadOnly Property TradePeriodPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

    ReadOnly Property ReferenceCount As Integer
    ReadOnly Property StreamingData As Boolean
    ReadOnly Property InvalidSymbol As Boolean

    ''' <summary>
    ''' bDaily and bIntraday are the same pair that IOTProcessCallback.DownloadSymbolRTData takes.
    ''' bWaitComplete and nTimeout go with them.
    ''' </summary>
    Sub RequestAllMissingData(ByVal bWaitComplete As Boolean, ByVal nTimeout As Integer, ByVal bDaily As Boolean, ByVal bIntraday As Boolean)

End Interface
