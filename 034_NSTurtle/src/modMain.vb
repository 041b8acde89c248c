' Defines Friend constants for the project's names, its namespace and its log file name.
Option Explicit On
Option Strict On

Module modMain

    Friend Const PROJECT_NAME As String = "TurtleTrader"
    Friend Const PROJECT_NAME_SHORT As String = "TurtleTrader"
    Friend Const PROJECT_NAMESPACE As String = "NSTurtleTrader"
    Friend Const LOGFILE As String = "OT.log"

End Module
