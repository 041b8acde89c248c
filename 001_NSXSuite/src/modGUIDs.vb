''' <summary>
''' Holds a single Friend constant, a GUID string named for this assembly.
''' </summary>
Friend Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "C9CA839D-8B76-440A-BBE3-226FC207B344"

End Module
