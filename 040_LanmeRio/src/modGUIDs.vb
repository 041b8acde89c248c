''' <summary>
''' GUIDs for the assembly
''' </summary>
Friend Module modGUIDs
    ''' <summary>
    ''' Fixed GUID given to the assembly through the Guid attribute in AssemblyInfo.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "40BD64C8-5AD4-48CC-89BE-69F4CE42D75B"
End Module
