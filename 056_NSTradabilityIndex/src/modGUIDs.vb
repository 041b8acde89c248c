''' <summary>
''' Holds the assembly identifier string as a constant for this library.
''' </summary>
Friend Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "52AF7DA2-950A-415C-A8F3-FFB9428BA976"
End Module
