''' <summary>
''' Holds the assembly GUID as a constant visible only within this assembly.
''' </summary>
Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "81A30EDB-61D4-493B-AB9D-08395C4A28D8"

End Module
