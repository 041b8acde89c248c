Option Strict Off
Option Explicit On

''' <summary>
''' The header requires the GUIDs here to stay strictly ascending, so adding one means reordering
''' the others rather than appending.
''' </summary>
Friend Module modGUIDs
	'@<GenerateExternalFile>
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	''IF YOU CHANGE ANYTHING IN THIS FILE YOU MUST REARRANGE''
	''AL GUIDs TOO, BECAUSE THEY MUST BE STRICTLY ASCENDING.''
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	''AssemblyGUID
	Friend Const ASSEMBLY_GUID As String = "AC3A98AD-A14F-48D2-A254-550322479498"
	
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	''IF YOU CHANGE ANYTHING IN THIS FILE YOU MUST REARRANGE''
	''AL GUIDs TOO, BECAUSE THEY MUST BE STRICTLY ASCENDING.''
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
End Module
