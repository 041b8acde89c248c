''' <summary>
''' Holds one GUID string constant, named for the assembly, for project-wide use.
''' </summary>
Friend Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "8597B0D4-172D-4812-ADFD-A1C324815529"

End Module
