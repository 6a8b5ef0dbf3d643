' Defines assembly-wide Friend constants that give the project's names and the location of its
' strong-name key file.
Option Strict Off
Option Explicit On

Module modMain

    Friend Const PROJECT_NAME As String = "Consensus Matrix Solver"
    Friend Const PROJECT_NAME_SHORT As String = "ConsensusMatrixSolver"
    Friend Const PROJECT_NAMESPACE As String = "OSConsensusMatrixSolver"

    ''' <summary>
    ''' Absolute path, so it resolves only on machines that have this drive and folder.
    ''' </summary>
    Friend Const PROJECT_ASSEMBLY_KEY As String = "Z:\VB60\Dlls\ConsensusMatrixSolver.snk"

End Module
