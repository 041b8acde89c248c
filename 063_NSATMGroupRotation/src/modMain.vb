''' <summary>
''' Holds fixed project names, namespace and the log file name.
''' </summary>
Friend Module modMain
    Friend Const PROJECT_NAME = "ATMGroupRotation"
    Friend Const PROJECT_NAME_SHORT = "ATMGroupRotation"
    Friend Const PROJECT_NAMESPACE = "NSATMGroupRotation"
    Friend Const LOGFILE = "OT.log"
End Module
