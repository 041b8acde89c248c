''' <summary>
''' This holds the assembly GUID for COM exposure, so changing it changes the COM identity.
''' </summary>
Friend Module modGUIDs
    ' Mandatory for COM exposed objects
    Friend Const ASSEMBLY_GUID = "21E6C4CF-9254-4956-B0D7-F85A93BF148D"
End Module
