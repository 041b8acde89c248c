''' <summary>
''' Project-wide constants: log file name, library display and short names, namespace, and
''' strong-name key file path.
''' </summary>
Module modMain
	Public Const LOGFILE As String = "ot.log"
	Friend Const PROJECT_NAME As String = "Pattern Systems 7 Library"
	Friend Const PROJECT_NAME_SHORT As String = "PatternSystemsSeven"
	Friend Const PROJECT_NAMESPACE As String = "SeldaTiaystemsSeven"
	Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\Dlls\PatternSystemsSeven.snk"

End Module
