''' <summary>
''' Holds assembly-internal constants for the long and short project names, the namespace and the
''' log file.
''' </summary>
Friend Module modMain

   Friend Const PROJECT_NAME As String = "Money Zone Library"
   Friend Const PROJECT_NAME_SHORT As String = "MoneyZone"
   Friend Const PROJECT_NAMESPACE As String = "NSMoneyZone"
   Friend Const LOGFILE As String = "OT.log"

End Module
