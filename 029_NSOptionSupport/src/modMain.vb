''' <summary>
''' Holds the project's name, short name, namespace and log file constants.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME As String = "OptionModule"
    Friend Const PROJECT_NAME_SHORT As String = "OptionModule"
    Friend Const PROJECT_NAMESPACE As String = "NSOptionModule"
    Friend Const LOGFILE As String = "OT.log"
End Module
