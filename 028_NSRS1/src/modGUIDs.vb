''' <summary>
''' Holds one GUID string constant for project-wide use, with no logic.
''' </summary>
Friend Module modGUIDs
	Friend Const ASSEMBLY_GUID As String = "CA078C61-C24C-47D3-8FFE-8E905C2F8C31"
End Module
