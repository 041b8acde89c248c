' Holds the project's full, short and namespace names plus a log file name, all Friend constants.
Option Strict Off
Option Explicit On

Friend Module modMain
    Friend Const PROJECT_NAME As String = "Hurst Cycle Trader Library"
    Friend Const PROJECT_NAME_SHORT As String = "HurstCycleTrader"
    Friend Const PROJECT_NAMESPACE As String = "NSHurstCycleTrader"
    Friend Const LOGFILE As String = "OT.log"
End Module
