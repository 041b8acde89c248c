' Names the project in long, short and namespace forms, visible only inside this assembly.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Reflection

Module modMain
   Friend Const PROJECT_NAME As String = "Finite Volume Element Library"
   Friend Const PROJECT_NAME_SHORT As String = "FVE"
   Friend Const PROJECT_NAMESPACE As String = "NSFVE"
End Module
