' Shares the project names and the log file name as constants; CSystemsLib reports the short name
' to the host.
Option Strict On
Option Explicit On

Module modMain
  Friend Const PROJECT_NAME As String = "SqueezeTrader"
  Friend Const PROJECT_NAME_SHORT As String = "SqueezeTrader"
  Friend Const PROJECT_NAMESPACE As String = "NSSqueezeTrader"
  Friend Const LOGFILE As String = "OT.log"

End Module
