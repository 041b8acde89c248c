' Declares the entry points through which commands are dispatched: a general command chosen by
' enum with an untyped payload, and a symbol-level command that picks a list, group and symbol and
' switches individual processing steps on or off.
Imports System.Runtime.InteropServices

<Guid("080E768C-62D5-473C-90F5-431CA0817EAF")> _
Public Interface ICommandProcessor

  ''' <summary>
  ''' oData is typed Object, so an implementation must convert it to whatever type the given
  ''' nCommand carries.
  ''' </summary>
  Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, ByVal oData As Object)

  ''' <summary>
  ''' Most arguments are positional Booleans, so swapping two still compiles without complaint.
  ''' Naming them at the call site, as in bAnalyze:=True, guards against mixing them up.
  ''' </summary>
  Sub PerformSymbolCommand(ByVal sList As String, _
                           ByVal sGroup As String, _
                           ByVal sSymbol As String, _
                           ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, _
                           ByVal nPeriodicity As enuPeriodicity, _
                           ByVal nCompression As Short, _
                           ByVal bCopyFields As Boolean, _
                           ByVal bDataOnDemandOnly As Boolean, _
                           ByVal bDataDownload As Boolean, _
                           ByVal bAnalyze As Boolean, _
                           ByVal bRTAnalyzeAsNeeded As Boolean, _
                           ByVal bRunStrategies As Boolean, _
                           ByVal bRunPatterns As Boolean, _
                           ByVal bForceBT As Boolean, _
                           ByVal bCalcGroupStats As Boolean, _
                           ByVal bCacheData As Boolean, _
                           ByVal bCalcIndicatorColumns As Boolean, _
                           ByVal bCalcSystemColumns As Boolean, _
                           ByVal bCalcEasyColumns As Boolean, _
                           ByVal dDownloadOptionChain As Boolean, _
                           ByVal bDownloadModeledData As Boolean, _
                           ByVal nTrainingPass As enuNeuralNetworkPass)

End Interface
