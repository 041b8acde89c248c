' A contract for analysing one symbol. It has identity properties, setup data and dirty flags
' keyed by strategy, periodicity and compression, signal and pattern queries, and a
' GetDataObject/ReleaseDataObject pair around running analysis. Option Strict On and Infer Off
' mean every local needs an explicit type and no implicit narrowing conversion compiles. Compare
' Binary makes string comparison case-sensitive.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Runtime.InteropServices

<Guid("9C320E8F-2DB5-4F18-9BA5-35C9AD6AA85E")> _
Public Interface IAnalyze

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property BacktestOutOfDate() As Boolean
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    ''' <summary>
    ''' This is a parameterized property, so reading and setting it both use the same strategy,
    ''' periodicity and compression key.
    ''' </summary>
    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property DynamicTrendData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Property DirtyDynamicTrend(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ''' <summary>
    ''' All results, including the strategy name, come back only through the ByRef parameters.
    ''' Callers must pass variables, not expressions, or the written values are lost.
    ''' </summary>
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bDSS As Boolean, ByVal bHistorical As Boolean, ByVal dHistoricalDate As Date, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lBarsInTrade As Integer, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, ByRef sStrategy As String, ByRef nEnumSignalCurrent As enuSignals, ByRef nEnumSignalpreviousBar As enuSignals)
    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo() As TypePatternInfo)
    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ReadOnly Property SignalsPC(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSVotingSignals

    Sub GetDataObject()
    Function ReleaseDataObject() As Boolean
    Sub RunAnalysis(ByVal bForce As Boolean, ByVal bForceOptimize As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bCalcGroupStats As Boolean)
    Sub RunAnalysisAsNeeded(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Interface
