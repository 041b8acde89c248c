''' <summary>
''' Holds one public string constant, formatted as a GUID.
''' </summary>
Friend Module modGUIDs
    Public Const ASSEMBLY_GUID As String = "4D3AB497-C1EC-4121-8A05-E4CCFB2BA065"
End Module
