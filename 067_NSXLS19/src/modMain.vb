''' <summary>
''' Holds the project's naming constants and log file name; CSystemsLib.Name returns PROJECT_NAME.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME As String = "XLS-19"
    Friend Const PROJECT_NAME_SHORT As String = "XLS19"
    Friend Const PROJECT_NAMESPACE As String = "NSXLS19"
    Friend Const LOGFILE As String = "OT.log"
End Module
