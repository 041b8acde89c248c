''' <summary>
''' Holds one constant text file name that the project's code can refer to by name.
''' </summary>
Module modGeneral
    Public Const VBTRACETXTFILE As String = "AdvancedCycleTraderTwo.txt"
End Module
