''' <summary>
''' Holds module-wide constants for the project's display name, short name, namespace name and log
''' file name.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME As String = "Volume Systems 2 Library"
    Friend Const PROJECT_NAME_SHORT As String = "VolumeSystems2"
    Friend Const PROJECT_NAMESPACE As String = "NSVolumeSystems2"

    Friend Const LOGFILE As String = "OT.log"
End Module
