''' <summary>
''' Holds the library's name, short name, namespace and log-file name constants.
''' </summary>
Friend Module modMain

    '------------------------------
    'Library file defines
    '------------------------------
    Friend Const PROJECT_NAME = "NSP-41 Library"
    Friend Const PROJECT_NAME_SHORT = "NSP41"
    Friend Const PROJECT_NAMESPACE = "NSNSP41"
    Friend Const LOGFILE = "OT.log"

End Module
