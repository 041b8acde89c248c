' Holds the assembly's GUID as a project-wide constant.
Option Strict On
Option Explicit On 

Friend Module modGUIDs

	Friend Const ASSEMBLY_GUID As String = "6C588BA2-4E81-441A-8971-A2A41C4E7A71"

End Module
