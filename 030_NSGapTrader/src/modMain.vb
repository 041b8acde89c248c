''' <summary>
''' Defines Friend constants for the project's full and short names, its namespace and the log file
''' name, shared across this assembly.
''' </summary>
Module modMain

    ' *********************************************************************************
    '  Main DLL Defines
    '
    ' *********************************************************************************

    Friend Const PROJECT_NAME As String = "GapTrader Library"
    Friend Const PROJECT_NAME_SHORT As String = "GapTrader"
    Friend Const PROJECT_NAMESPACE As String = "NSGapTrader"
    Friend Const LOGFILE As String = "OT.log"

End Module
