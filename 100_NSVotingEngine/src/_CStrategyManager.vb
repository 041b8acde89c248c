Option Strict On
Option Explicit On

Imports System.IO

''' <summary>
''' The COM class interface of CStrategyManager that its methods name in their Implements clauses,
''' in no folder of this part: written for this project from those clauses. (The interface that the
''' ComClass attribute makes cannot be named in code.)
''' </summary>
Public Interface _CStrategyManager
    Sub Reset()
    Function NumStrategies() As Integer
    Function NumLocalStrategies() As Integer
    Function NumServerStrategies() As Integer
    Function LocalStrategy(ByVal nIndex As Integer) As String
    Function ServerStrategy(ByVal nIndex As Integer) As String
    Function Strategy(ByVal nIndex As Integer) As String
    Function IsServerStrategy(ByVal sStrategy As String) As Boolean
    Function IsStrategyEnabled(ByVal sStrategy As String) As Boolean
    Sub EnableStrategy(ByVal sStrategy As String)
    Sub DisableStrategy(ByVal sStrategy As String)
    Function StrategyLoaded(ByVal sStrategy As String) As Boolean
    Function GetStrategyByUniqueId(ByVal sUniqueId As String) As CStrategyBlockBase
    Function GetResult(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bDSS As Boolean) As CVotingResultBase
    Function GetSignals(ByVal oBinReader As BinaryReader, ByVal adActualDPDates() As Date, ByVal oConditionsMgr As CConditionManager) As CVotingSignalsBase
    Function IsAIStrategy(ByVal sStrategyName As String) As Boolean
End Interface

Partial Public Class CStrategyManager
    Implements _CStrategyManager
End Class
