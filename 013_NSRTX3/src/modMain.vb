''' <summary>
''' Holds assembly-wide constants: the project's long and short names, its namespace string, and the
''' log file name used for global error handling.
''' </summary>
Friend Module modMain

    ' ---------------------------------
    ' DO NOT CHANGE THE LINES BELOW !!!
    ' ---------------------------------
    Friend Const PROJECT_NAME As String = "RTX-3"
    Friend Const PROJECT_NAME_SHORT As String = "RTX-3"
    Friend Const PROJECT_NAMESPACE As String = "NSRTX-3"

    ' ---------------------------------
    ' Global Errorhandling
    ' ---------------------------------
    Friend Const LOGFILE As String = "OT.log"

End Module
