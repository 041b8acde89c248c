''' <summary>
''' Holds Friend constants used only inside this assembly: the full and short project names, the
''' namespace name and the log file name.
''' </summary>
Module modMain

	' -----------------------------------------------------------------------------
	' Constants/Enums
	' -----------------------------------------------------------------------------

	Friend Const PROJECT_NAME As String = "RT Stocks Strategy Library"
	Friend Const PROJECT_NAME_SHORT As String = "RTStocksStrategy"
	Friend Const PROJECT_NAMESPACE As String = "BrataNex"
    Friend Const LOGFILE As String = "OT.log"

End Module
