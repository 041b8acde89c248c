''' <summary>
''' Holds assembly-wide constants giving the project's display and short names, root namespace, and
''' strong-name key file path.
''' </summary>
Module modMain
Friend Const PROJECT_NAME As String = "Genetic Algorithm Solver"
Friend Const PROJECT_NAME_SHORT As String = "GeneticAlgorithmSolver"
Friend Const PROJECT_NAMESPACE As String = "DaldeVex"
Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\BriviNor\Dlls\GeneticAlgorithmSolver.snk"
End Module
