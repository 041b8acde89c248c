''' <summary>
''' Friend constants for the project's full and short names, its namespace and log file name.
''' </summary>
Friend Module modMain

    Friend Const PROJECT_NAME As String = "Money Zone Three Library"
    Friend Const PROJECT_NAME_SHORT As String = "MoneyZone3"
    Friend Const PROJECT_NAMESPACE As String = "NSMoneyZone3"

    Friend Const LOGFILE As String = "OT.log"

End Module
