' Defines the project name, short name, namespace and log-file name as friend constants.
Option Strict On
Option Explicit On

Friend Module modMain

    Friend Const PROJECT_NAME As String = "CTX1"
    Friend Const PROJECT_NAME_SHORT As String = "CTX1"
    Friend Const PROJECT_NAMESPACE As String = "NSCTX1"
    Friend Const LOGFILE As String = "OT.log"

End Module
