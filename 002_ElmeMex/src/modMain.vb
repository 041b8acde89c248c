''' <summary>
''' Holds assembly-wide constants for the project's long and short names, namespace and log file
''' name.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME As String = "ProfitBands Library"
    Friend Const PROJECT_NAME_SHORT As String = "ProfitBands"
    Friend Const PROJECT_NAMESPACE As String = "ElmeMex"
    Friend Const LOGFILE As String = "OT.log"
End Module
