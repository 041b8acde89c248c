' Defines two abstract bases for voting data kept mostly per timeframe, with each timeframe keyed
' by a periodicity and compression pair. CVoteLineBase declares the vote line and order readers,
' each bound straight to INSVoteLine. CVotingSignalsBase extends it with tracks, filters, child
' signals, statistics, conversion, merging and serialisation, binding most abstract members
' directly to INSVotingSignals. Where the interface uses INSDP or INSVotingSignals, or a member is
' inherited with an INSVoteLine binding, a private adapter casts or forwards to the class-typed
' abstract member, so subclasses override only those. System.IO supplies the BinaryWriter and
' BinaryReader used for serialisation.
Imports System.IO

''' <summary>
''' Holds no state or code: each member is MustOverride and already carries its INSVoteLine
''' Implements clause, so a concrete subclass satisfies the interface just by overriding them.
''' </summary>
Public MustInherit Class CVoteLineBase
    Implements INSVoteLine

    ''' <summary>
    ''' Fills the five ByRef arrays for one timeframe and returns an Integer; NumVotedSignals gives
    ''' a count for the same key without filling any array.
    ''' </summary>
    Public MustOverride Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer Implements INSVoteLine.VotedSignals
    Public MustOverride Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVoteLine.NumVotedSignals
    Public MustOverride Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVoteLine.NumOrders
    ''' <summary>
    ''' The two order readers differ only in element type: GetOrders fills COrderStrategy objects
    ''' and GetOrdersEx fills the IOrderStrategy interface type, while SetOrders further down stores
    ''' the COrderStrategy form.
    ''' </summary>
    Public MustOverride Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer Implements INSVoteLine.GetOrders
    Public MustOverride Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As IOrderStrategy) As Integer Implements INSVoteLine.GetOrdersEx
    Public MustOverride Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef TSTATS As TSTATS) Implements INSVoteLine.VotedStatistics


End Class

''' <summary>
''' Adds child signals, per-timeframe system tracks and filters, and statistics to the vote line.
''' The INSVoteLine members it inherits are bound to INSVoteLine only, so private forwarders near
''' the end map the same-named INSVotingSignals members onto them.
''' </summary>
Public MustInherit Class CVotingSignalsBase
    Inherits CVoteLineBase
    Implements INSVotingSignals

#Region "Properties (must override)"
    ''' <summary>
    ''' Unlike NumTracks and NumFilters, these writable flags take no timeframe key, so each holds
    ''' one value for the whole object.
    ''' </summary>
    Public MustOverride Property HasFilters() As Boolean Implements INSVotingSignals.HasFilters
    Public MustOverride Property HasTracks() As Boolean Implements INSVotingSignals.HasTracks
    Public MustOverride Property HasVote() As Boolean Implements INSVotingSignals.HasVote
    ''' <summary>
    ''' NumChildSignals is writable and, together with the ChildSignals default property, gives
    ''' indexed access to the child objects; the interface's ChildSignals is read-only and reaches
    ''' them through Me(nIndex).
    ''' </summary>
    Public MustOverride Property NumChildSignals() As Integer Implements INSVotingSignals.NumChildSignals
    ''' <summary>How many times the blocks have worked the signals of a timeframe (100's blocks count their passes)</summary>
    Public MustOverride Property TickCount(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Public MustOverride Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumFilters
    Public MustOverride Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumTracks
    ''' <summary>
    ''' GetAlignedSignals has no Implements clause; interface callers reach it only through the
    ''' private adapter that copies its result into an INSVotingSignals array.
    ''' </summary>
    Public MustOverride ReadOnly Property UniqueId() As String Implements INSVotingSignals.UniqueId
    Public MustOverride Function GetAlignedSignals(ByRef aoAlignedSignals() As CVotingSignalsBase) As Integer
    Public MustOverride Property VotedPassed() As Boolean Implements INSVotingSignals.VotedPassed
#End Region

    ''' <summary>
    ''' AddFilter takes lNumRec with separate long and short Boolean arrays; SetVotedFilter and
    ''' VotedFilter use the same long/short pair for the voted filter, and TrackFilter reads a
    ''' stored filter back by nIndex.
    ''' </summary>
    Public MustOverride Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean) Implements INSVotingSignals.AddFilter
    ''' <summary>
    ''' AddSystem passes lNumSignals with anSig, anRec and atPatternInfo; AddSystemRange below drops
    ''' anRec and instead takes a start record and a record count, matching the SetVoteLineRange and
    ''' VotedSignalsRange pair.
    ''' </summary>
    Public MustOverride Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo) Implements INSVotingSignals.AddSystem
    Public MustOverride Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo) Implements INSVotingSignals.AddSystemRange
    ''' <summary>
    ''' Both statistics calculations are declared with CNSDPBase; the interface versions take INSDP
    ''' and arrive through adapters that cast before forwarding.
    ''' </summary>
    Public MustOverride Sub CalcTrackStatistics(ByVal oDP As CNSDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer)
    Public MustOverride Sub CalcVotedStatistics(ByVal oDP As CNSDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    Public MustOverride Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements INSVotingSignals.ClearFilters
    Public MustOverride Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements INSVotingSignals.ClearTracks
    ''' <summary>
    ''' Each conversion takes a source and a target CNSDPBase for the same timeframe key;
    ''' ConvertTracks and ConvertVoteLine add the tolerance counts before and after, and only
    ''' ConvertVoteLine takes the target LandeBex and commissions.
    ''' </summary>
    Public MustOverride Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean)
    Public MustOverride Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    Public MustOverride Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal oSymbolTo As LandeBex, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    ''' <summary>
    ''' CopyTo and Merge both take another CVotingSignalsBase; their interface forms receive
    ''' INSVotingSignals and cast it, so a source or target that is not a CVotingSignalsBase fails
    ''' in the adapter before any subclass code runs.
    ''' </summary>
    Public MustOverride Sub CopyTo(ByVal oSignals As CVotingSignalsBase, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean)
    Public MustOverride Sub Merge(ByVal oSignalsSource As CVotingSignalsBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)

    ''' <summary>
    ''' GetSignals and GetStrategySignals are exposed to the interface through adapters;
    ''' GetSignalsEx, with its nMaxLevelDeep argument, is not, and neither is GetSignalSources.
    ''' </summary>
    Public MustOverride Function GetSignals(ByVal sUniqueId As String) As CVotingSignalsBase
    Public MustOverride Sub GetSignalSources(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSources() As String)
    Public MustOverride Function GetStrategySignals(ByVal sStrategy As String) As CVotingSignalsBase
    Public MustOverride Function GetSignalsEx(ByVal sUniqueId As String, ByVal nMaxLevelDeep As Integer) As CVotingSignalsBase
    ''' <summary>
    ''' SaveOrders takes a CNSDPBase and a profile name, while SetOrders below takes a
    ''' COrderStrategy array with an explicit lNumOrders count.
    ''' </summary>
    Public MustOverride Sub SaveOrders(ByVal oDP As CNSDPBase, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    Public MustOverride Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumOrders As Integer, ByRef atOrders() As COrderStrategy) Implements INSVotingSignals.SetOrders
    ''' <summary>
    ''' SetTrackStatistics and TrackStatistics address a track by nIndex plus dBTEndDate, while the
    ''' voted pair SetVotedStatistics and VotedStatistics use only the timeframe key.
    ''' </summary>
    Public MustOverride Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats) Implements INSVotingSignals.SetTrackStatistics
    Public MustOverride Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef TSTATS As TSTATS) Implements INSVotingSignals.SetVotedStatistics
    Public MustOverride Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean) Implements INSVotingSignals.SetVotedFilter
    ''' <summary>
    ''' Full setter for one timeframe's vote line; the convenience overload below calls it with
    ''' every array set to Nothing, so overrides receive Nothing arrays whenever that overload is
    ''' used.
    ''' </summary>
    Public MustOverride Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) Implements INSVotingSignals.SetVoteLine
    ''' <summary>
    ''' An empty vote line: no signals over the data's nNumRec records (what a block stores when it
    ''' cannot vote).
    ''' </summary>
    Public Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, Optional ByVal lNumSignals As Integer = 0)
        ' Overload resolution picks the nine-argument abstract SetVoteLine; with the default
        ' lNumSignals of 0, a call such as SetVoteLine(p, c, 500) forwards p, c, 500, 0 and five
        ' Nothing arrays.
        SetVoteLine(nPeriodicity, nCompression, nNumRec, lNumSignals, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub
    Public MustOverride Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) Implements INSVotingSignals.SetVoteLineRange
    ''' <summary>
    ''' SetVoteLineSource takes lNumSignals with an asSource string array, and VotedSignalsSource
    ''' fills a ByRef string array for the same key and returns an Integer.
    ''' </summary>
    Public MustOverride Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String) Implements INSVotingSignals.SetVoteLineSource
    ''' <summary>
    ''' SignalStatistics takes a single dDate rather than record ranges, and its interface form
    ''' casts INSDP to CNSDPBase before forwarding.
    ''' </summary>
    Public MustOverride Sub SignalStatistics(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef TSTATS As TSTATS)
    ''' <summary>
    ''' The symbol identity has setters here, while the matching Country, Symbol, SymbolType and
    ''' Exchange properties further down are read-only.
    ''' </summary>
    Public MustOverride Sub SetCountry(ByVal sCountry As String) Implements INSVotingSignals.SetCountry
    Public MustOverride Sub SetExchange(ByVal sExchange As String) Implements INSVotingSignals.SetExchange
    Public MustOverride Sub SetSymbol(ByVal sSymbol As String) Implements INSVotingSignals.SetSymbol
    Public MustOverride Sub SetSymbolType(ByVal nSymbolType As enuSymbolType) Implements INSVotingSignals.SetSymbolType
    Public MustOverride Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef TSTATS As TypeSysStats) Implements INSVotingSignals.TrackStatistics
    ''' <summary>
    ''' UpdateTrackIndex takes a system name with nIndex and the same passed and forced flags that
    ''' AddSystem and TrackSignals carry.
    ''' </summary>
    Public MustOverride Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean) Implements INSVotingSignals.UpdateTrackIndex
    ''' <summary>
    ''' Track readers return an Integer and fill ByRef outputs for the track at nIndex; TrackSignals
    ''' also reports a system periodicity and compression as outputs separate from the key passed
    ''' in.
    ''' </summary>
    Public MustOverride Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer Implements INSVotingSignals.TrackFilter
    Public MustOverride Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef lColor As Integer) As Integer Implements INSVotingSignals.TrackSignals
    Public MustOverride Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer Implements INSVotingSignals.TrackSignalsRange
    ''' <summary>
    ''' VotedFilter carries no Implements clause; interface callers reach it through VotedFilter1,
    ''' so one override serves both.
    ''' </summary>
    Public MustOverride Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Public MustOverride Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer Implements INSVotingSignals.VotedSignalsRange
    Public MustOverride Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer Implements INSVotingSignals.VotedSignalsSource
    ''' <summary>
    ''' Being the default property lets the adapter further down write Me(nIndex); both the getter
    ''' and the setter are abstract.
    ''' </summary>
    Default Public MustOverride Property ChildSignals(ByVal nIndex As Integer) As CVotingSignalsBase

    ' interface on this class
    Public MustOverride ReadOnly Property Country() As String Implements INSVotingSignals.Country
    Public MustOverride ReadOnly Property Symbol() As String Implements INSVotingSignals.Symbol
    Public MustOverride ReadOnly Property SymbolType() As enuSymbolType Implements INSVotingSignals.SymbolType
    Public MustOverride ReadOnly Property Exchange() As String Implements INSVotingSignals.Exchange

    ''' <summary>
    ''' Serialisation is class-only: neither method is on the interface. ToBinary's Boolean flags
    ''' and nDepth are passed to the override, and FromBinary receives adActualDates and the
    ''' condition manager but no CNSDPBase.
    ''' </summary>
    Public MustOverride Sub ToBinary(ByVal oBin As BinaryWriter, ByVal oDP As CNSDPBase, ByVal bVoteLine As Boolean, ByVal bSystemTracks As Boolean, ByVal bVotedFilter As Boolean, ByVal bFilterTracks As Boolean, ByVal bScores As Boolean, ByVal nDepth As Integer, ByVal oConditionsMgr As CConditionManager)
    Public MustOverride Sub FromBinary(ByVal oBin As BinaryReader, ByVal adActualDates() As Date, ByVal oConditionsMgr As CConditionManager)

    ''' <summary>
    ''' Public and renamed because the abstract VotedFilter has no Implements clause; it forwards
    ''' unchanged, so the interface result is whatever the override returns.
    ''' </summary>
    Public Function VotedFilter1(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer Implements INSVotingSignals.VotedFilter
        Return VotedFilter(nPeriodicity, nCompression, abLong, abShort)
    End Function

    ''' <summary>
    ''' The INSVotingSignals members that share names with inherited CVoteLineBase members are bound
    ''' here by private forwarders, since the inherited abstract declarations already implement
    ''' INSVoteLine; each one passes its arguments straight through, including the ByRef arrays, so
    ''' values written by the override reach the caller.
    ''' </summary>
    Private Function INSVotingSignals_NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumOrders
        Return NumOrders(nPeriodicity, nCompression)
    End Function

    Private Function INSVotingSignals_GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer Implements INSVotingSignals.GetOrders
        Return GetOrders(nPeriodicity, nCompression, atOrders)
    End Function

    Private Function INSVotingSignals_GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As IOrderStrategy) As Integer Implements INSVotingSignals.GetOrdersEx
        Return GetOrdersEx(nPeriodicity, nCompression, atOrders)
    End Function

    Private Function INSVotingSignals_NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumVotedSignals
        Return NumVotedSignals(nPeriodicity, nCompression)
    End Function

    Private Function INSVotingSignals_VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer Implements INSVotingSignals.VotedSignals
        Return VotedSignals(nPeriodicity, nCompression, anSig, anRec, atPatternInfo, anLongScore, anShortScore)
    End Function

    Private Sub INSVotingSignals_VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef TSTATS As TSTATS) Implements INSVotingSignals.VotedStatistics
        VotedStatistics(nPeriodicity, nCompression, TSTATS)
    End Sub

    ''' <summary>
    ''' The interface supplies INSDP; CType converts it to CNSDPBase, throws InvalidCastException
    ''' for any other implementation, and passes Nothing through as Nothing.
    ''' </summary>
    Private Sub INSVotingSignals_CalcTrackStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer) Implements INSVotingSignals.CalcTrackStatistics
        CalcTrackStatistics(CType(oDP, CNSDPBase), nNumBarsPerYear, oSymbol, oProfitData, nPeriodicity, nCompression, nIndex, dBTEndDate, lRec, lBegBT, lLenBT, lBegFT, lLenFT)
    End Sub

    Private Sub INSVotingSignals_CalcVotedStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As LandeBex, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings) Implements INSVotingSignals.CalcVotedStatistics
        CalcVotedStatistics(CType(oDP, CNSDPBase), nNumBarsPerYear, oSymbol, oProfitData, nPeriodicity, nCompression, lRec, lBegBT, lLenBT, lBegFT, lLenFT, bAllStrategies, tAnalyzeSettings)
    End Sub

    ''' <summary>
    ''' Narrows the read/write default property to the read-only interface property; the
    ''' CVotingSignalsBase result widens to INSVotingSignals implicitly.
    ''' </summary>
    Private ReadOnly Property INSVotingSignals_ChildSignals(ByVal nIndex As Integer) As INSVotingSignals Implements INSVotingSignals.ChildSignals
        Get
            Return Me(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' A CVotingSignalsBase array cannot be passed ByRef where an INSVotingSignals array is
    ''' expected, so the method fills a local array of the class type and copies it element by
    ''' element.
    ''' </summary>
    Private Function INSVotingSignals_GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer Implements INSVotingSignals.GetAlignedSignals
        Dim nNumSignals As Integer
        Dim aoSignals() As CVotingSignalsBase = Nothing
        Dim i As Integer

        nNumSignals = GetAlignedSignals(aoSignals)
        ' When the count is zero or negative, aoAlignedSignals is left exactly as the caller
        ' passed it, possibly Nothing, and the count is still returned.
        If nNumSignals > 0 Then
            ' ReDim takes an upper bound, so a count of 3 gives indices 0 to 2; the copy relies on
            ' aoSignals having at least that many elements.
            ReDim aoAlignedSignals(nNumSignals - 1)
            For i = 0 To nNumSignals - 1
                aoAlignedSignals(i) = aoSignals(i)
            Next
        End If
        Return nNumSignals
    End Function

    ''' <summary>
    ''' Both data objects are cast the same way as in the statistics adapters, so an INSDP that is
    ''' not a CNSDPBase, for either source or target, fails here.
    ''' </summary>
    Private Sub INSVotingSignals_ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean) Implements INSVotingSignals.ConvertFilters
        ConvertFilters(nPeriodicity, nCompression, CType(oDPFrom, CNSDPBase), CType(oDPTo, CNSDPBase), bPreventCheating, bPreviousBar)
    End Sub

    Private Sub INSVotingSignals_ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer) Implements INSVotingSignals.ConvertTracks
        ConvertTracks(nPeriodicity, nCompression, CType(oDPFrom, CNSDPBase), CType(oDPTo, CNSDPBase), bPreventCheating, bSignalsOnly, nToleranceBefore, nToleranceAfter)
    End Sub

    Private Sub INSVotingSignals_ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal oSymbolTo As LandeBex, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer) Implements INSVotingSignals.ConvertVoteLine
        ConvertVoteLine(nPeriodicity, nCompression, CType(oDPFrom, CNSDPBase), CType(oDPTo, CNSDPBase), oSymbolTo, tCommissions, bPreventCheating, bSignalsOnly, nToleranceBefore, nToleranceAfter)
    End Sub

    ''' <summary>
    ''' CopyTo and Merge cast the other signals object to CVotingSignalsBase, so through the
    ''' interface they accept only objects derived from this class.
    ''' </summary>
    Private Sub INSVotingSignals_CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean) Implements INSVotingSignals.CopyTo
        CopyTo(CType(oSignals, CVotingSignalsBase), bTracks, bVote, bFilters)
    End Sub

    Private Sub INSVotingSignals_Merge(ByVal oSourceSignals As INSVotingSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean) Implements INSVotingSignals.Merge
        Merge(CType(oSourceSignals, CVotingSignalsBase), nStartRec, nEndRec, bOverwriteEntireSection)
    End Sub

    ''' <summary>
    ''' These two need no cast: CVotingSignalsBase implements INSVotingSignals, so the returned
    ''' object, or Nothing, widens directly.
    ''' </summary>
    Private Function INSVotingSignals_GetSignals(ByVal sUniqueId As String) As INSVotingSignals Implements INSVotingSignals.GetSignals
        Return GetSignals(sUniqueId)
    End Function

    Private Function INSVotingSignals_GetStrategySignals(ByVal sStrategy As String) As INSVotingSignals Implements INSVotingSignals.GetStrategySignals
        Return GetStrategySignals(sStrategy)
    End Function

    ''' <summary>
    ''' SaveOrders and SignalStatistics follow the same pattern as the other adapters, casting INSDP
    ''' to CNSDPBase and forwarding the remaining arguments unchanged.
    ''' </summary>
    Private Sub INSVotingSignals_SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings) Implements INSVotingSignals.SaveOrders
        SaveOrders(CType(oDP, CNSDPBase), sProfileName, nPeriodicity, nCompression, tAnalyzeSettings)
    End Sub

    Private Sub INSVotingSignals_SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef TSTATS As TSTATS) Implements INSVotingSignals.SignalStatistics
        SignalStatistics(CType(oDP, CNSDPBase), nPeriodicity, nCompression, dDate, bAllStrategies, TSTATS)
    End Sub


End Class
