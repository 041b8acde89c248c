''' <summary>
''' Holds one constant, the assembly's identifier string, visible only inside this assembly.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "9AC97BDD-E906-413B-9895-DDF0A2E215E9"
End Module
