''' <summary>
''' Holds the assembly's fixed GUID string as a Friend constant.
''' </summary>
Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "743B82B6-9B10-4751-9F56-F19E4F481394"

End Module
