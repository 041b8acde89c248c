''' <summary>
''' Holds one public constant naming a text file, visible outside the assembly.
''' </summary>
Module modGeneral
    Public Const VBTRACETXTFILE As String = "AdvancedCycleTrader.txt"

End Module
