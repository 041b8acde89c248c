''' <summary>
''' Holds the assembly's identifying GUID as a constant visible only inside this assembly.
''' </summary>
Friend Module modGUIDs
Friend Const ASSEMBLY_GUID As String = "30979A21-C787-4F56-84DD-EDDA0EFF3983"

End Module
