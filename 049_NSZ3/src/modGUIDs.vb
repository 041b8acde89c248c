''' <summary>
''' Keep the GUID in the 8-4-4-4-12 hex digit form without braces, as written now.
''' </summary>
Module modGUIDs

    '===================================================================
    ' GUIDs for AddIns (Classes exposed for outside use, i.e.
    ' Systems and Apps)
    '===================================================================
    '-------------*NEW*----------------*NEW*----------------*NEW*------------------
    ' Changes to this module:
    '   1. Assign an unique GUID to the ASSEMBLY_GUID constant
    '-------------*NEW*----------------*NEW*----------------*NEW*------------------
    Friend Const ASSEMBLY_GUID As String = "9851425A-FC23-4537-AFBD-FBFA1C33C92C"
End Module
