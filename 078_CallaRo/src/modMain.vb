Option Strict Off
Option Explicit On

''' <summary>
''' The platform's globals that the libraries share: set by CBaseLib.InitError/InitSDK and by the
''' program that loads the libraries.
''' </summary>
Public Module modMain

    Public goMouse As INSMouse
    Public goProcess As IOTProcessStatus
    Public goIOTDPMgr As IOTDPMgr
    Public gdelCreatePlottable As DelegateCreatePlottable
    Public gdelLoadPlottableStrategyBlock As DelegateLoadPlottableStrategyBlock
    Public gnInternetTimeOut As Integer
    Public goIDataServer As IDataServer
    Public goExistingErrorMsg As frmMsgBox
    ''' <summary>The strategy engine (100's CVotingEngineLib sets it); the language (085) builds a script's plottable through it</summary>
    Public goIVotingEngineLib As IVotingEngineLib

End Module
