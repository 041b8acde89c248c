Option Strict Off
Option Explicit On


''' <summary>
''' Friend constants are visible only inside this assembly; renaming PROJECT_NAME or
''' PROJECT_NAME_SHORT affects their noted uses.
''' </summary>
Friend Module modMain
	'@<GenerateExternalFile>
	
	Friend Const PROJECT_NAME As String = "Brokerage User Interface Library" 'PROJECT_NAME is referenced by modOTError during initialization
	Friend Const PROJECT_NAME_SHORT As String = "BrokerageUI" 'PROJECT_NAME_SHORT is used in instantiation strings
	Friend Const PROJECT_NAMESPACE As String = "BelleTec"
	Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\VB60\Dlls\BrokerageUI.snk"
	
End Module
