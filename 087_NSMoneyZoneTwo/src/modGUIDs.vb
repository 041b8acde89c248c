' Holds one GUID string as a constant visible assembly-wide.
Option Strict On
Option Explicit On

Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "0A3121E2-2B9A-433F-930B-F1D94E98E3CE"
End Module
