' Holds one Friend string constant in GUID format, visible only inside this assembly.
Option Strict Off
Option Explicit On

Friend Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "1E63F882-38C3-4894-ACF8-71CB24CBE62F"
End Module
