''' <summary>
''' Holds one fixed assembly GUID string, visible only inside this assembly.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "C0F2280F-25FE-45C6-9D9A-3E1BD5A3472F"
End Module
