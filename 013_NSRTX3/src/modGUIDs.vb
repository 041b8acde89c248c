''' <summary>
''' Holds the assembly GUID as a constant visible only inside this assembly.
''' </summary>
Friend Module modGUIDs

    ' ----------------------------------
    'Assembly GUID 
    ' ----------------------------------
    Friend Const ASSEMBLY_GUID As String = "26584537-885E-4511-82B3-F11F8267420B"

End Module
