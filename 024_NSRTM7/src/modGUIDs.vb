''' <summary>
''' Identifies this assembly. Give any copied project a freshly generated value.
''' </summary>
Friend Module modGUIDs
    'http://www.guidgen.com/ or use Tools>Create GUID in MS Visual Studio.

    Friend Const ASSEMBLY_GUID As String = "CB67EEC9-EA43-4458-9C7A-A679D6417AF4"
End Module
