''' <summary>
''' Holds the assembly GUID as a string constant.
''' </summary>
Module modGUIDs
'------------------------------------------------------------------------
' Assembly GUID
Friend Const ASSEMBLY_GUID = "4484F0E5-E164-40B9-8597-E16AECB7E00E"

End Module
