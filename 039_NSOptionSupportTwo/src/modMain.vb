''' <summary>
''' Defines the project name, its namespace and the log file name constants.
''' </summary>
Friend Module modMain

	Friend Const PROJECT_NAME$ = "OptionModuleTwo"
	Friend Const PROJECT_NAME_SHORT$ = PROJECT_NAME
	Friend Const PROJECT_NAMESPACE$ = "NS" & PROJECT_NAME

	Friend Const LOGFILE$ = "OT.log"

End Module
