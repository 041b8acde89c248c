Imports System.Reflection.Emit

Friend Module modMain

#Region "Constants"

    'consts to change between projects
    Friend Const PROJECT_NAME As String = "Ultimate Indicator Suite Two Library"
    Friend Const PROJECT_NAME_SHORT As String = "UltimateIndicatorSuiteTwo"
    ''' <summary>
    ''' Must match the Namespace declaration above; nothing links them, so rename both.
    ''' </summary>
    Friend Const PROJECT_NAMESPACE As String = "NSUltimateIndicatorSuiteTwo"

    'consts for Namespace, Logs, Print
    Friend Const LOGFILE As String = "OT.log"

#End Region

End Module
