Option Strict Off
Option Explicit On

Imports System.IO
Imports CallaRo

''' <summary>
''' The strategy manager (goVote): the loaded strategies, the timeframes they analyse, and their
''' results and orders.
''' </summary>
Public Interface IStrategyManager
    Sub Reset()
    Function LoadStrategies(ByVal sProfilePath As String, ByVal nProfileMode As enuProfileMode, ByVal oSymbol As LandeBex, ByVal bValidateStrategySymbols As Boolean) As String
    Function NumStrategies() As Integer
    Function NumLocalStrategies() As Integer
    Function NumServerStrategies() As Integer
    Function LocalStrategy(ByVal nIndex As Integer) As String
    Function ServerStrategy(ByVal nIndex As Integer) As String
    Function Strategy(ByVal nIndex As Integer) As String
    Function GetStrategyNames(ByRef asStrategyNames() As String) As Integer
    Property BestStrategy As String
    Function IsServerStrategy(ByVal sStrategy As String) As Boolean
    Function IsStrategyEnabled(ByVal sStrategy As String) As Boolean
    Sub EnableStrategy(ByVal sStrategy As String)
    Sub DisableStrategy(ByVal sStrategy As String)
    Function StrategyLoaded(ByVal sStrategy As String) As Boolean
    Function IsAIStrategy(ByVal sStrategyName As String) As Boolean
    Function IsTimeFrameEnabledForStrategy(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    Function GetStrategyByUniqueId(ByVal sUniqueId As String) As CStrategyBlockBase
    Function ValidateStrategySystems(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String) As Boolean
    Function ValidateStrategySystems(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String, ByVal bSilent As Boolean) As Boolean
    Function GetBadSystemNames() As String
    Function GetResult(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bDSS As Boolean) As CVotingResultBase
    Function GetSignals(ByVal oBinReader As BinaryReader, ByVal adActualDPDates() As Date, ByVal oConditionsMgr As CConditionManager) As CVotingSignalsBase
    Sub DeleteStrategyResults(ByVal sResultsPath As String, ByVal sStrategy As String)
    Sub CleanupResultsDatabase(ByVal sProfileName As String, ByVal sProfileDBPath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
    Sub DeleteSymbolOrders(ByVal sProfileName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bRegular As Boolean, ByVal bDSS As Boolean)
    Sub DeleteStrategyOrders(ByVal sProfileName As String, ByVal sStrategyName As String)
    Sub SetSWMarketState(ByVal bEnable As Boolean, ByVal sSymbol As String, ByVal sMarketState As String)
    ReadOnly Property NumPeriods As Integer
    ''' <summary>
    ''' The timeframe at nIndex (0 to NumPeriods - 1), or of the given periodicity and compression.
    ''' </summary>
    Default ReadOnly Property Period(ByVal nIndex As Integer) As CPeriod
    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod
    Function NumAnalyzedPeriods() As Integer
    Sub ClearPeriods()
    Sub AddPeriod(ByVal oPeriod As CPeriod)
    Function GetSFParameterList() As CSFData
    Sub SetSFParameters(ByVal oSFParameters As CSFData)
End Interface
