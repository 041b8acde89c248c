' Declares project-wide constants: a log file name, project display and short names, a namespace
' string and the assembly key path.
Imports System.DateTime
Imports CallaRo

Module modMain

    Public Const LOGFILE As String = "ot.log"

    Friend Const PROJECT_NAME As String = "Pattern Systems Library 2"
    Friend Const PROJECT_NAME_SHORT As String = "PatternSystems2"
    Friend Const PROJECT_NAMESPACE As String = "SeldaTiaystems2"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\Dlls\PatternSystems2.snk"

End Module
