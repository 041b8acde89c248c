' Defines Friend string constants for the project's full name, short name and namespace, plus a
' log file name, all fixed at compile time.
Imports CallaRo.Enums
Imports CallaRo.Interfaces
Imports CallaRo.Classes

Module modMain
    Friend Const PROJECT_NAME As String = "Advanced Cycle Trader Two Library"
    Friend Const PROJECT_NAME_SHORT As String = "AdvancedCycleTrader2"
    Friend Const PROJECT_NAMESPACE As String = "NSAdvancedCycleTrader2"
    Friend Const LOGFILE As String = "OT.log"
End Module
