''' <summary>
''' Friend constants give the project's long, short and namespace names, plus a log file name.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME As String = "Advanced Cycle Trader Library"
    Friend Const PROJECT_NAME_SHORT As String = "AdvancedCycleTrader"
    Friend Const PROJECT_NAMESPACE As String = "NSAdvancedCycleTrader"
    Friend Const LOGFILE As String = "OT.log"

End Module
