''' <summary>
''' Holds the project's display name, short name and namespace as Friend constants.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME As String = "12 Days"
    Friend Const PROJECT_NAME_SHORT As String = "12Days"
    Friend Const PROJECT_NAMESPACE As String = "NS12Days"


End Module
