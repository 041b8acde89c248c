''' <summary>
''' Holds project constants: the full and short project names, the namespace name and the log file
''' name.
''' </summary>
Module modMain

    '------------------------------------------------------------------------
    ' Public Constants
    Friend Const PROJECT_NAME As String = "Trend Break Rule Library"
    Friend Const PROJECT_NAME_SHORT As String = "TrendBreak"
    Friend Const PROJECT_NAMESPACE As String = "NSTrendBreak"
    Friend Const LOG_FILE As String = "OT.log"


End Module
