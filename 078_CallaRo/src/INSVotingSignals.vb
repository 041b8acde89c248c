Option Strict Off
Option Explicit On


''' <summary>
''' The GUID fixes this interface's COM identity. Keep it, and the member order, stable for COM
''' clients.
''' </summary>
<System.Runtime.InteropServices.Guid("FE08AA3A-ACEB-4D5A-89EE-4046051162A5")> _
Public Interface INSVotingSignals

    ''' <summary>
    ''' Returns the voted signals. The older data is stored at 0th index and forms a chain 
    ''' which is linked to the newer data. This fetches the latest nNumRec records signals. 
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="anSig"></param>
    ''' <param name="anRec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Nearly every member takes nPeriodicity and nCompression, so vote lines, tracks, filters,
    ''' orders and statistics are addressed per timeframe. Results arrive through ByRef arrays,
    ''' which the implementation can resize or replace.
    ''' </summary>
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer

    ''' <summary>
    ''' The range form addresses records by lStartRec and lNumRec and has no anRec array, unlike
    ''' VotedSignals.
    ''' </summary>
    Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' Source names come back as strings in asSource.
    ''' </summary>
    Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer
    ''' <summary>
    ''' Setter matching VotedSignals. It takes the same arrays plus the nNumRec and lNumSignals
    ''' counts.
    ''' </summary>
    Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    ''' <summary>
    ''' Setter matching VotedSignalsRange. Like it, this takes no anRec array.
    ''' </summary>
    Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    ''' <summary>
    ''' Setter matching VotedSignalsSource. lNumSignals is passed alongside the asSource array.
    ''' </summary>
    Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String)
    ''' <summary>
    ''' Adds one track system. TrackSignals later hands back the same name, passed and forced flags,
    ''' and color by index.
    ''' </summary>
    Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo)
    ''' <summary>
    ''' Range form of AddSystem. Records are given by lStartRec and lNumRec instead of an anRec
    ''' array.
    ''' </summary>
    Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo)
    ''' <summary>
    ''' Tracks are read by nIndex. NumTracks gives how many exist for the timeframe.
    ''' </summary>
    Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef lColor As Integer) As Integer
    Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer
    ''' <summary>
    ''' Changes the passed and forced flags of a track named by sSystem at nIndex.
    ''' </summary>
    Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
    Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ''' <summary>
    ''' A filter is a pair of Boolean arrays, one for long and one for short. lNumRec is passed with
    ''' them.
    ''' </summary>
    Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    ''' <summary>
    ''' Adds a filter with both a name and a short name. TrackFilter returns both by index.
    ''' </summary>
    Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Returns a filter's names and its long and short arrays by nIndex.
    ''' </summary>
    Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    '
    ' The Voting Signals object is thought as a cache. If voting results do not exist in cache, they are recalculated when needed.
    ' If results exist, they are fetched from cache with no need for recalculation. Because of these reasons, the interface object does
    ' not allow reference or duplicate counting of strategies with the possible exception of rolling (see documentation for more info).
    ' Furthermore, there is only one voting strategy where the only purpose is to generate a signal by the defined rules.
    ' No aggregation of strategies can exist even conceptually. Because of this, candidate strategy signals should be copied or merged as explicit
    ' and independent information.
    ' 
    ' The idea behind this design is that cached information should reside in exactly one instance. In the future, distributed processing of strategy results
    ' and fast storage of strategy results forbids the use of references or even Primary keys where strategies can be aggregated as a metter of design.
    ' We need to think of a fast data structure where voting information is physically managed without duplication. Therefore, voting information
    ' becomes difficult to reinterpret. This approach forbids strategy reinterpretation, in other words, strategy calculations are fixed until overwritten.
    '
    ' The Merge() function allows the storage of signal information in a temporary object to be combined for specific user purposes in NEST strategy selection
    ' The Merge() function as it stands now is at odds with caching. This should be investigated/reviewed. The whole concept of detachment from voting object
    ' needs to be revisited as separate functionality is provided that may not be so detached in implementation.
    '
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' GetOrders fills an array of the COrderStrategy class. GetOrdersEx fills an array of the
    ''' IOrderStrategy interface.
    ''' </summary>
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As IOrderStrategy) As Integer
    ''' <summary>
    ''' There is only a setter for COrderStrategy arrays. No matching setter takes IOrderStrategy.
    ''' </summary>
    Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumOrders As Integer, ByRef atOrders() As COrderStrategy)
    ''' <summary>
    ''' Saving needs the data provider, profile name and analysis settings, which SetOrders does not
    ''' take.
    ''' </summary>
    Sub SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    ''' <summary>
    ''' Two windows are given, each as a start and a length: lBegBT with lLenBT, and lBegFT with
    ''' lLenFT. tAnalyzeSettings is ByRef.
    ''' </summary>
    Sub CalcVotedStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)  'bAllStrategies exposes to the end user what strategies passed/failed
    ''' <summary>
    ''' Stores statistics given in tStats, in place of computing them with CalcVotedStatistics.
    ''' </summary>
    Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
    ''' <summary>
    ''' Track statistics are keyed by nIndex and dBTEndDate as well as the timeframe.
    ''' SetTrackStatistics and TrackStatistics take the same keys.
    ''' </summary>
    Sub CalcTrackStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer)
    Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats)
    ''' <summary>
    ''' Reads the voted statistics back into tStats, which is ByRef.
    ''' </summary>
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
    ''' <summary>
    ''' Fills tStats for the signal on dDate. bAllStrategies is taken as in CalcVotedStatistics.
    ''' </summary>
    Sub SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)  'bAllStrategies exposes to the end user what strategies passed/failed
    Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tStats As TypeSysStats)
    ''' <summary>
    ''' Converts tracks from oDPFrom to oDPTo. nToleranceBefore and nToleranceAfter are separate
    ''' Integer tolerances on each side.
    ''' </summary>
    Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    ''' <summary>
    ''' Filters take bPreviousBar in place of the signals-only flag and tolerances used for tracks.
    ''' </summary>
    Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean)
    ''' <summary>
    ''' Unlike the track and filter conversions, this also needs the target symbol and the
    ''' commissions, passed ByRef.
    ''' </summary>
    Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal oSymbolTo As LandeBex, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    READONLY PROPERTY Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ''' <summary>
    ''' VotedPassed is writable, unlike the identity properties below it.
    ''' </summary>
    Property VotedPassed() As Boolean
    ReadOnly Property UniqueId() As String
    Property HasVote() As Boolean
    Property HasTracks() As Boolean
    Property HasFilters() As Boolean
    ''' <summary>
    ''' NumChildSignals can be set from outside as well as read.
    ''' </summary>
    Property NumChildSignals() As Integer
    ''' <summary>
    ''' Fills the ByRef aoAlignedSignals array and returns an Integer.
    ''' </summary>
    Function GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer
    ''' <summary>
    ''' GetSignals and GetStrategySignals both look up by sUniqueId and return another
    ''' INSVotingSignals.
    ''' </summary>
    Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals
    Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals
    ''' <summary>
    ''' The three flags choose which of tracks, vote and filters are copied into oSignals.
    ''' </summary>
    Sub CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean)
    ''' <summary>
    ''' Merge works on the records from nStartRec to nEndRec. bOverwriteEntireSection chooses
    ''' whether that whole section is replaced.
    ''' </summary>
    Sub Merge(ByVal oSignalsSource As INSVotingSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)
    ''' <summary>
    ''' These setters change identity fields that are read-only through Symbol, Country, Exchange
    ''' and SymbolType.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String)
    Sub SetCountry(ByVal sCountry As String)
    Sub SetExchange(ByVal sExchange As String)
    Sub SetSymbolType(ByVal SymbolType As enuSymbolType)
    ReadOnly Property ChildSignals(ByVal nIndex As Integer) As INSVotingSignals

End Interface
