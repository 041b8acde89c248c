''' <summary>
''' Holds one fixed GUID string, visible only inside this assembly.
''' </summary>
Friend Module modGUIDs

   Friend Const ASSEMBLY_GUID As String = "F0BC1B65-5714-4D2C-9A6A-FE06B05E72E9"

End Module
