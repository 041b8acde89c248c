' Requires declared variables and holds friend constants naming the project, its namespace and its
' log file.
Option Explicit On

Module modMain

    Friend Const PROJECT_NAME As String = "WoodiesCCI"
    Friend Const PROJECT_NAME_SHORT As String = "WoodiesCCI"
    Friend Const PROJECT_NAMESPACE As String = "NSWoodiesCCI"

    Friend Const LOGFILE As String = "OT.log"

End Module
