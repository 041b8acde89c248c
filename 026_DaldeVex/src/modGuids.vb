''' <summary>
''' Module for the assembly GUID constant below.
''' </summary>
Module modGuids
' For this project's reference to itself
Friend Const ASSEMBLY_GUID As String = ""


End Module
