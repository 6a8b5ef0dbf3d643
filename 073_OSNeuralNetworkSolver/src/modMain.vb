' Defines string constants for the project's display name, short name, namespace and key file
' path, visible only inside this assembly because they are Friend.
Option Strict On


Module modMain
    
    Friend Const PROJECT_NAME                    As String = "Neural Network Solver"
    Friend Const PROJECT_NAME_SHORT              As String = "NeuralNetworkSolver"
    Friend Const PROJECT_NAMESPACE               As String = "OSNeuralNetworkSolver"
    Friend Const PROJECT_ASSEMBLY_KEY            As String = "Z:\VB60\Dlls\NeuralNetworkSolver.snk"

End Module
