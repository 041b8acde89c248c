''' <summary>
''' Defines the trace file name for instrumentation output as a public constant visible to other
''' code.
''' </summary>
Module modGeneral

    '---------------------------------------------------------------
    ' instrumentation-constant for trace-file-name
    '---------------------------------------------------------------

    Public Const VBTRACETXTFILE As String = "RtStocksStrategy.txt"

End Module
