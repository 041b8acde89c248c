''' <summary>
''' Holds shared constant strings for the product's full and short names, its namespace, and a key
''' file path.
''' </summary>
Module modMain

#Region "ThisProduct"

    Friend Const PROJECT_NAME As String = "Patterns Library"
    Friend Const PROJECT_NAME_SHORT As String = "Patterns"
    Friend Const PROJECT_NAMESPACE As String = "SeldaTia"

    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\BriviNor\Dlls\Patterns.snk"

#End Region


End Module
