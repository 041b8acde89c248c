''' <summary>
''' Holds this library's assembly GUID as a Friend string constant for use inside the assembly.
''' </summary>
Module modGUIDs

    ' *********************************************************************************
    '  Object GUIDs
    '
    '  Libraries
    ' *********************************************************************************

    ' Library
    Friend Const ASSEMBLY_GUID As String = "A4A7C08E-DD81-4121-A68A-7353F6AEF7BD"

End Module
