' Project name, short name, namespace and log file name constants shared within the assembly.
Option Strict On
Option Explicit On

Friend Module modMain

	Friend Const PROJECT_NAME As String = "Swing-13"
	Friend Const PROJECT_NAME_SHORT As String = "Swing-13"
	Friend Const PROJECT_NAMESPACE As String = "NSSwing-13"
	Friend Const LOGFILE As String = "OT.log"

End Module
