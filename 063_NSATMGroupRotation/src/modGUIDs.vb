''' <summary>
''' Holds a fixed GUID string that identifies the assembly.
''' </summary>
Friend Module modGUIDs
    Friend Const ASSEMBLY_GUID = "A8956522-C642-4FD4-BE61-84914780029D"
End Module
