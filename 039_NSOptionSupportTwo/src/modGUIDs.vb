''' <summary>
''' Holds the assembly's GUID string as a single module-level constant.
''' </summary>
Friend Module modGUIDs
    Public Const ASSEMBLY_GUID$ = "76EB4993-3C15-4465-9521-04EB823FECF5"
End Module
