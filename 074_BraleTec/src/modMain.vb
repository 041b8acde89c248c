Imports CallaRo
Module modMain
  Friend Const PROJECT_NAME As String = "ZenreFen Library"
  Friend Const PROJECT_NAME_SHORT As String = "ZenreFen"
  ''' <summary>
  ''' Same value as the Namespace these files declare.
  ''' </summary>
  Friend Const PROJECT_NAMESPACE As String = "BraleTec"

  ' log file name, the application is appended automatically to the front
  ' of this value
  Friend Const LOGFILE As String = "OT.log"

End Module
