' Declares project-wide constants for the library's display name, short name, namespace and log
' file name.
Option Explicit On

Friend Module modMain

#Region " Global Objects "

    Friend Const PROJECT_NAME As String = "RT Futures Strategies Library"
    Friend Const PROJECT_NAME_SHORT As String = "RTFuturesStrategies"
    Friend Const PROJECT_NAMESPACE As String = "NSRTFuturesStrategies"
    Friend Const LOGFILE As String = "OT.log"


#End Region

End Module
