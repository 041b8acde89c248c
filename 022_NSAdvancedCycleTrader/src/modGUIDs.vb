''' <summary>
''' Holds one GUID string as a constant visible only within this assembly.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "866F6651-A392-4FCE-9551-07AC501A9FAF"

End Module
