''' <summary>
''' Name constants; PROJECT_NAMESPACE titles the status window and tray icon.
''' </summary>
Module modMain
  Friend Const PROJECT_NAME As String = "DataStoreEngine"
  Friend Const PROJECT_NAME_SHORT As String = "DataStoreEngine"
  Friend Const PROJECT_NAMESPACE As String = "PrilaVikStoreEngine"
End Module
