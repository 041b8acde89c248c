''' <summary>
''' Holds Friend string constants, visible only inside this assembly, for the project's display
''' name, short name, namespace and strong-name key file path.
''' </summary>
Friend Module modMain

    Friend Const PROJECT_NAME As String = "Neural Network Solver"
    Friend Const PROJECT_NAME_SHORT As String = "NeuralNetworkSolver"
    Friend Const PROJECT_NAMESPACE As String = "NSNeuralNetworkSolver"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\Dlls\NeuralNetworkSolver.snk"

End Module
