' Declares the contract through which other parts reach the world object: profile mode and symbol
' lists, the periodicity and compression pairs it analyzes, real-time data groups, analysis status
' and plot updates. Many members return their results through ByRef parameters next to a Boolean
' or count, so callers pass variables for the callee to fill. The analyzed pairs are listed by
' combining NumPCS with PCByIndex, and they are queried one at a time through PCAnalyzed and
' DataLastBar.
Imports System.Runtime.InteropServices
Imports CallaRo.SystemCommon.Interfaces
Imports CallaRo.SystemCommon
Imports CallaRo.SystemCommon.Enumerations


'==============================================================================
' File:   iWorld.vb
' Module: World
'
' Description: See World for description of this file.
'==============================================================================
' 
<Guid("85324176-B64B-4B1E-9ACA-75C4095D5D1B")>
Public Interface IWorld '17E51A58-9ADA-40c9-9058-F26F5AE8FFB2
    '-------------------------------------------------------------------
    ' Embedded information.
    '-------------------------------------------------------------------
    Property Name() As String
    ReadOnly Property MinPeriodicity() As enuPeriodicity
    ReadOnly Property MinCompression() As Short

    ''' <summary>
    ''' Returns a Boolean alongside tSettings, which is filled by reference for the given trade
    ''' period and minimum periodicity and compression.
    ''' </summary>
    Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC,
                                ByVal nMinPeriodicity As enuPeriodicity,
                                ByVal nMinCompression As Short,
                                ByRef tSettings As TypeAnalyzeSettings) As Boolean
    Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData
    Function GroupExists(ByVal sGroup As String) As Boolean
    ReadOnly Property ProfileMode() As enuProfileMode
    ReadOnly Property IsEODProfile() As Boolean
    ReadOnly Property IsRTProfile() As Boolean
    ReadOnly Property IsTestProfile() As Boolean
    Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity,
                        ByVal nCompression As Short) As Boolean
    ReadOnly Property NumPCS() As Integer
    ''' <summary>
    ''' Walks the analyzed periodicity and compression pairs: call it for each index within the
    ''' count from NumPCS, and it returns that pair and its two analysis flags through the ByRef
    ''' arguments.
    ''' </summary>
    Sub PCByIndex(ByVal nIndex As Integer,
                  ByRef nPeriodicity As enuPeriodicity,
                  ByRef nCompression As Short,
                  ByRef bAnalyzeStrategies As Boolean,
                  ByRef bAnalyzePatterns As Boolean)
    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean) ' forced to refresh signal in DB

    Sub UpdatePlots()

    Function FindSymbolEx(ByVal sSymbol As String,
                          ByRef sBaseSymbol As String,
                          ByRef sName As String,
                          ByRef sCountry As String,
                          ByRef sExchange As String,
                          ByRef sGroup As String,
                          ByRef nSymbolType As enuSymbolType) As Boolean 'True if sym is in any group, if not False
    ''' <summary>
    ''' nCompression is declared as Int16, the same type as the Short used for compression elsewhere
    ''' in this interface.
    ''' </summary>
    Sub ClickVote(ByVal nButton As enuMouseButtons,
                  ByVal nShift As enuKeyMasks,
                  ByVal nRec As Integer,
                  ByVal oDP As IOTDP,
                  ByVal oAnalyze As IAnalyze,
                  ByVal nPeriodicity As enuPeriodicity,
                  ByVal nCompression As Int16)
    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity,
                                ByVal nCompression As Short)

    ''' <summary>
    ''' These symbol getters take the array ByRef and return an Integer, so the caller supplies an
    ''' array variable that the callee may replace outright.
    ''' </summary>
    Function GetProfileSymbols(ByVal bCurrentListOnly As Boolean,
                               ByRef atSymbols() As tSymbol) As Integer
    Function GetProfileListSymbols(ByVal sList As String,
                                   ByRef atSymbols() As tSymbol) As Integer
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean,
                                ByRef tSettings As TypeGroupTraderSettings)
    Sub SaveGroupTraderSettings(ByVal bETF As Boolean,
                                ByRef tSettings As TypeGroupTraderSettings)

    Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer
    Function IsSymbolsListEditable() As Boolean
    Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer
    Sub ChartGroup(ByVal sGroup As String)
    Sub SaveNTBPeriodsSettings()
    ReadOnly Property AnalysisComplete() As Boolean
    ReadOnly Property AnalysisQueueIsEmpty() As Boolean
    ''' <summary>
    ''' Keyed by the same periodicity and compression pair as PCAnalyzed and
    ''' ResetDataLoadStatistics.
    ''' </summary>
    Function DataLastBar(ByVal nPeriodicity As enuPeriodicity,
                         ByVal nCompression As Short) As Date


End Interface
