' Defines the library's display name, short name, namespace and log file name as assembly-wide
' constants.
Option Strict On
Option Explicit On

Friend Module modMain
    Friend Const PROJECT_NAME As String = "Money Zone Two Library"
    Friend Const PROJECT_NAME_SHORT As String = "MoneyZone2"
    Friend Const PROJECT_NAMESPACE As String = "NSMoneyZone2"
    Friend Const LOGFILE As String = "OT.log"

End Module
