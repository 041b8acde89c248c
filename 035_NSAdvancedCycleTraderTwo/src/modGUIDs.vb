''' <summary>
''' Supplies one fixed GUID string as a Friend constant, so only this assembly can read it.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "65EB05A1-EF32-474A-BB0F-C7F243843862"

End Module
