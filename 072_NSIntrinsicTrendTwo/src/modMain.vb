''' <summary>
''' Project-wide names shared across modules.
''' </summary>
Friend Module modMain

    ' *********************************************************************
    '  Used in other modules
    ' *********************************************************************

    ' Project Name needs to be named here and used throughout the project
    Friend Const PROJECT_NAME = "Intrinsic Trend Two Library"
    ''' <summary>
    ''' Same base name as the trace file IntrinsicTrend2.txt.
    ''' </summary>
    Friend Const PROJECT_NAME_SHORT = "IntrinsicTrend2"
    Friend Const PROJECT_NAMESPACE = "NSIntrinsicTrend2"

    Friend Const LOGFILE = "OT.log"     ' We can have multiple log files by changing this

End Module
