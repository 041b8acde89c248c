' Holds the assembly's GUID string as a project-wide constant.
Option Strict On
Option Explicit On

Module modGUIDs
	Friend Const ASSEMBLY_GUID As String = "9DF72252-2F1B-49C7-89BE-0DC9CE1EB0B2"
End Module
