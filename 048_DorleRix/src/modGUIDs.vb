''' <summary>
''' Holds fixed project naming constants and an assembly GUID string for the parser project.
''' </summary>
Friend Module modGUIDs
    Friend Const PROJECT_NAME As String = "VBAParser"
    Friend Const PROJECT_NAME_SHORT As String = "VBAParser"
    Friend Const PROJECT_NAMESPACE As String = "DorleRix"
    Friend Const ASSEMBLY_GUID As String = "4BE00844-208D-49F7-AD0C-2A394C0CACC4"
End Module
