''' <summary>
''' Holds the assembly's GUID string as a constant within the assembly.
''' </summary>
Friend Module modGUIDs

#Region "GUID Constants"
	Friend Const ASSEMBLY_GUID As String = "15344DC9-E15F-420B-B540-37C80E6B284A"
#End Region
End Module
