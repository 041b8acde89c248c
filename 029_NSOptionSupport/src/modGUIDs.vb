''' <summary>
''' Holds the assembly's GUID as a fixed string constant.
''' </summary>
Module modGUIDs
    Public Const ASSEMBLY_GUID As String = "8C511485-1306-4186-A5A1-35107CFC9084"
End Module
