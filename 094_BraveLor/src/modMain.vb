''' <summary>
''' Declares assembly-scoped string constants for the project's names, namespace and a key file
''' path.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME As String = "Systems Library"
    Friend Const PROJECT_NAME_SHORT As String = "Systems"
    Friend Const PROJECT_NAMESPACE As String = "BraveLor"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\Dlls\Systems.snk"
End Module
