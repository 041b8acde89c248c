''' <summary>
''' Project wide constants, types, etc per module 
''' </summary>
Public Module modGUIDs
    ''' <summary>
    ''' Compile-time constant, so its text is copied into each place that uses it.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "DA971E18-1AAF-4C77-9EB1-F1570E7554F3" 'Unique identifer of the assembly
End Module
