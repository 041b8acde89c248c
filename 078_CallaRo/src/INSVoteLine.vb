''' <summary>
''' Read-only view of voting results, each keyed by periodicity and compression: voted signals with
''' records, pattern info and long and short scores, plus orders and statistics. Every member has
''' the same signature as its INSVotingSignals namesake, and each count call pairs with a fetch that
''' fills ByRef arrays.
''' </summary>
<System.Runtime.InteropServices.Guid("11A25BEA-D310-4E27-B0FA-CAE8AE0E72B9")> _
Public Interface INSVoteLine
    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoOrders() As IOrderStrategy) As Integer
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
End Interface
