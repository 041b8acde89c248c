' Holds the assembly's GUID string as a project-wide constant.
Option Explicit On
Option Strict On

Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "385D5EB7-D4C0-4ABF-ACD8-89695116C39A"

End Module
