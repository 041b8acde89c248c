' Written for this project, in the pattern of the NSP libraries beside it (012, 047): the
' library's names and log file.
Friend Module modMain
    Friend Const PROJECT_NAME = "NSP-33 Library"
    Friend Const PROJECT_NAME_SHORT = "NSP33"
    Friend Const PROJECT_NAMESPACE = "BRIRARO"
    Friend Const LOGFILE = "OT.log"
End Module
