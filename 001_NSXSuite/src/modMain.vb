' Holds Friend constants shared within the project: three name forms and the log file name.
Imports CallaRo

Friend Module modMain

    Friend Const PROJECT_NAME As String = "X-Suite"
    Friend Const PROJECT_NAME_SHORT As String = "XSuite"
    Friend Const PROJECT_NAMESPACE As String = "NSXSuite"
    Friend Const LOGFILE As String = "OT.log"

End Module
