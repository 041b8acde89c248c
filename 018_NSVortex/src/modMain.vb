''' <summary>
''' Holds Friend constants, visible across the assembly, naming the product, its namespace and the
''' log file.
''' </summary>
Module modMain
  'ProductName
  Friend Const PROJECT_NAME As String = "Vortex"
  Friend Const PROJECT_NAME_SHORT As String = "Vortex"
  Friend Const PROJECT_NAMESPACE As String = "NSVortex"
  Friend Const LOGFILE As String = "OT.log"
End Module
