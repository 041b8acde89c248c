' Holds the assembly GUID string as a Friend constant for this project.
Option Explicit On
Option Strict On

Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "81215180-F884-4D5F-BC7E-03DCC0396425"

End Module
