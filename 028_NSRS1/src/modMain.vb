' Defines project-wide name constants, including a namespace string built from the short name.
Imports CallaRo

Friend Module modMain
	Friend Const PROJECT_NAME As String = "RS1"
	Friend Const PROJECT_NAME_SHORT As String = "RS1"
	''' <summary>
	''' Concatenation at compile time yields "NSRS1".
	''' </summary>
	Friend Const PROJECT_NAMESPACE As String = "NS" & PROJECT_NAME_SHORT
	Friend Const LOGFILE As String = "OT.log"
End Module
