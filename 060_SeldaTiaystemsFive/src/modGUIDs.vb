Imports System

''' <summary>
''' Holds only the assembly's GUID as a string constant.
''' </summary>
Friend Module modGUIDs

   'This is the assembly's GUID
    Friend Const ASSEMBLY_GUID As String = "B8BC5F1A-E4ED-4FB8-B39F-19BFF0A97156"

End Module
