''' <summary>
''' Basic project constants.
''' </summary>
Friend Module modMain
    ''' <summary>
    ''' PROJECT_NAMESPACE differs from the LanmeRio namespace that wraps the code.
    ''' </summary>
    Friend Const PROJECT_NAME As String = "Guppy 2 Library"
    Friend Const PROJECT_NAME_SHORT As String = "Guppy2"
    Friend Const PROJECT_NAMESPACE As String = "MinoVo"
    Friend Const LOGFILE As String = "OT.log"
End Module
