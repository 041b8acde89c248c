Imports System.Reflection.Emit

''' <summary>
''' Written without braces; the Friend module keeps it inside this assembly.
''' </summary>
Friend Module modGUIDs

    'GUID for the entire Solution / Visual Studio Addin / Application / .Net Wrapper 

    Friend Const ASSEMBLY_GUID As String = "8046BE03-7416-4F38-8292-4254912B2C5C"

End Module
