''' <summary>
''' Holds the assembly's identifying GUID as a single friend string constant.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "43FAD539-ED9A-48BD-BA94-AC4D3D2A2682"
End Module
