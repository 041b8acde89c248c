''' <summary>
''' Holds project naming constants and the log file name.
''' </summary>
Friend Module modMain
    Friend Const PROJECT_NAME = "DalnoTia"
    Friend Const PROJECT_NAME_SHORT = "DalnoTia"
    Friend Const PROJECT_NAMESPACE = "NSDalnoTia"
    Friend Const LOGFILE = "OT.log"
End Module
