''' <summary>
''' Defines the project's long and short names, namespace, and log file name as assembly-wide
''' constants.
''' </summary>
Module modMain

    Friend Const PROJECT_NAME = "Welvovex Library"
    Friend Const PROJECT_NAME_SHORT = "Welvovex"
    Friend Const PROJECT_NAMESPACE = "NSWelvovex"
    Friend Const LOGFILE = "OT.log"

End Module
