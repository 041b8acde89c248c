''' <summary>
''' Collects the library's name constants: a long and a short display name, a namespace string and a
''' log file name. All are Friend, so code outside the assembly cannot see them. The module holds no
''' state and no code.
''' </summary>
Friend Module modMain
    '---------------------------------------------------------------------------------------
    ' Module      : modMain
    ' Description : Global declarations for the VolumeSystems library
    '---------------------------------------------------------------------------------------

    '---------------------------------------------------------------------------------------
    '   Constants 
    '---------------------------------------------------------------------------------------
    Friend Const PROJECT_NAME As String = "Volume Systems Library"
    Friend Const PROJECT_NAME_SHORT As String = "VolumeSystems"
    Friend Const PROJECT_NAMESPACE As String = "NSVolumeSystems"
    Friend Const LOGFILE As String = "OT.log"

End Module
