''' <summary>
''' Holds the assembly GUID as a module-level string constant.
''' </summary>
Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "356BEB33-BF27-4469-9D17-C2BF63900CB1"

End Module
