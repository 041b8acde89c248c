' Holds constants and global state for the voting engine: relative paths for the data file and
' libraries, project and namespace names, a trace switch, and shared library and manager
' references that start as Nothing.
Imports CallaRo
Imports DaldeVex
Imports NSNeuralNetworkSolver

Module modMain
    Friend Const INI_TABLE As String = "INI"
    Friend Const INI_DB As String = "\OT.otd"


    Friend Const PROJECT_NAME As String = "Voting Engine"
    Friend Const PROJECT_NAME_SHORT As String = "VotingEngine"
    Friend Const PROJECT_NAMESPACE As String = "NSVotingEngine"

    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\Bin\Dlls\VotingEngine.snk"

    ''' <summary>
    ''' Its level is read from the TraceOptimize entry in application configuration and is off when
    ''' that entry is absent.
    ''' </summary>
    Public gtsOptimize As New TraceSwitch("TraceOptimize", "Is optimization information dumped")

    ''' <summary>
    ''' Until assigned, these references are Nothing, so any member access on them throws
    ''' NullReferenceException.
    ''' </summary>
    Public goIndiLib As CIndicatorLibBase
    Public goGeneticAlgorithmLib As CGeneticAlgorithmLib
    Public goNeuralNetworkLib As CNeuralNetworkLib
    Public goTradePlanManager As ITradePlanManager
    Public goFulcrumManager As IFulcrumManager
    Public gbCacheExits As Boolean = True
    Public goSecurity As CSecurity

    ''' <summary>
    ''' The leading backslash fits appending these paths to a folder path that has no trailing
    ''' separator.
    ''' </summary>
    Friend Const INDIDLL As String = "\Dlls\NSIndicators.dll"
    Friend Const STOPSDLL As String = "\Dlls\NorriVo.dll"
    Friend Const SYSTEMSSDLL As String = "\Dlls\BraveLor.dll"
    Friend Const STRATEGYBLOCKSDLL As String = "\Dlls\NSVotingEngine.dll"
    Friend ReadOnly msLanguageDll() As String = New String() {"\Dlls\OTLanguage.dll"}

    ' Various
    Friend Const ATR_PERIOD As Integer = 14

    Friend Const MAX_STRATEGY_LEN As Integer = 34
    Friend Const VOTING_ENG_NAMESPACE As String = "NSVotingEngine"
    Friend Const VOTING_ENG_RES_NAMSPACE As String = "NSVotingEngineResource"
    Friend Const LIBRARY_EXTENSION As String = ".nsl"
    ''' <summary>
    ''' A time-only literal gives midnight on 1 January of year 1, the default Date value, so it
    ''' equals an unassigned Date.
    ''' </summary>
    Friend Const DATE_INVALID As Date = #12:00:00 AM#

End Module
