' Names the trace text file; a Public member of a Friend module stays assembly-wide.
Option Strict Off
Option Explicit On

Friend Module modGeneral
    Public Const VBTRACETXTFILE As String = "HurstCycleTrader.txt"
End Module
