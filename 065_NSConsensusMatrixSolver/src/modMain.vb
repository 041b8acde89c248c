''' <summary>
''' Holds the project's display name, short name, namespace and key-file path as Friend constants,
''' visible only inside this assembly.
''' </summary>
Friend Module modMain
    Friend Const PROJECT_NAME As String = "Consensus Matrix Solver"
    Friend Const PROJECT_NAME_SHORT As String = "ConsensusMatrixSolver"
    Friend Const PROJECT_NAMESPACE As String = "NSConsensusMatrixSolver"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\Dlls\ConsensusMatrixSolver.snk"

End Module
