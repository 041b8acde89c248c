''' <summary>
''' Holds the assembly's identifying GUID as a constant.
''' </summary>
Friend Module modGUIDs
    Friend Const ASSEMBLY_GUID = "B9C5F83F-3182-43CF-9ACD-A94678D403E3"
End Module
