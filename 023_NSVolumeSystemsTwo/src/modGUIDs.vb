''' <summary>
''' Holds the assembly's GUID as a fixed string constant.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "949496A2-42DD-45E8-9F48-E41F33B655B1"
End Module
