''' <summary>
''' Friend string constants naming the project in long, short and namespace forms, plus a key-file
''' path.
''' </summary>
Friend Module modMain

    Friend Const PROJECT_NAME As String = "Patterns Library 3"
    Friend Const PROJECT_NAME_SHORT As String = "Patterns3"
    Friend Const PROJECT_NAMESPACE As String = "SeldaTia3"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\Dlls\Patterns3.snk"
End Module
