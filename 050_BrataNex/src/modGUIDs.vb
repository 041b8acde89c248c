''' <summary>
''' Friend scope keeps the GUID constant inside this assembly.
''' </summary>
Module modGUIDs

    ' -----------------------------------------------------------------------------
    ' GUIDs used for the structures and their interfaces.
    '
    ' These shall never change. If the implementation changes 
    ' and the semantic remains the same, keep the GUIDs on every
    ' level, be it in a new release or patch.
    '
    ' Only change GUIDs if your changes change semantics.
    '
    ' In this case, also change the name of the interface by adding
    ' a version number at the end, for example, change:
    ' CNSCP_IPosSizerRisk to CNSCP_IPosSizerRisk_2
    '
    ' Reason: Otherwise you will have a name-matching failure
    '         for script-components that is hard to track down
    '         for users - this is better handled by VBScript
    '         (or any other script-language) since the compiler tells
    '         the user that a method/property is missing.
    ' -----------------------------------------------------------------------------

    Friend Const ASSEMBLY_GUID As String = "C2615CA1-320A-4FC0-85F6-43D1C1C0559C"

End Module
