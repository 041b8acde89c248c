''' <summary>
''' Holds one Friend constant, visible only inside this assembly.
''' </summary>
Module modGUIDs
    '- This is used only to identify the assembly itself, not for COM purposes
    Friend Const ASSEMBLY_GUID As String = "356BEB33-BF27-4469-9D17-C2BF63900CB1"
End Module
