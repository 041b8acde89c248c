''' <summary>
''' Holds the assembly's GUID string as a Friend constant.
''' </summary>
Friend Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "DE8FD403-F602-4FCB-85BE-2E9BD225B844"

End Module
