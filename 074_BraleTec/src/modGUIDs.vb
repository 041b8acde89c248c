''' <summary>
''' Holds the assembly GUID as a string without braces.
''' </summary>
Friend Module modGUIDs
  ' constants that contain the GUIDS that are used for the assembly
  Friend Const ASSEMBLY_GUID As String = "40E560DB-0824-4072-9F28-D821DADE491D"

End Module
