' Keeps the assembly GUID as a constant visible only inside this assembly.
Option Explicit On
Option Strict On
Option Infer Off

Module modGUIDs
   Friend Const ASSEMBLY_GUID As String = "A408C655-A954-45E1-82DE-B31BB14B8622"
End Module
