''' <summary>
''' Holds project-wide constants: a log file name, project and namespace names, and a strong-name
''' key file path.
''' </summary>
Module modMain
    Public Const LOGFILE As String = "ot.log"
    Friend Const PROJECT_NAME As String = "Candle Pattern Systems Library"
    Friend Const PROJECT_NAME_SHORT As String = "CandlePatternSystems"
    Friend Const PROJECT_NAMESPACE As String = "NSCandlePatternSystems"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\Dlls\CandlePatternSystems.snk"
End Module
