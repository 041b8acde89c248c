' Holds the assembly identifier string.
Option Explicit On
Option Strict On

Friend Module modGUIDs

    'GUIDs
    Friend Const ASSEMBLY_GUID As String = "E6919D1B-E635-4739-B962-319887D0EAB9"

End Module
