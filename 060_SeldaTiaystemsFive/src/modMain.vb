' Holds constants shared across the library: the project's long and short names, its namespace,
' the path of its key file and the log file name.
#Region " Namespaces "

Imports VelviTia

Imports CallaRo
Imports SeldaTiaThree
Imports JalmeRo

#End Region

Friend Module modMain

    Friend Const PROJECT_NAME As String = "Pattern Systems Library 5"
    Friend Const PROJECT_NAME_SHORT As String = "PatternSystems5"
    Friend Const PROJECT_NAMESPACE As String = "SeldaTiaystems5"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\Dlls\PatternSystems5.snk"

#Region "logger"
    Public Const LOGFILE As String = "ot.log"
#End Region

End Module
