' Holds the project's display name, short name, namespace and log file name.
Option Explicit On
Option Strict On


Friend Module modMain

    Friend Const PROJECT_NAME As String = "Intrinsic Trend Library"
    Friend Const PROJECT_NAME_SHORT As String = "IntrinsicTrend"
    Friend Const PROJECT_NAMESPACE As String = "NSIntrinsicTrend"
    
    Friend Const LOGFILE As String = "OT.log"

End Module
