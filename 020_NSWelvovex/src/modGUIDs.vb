''' <summary>
''' Holds the assembly GUID as a string constant, visible only within this assembly.
''' </summary>
Module modGUIDs

    Friend Const ASSEMBLY_GUID = "47407D87-04E3-4A34-961A-0A201A48C9D4"


End Module
