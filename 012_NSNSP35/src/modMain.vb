''' <summary>
''' Friend constants naming the project, its namespace and the log file.
''' </summary>
Friend Module modMain
    Friend Const PROJECT_NAME As String = "NSP-35 Library"
    Friend Const PROJECT_NAME_SHORT As String = "NSP35"
    Friend Const PROJECT_NAMESPACE As String = "NSNSP35"
    Friend Const LOGFILE As String = "OT.log"
End Module
