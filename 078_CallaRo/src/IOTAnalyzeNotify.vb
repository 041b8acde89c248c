' Callback contract through which an analysis reports to a named listener. It carries vote
' notifications and changes of kind enuAnalysisChangedType, each for one periodicity and
' compression, with DSS variants of both.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.Guid("C300A41D-2688-4132-B9CE-FEDE9943D120")> _
Public Interface IOTAnalyzeNotify
  <System.Runtime.InteropServices.Guid("C5DAC697-C0E7-4519-9699-45ABA340FC97")> _
  Enum enuAnalysisChangedType
    enuAnalysis_SeizePtrUsage
    enuAnalysis_PtrChanged
    enuAnalysis_StatusChanged
  End Enum
  Sub NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
  Sub NotifyVoteDSS(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
  Sub NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
  Sub NotifyChangeDSS(ByVal oAnalysis As IAnalyze, ByVal nMessage As enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
  ReadOnly Property Name() As String
End Interface
