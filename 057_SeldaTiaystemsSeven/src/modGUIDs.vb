''' <summary>
''' Identifiers that belong to this assembly as a whole.
''' </summary>
Module modGUIDs
	'The following are the UIDs used by the assembly itself
	Friend Const ASSEMBLY_GUID As String = "EF6C7129-AAC9-4C11-A91B-C21BA65E9DD6"

End Module
