''' <summary>
''' Holds an assembly-wide CallaRo.INSMouse field and a public text-file name constant.
''' </summary>
Friend Module modGeneral

   Friend goMouse As CallaRo.INSMouse

   Public Const VBTRACETXTFILE As String = "MoneyZone.txt"
End Module
