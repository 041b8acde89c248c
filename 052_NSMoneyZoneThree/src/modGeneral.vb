Module modGeneral

    ''' <summary>
    ''' Declared Public, but the module defaults to Friend, so this stays inside this assembly.
    ''' </summary>
    Public Const VBTRACETXTFILE As String = "MoneyZone3.txt"

End Module
