' Starts all analysis, either at once or queued under an enuSymbolCommand.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("A9E13980-49ED-4DE5-B341-3A1E51C02489")> _
Public Interface IAnalyzeServer
    Sub RunAllAnalysis()
    Sub RunAllAnalysisQueued(ByVal nAnalysisCommand As enuSymbolCommand)
End Interface
