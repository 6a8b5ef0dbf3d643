Option Strict Off
Option Explicit On

''' <summary>
''' The library's class, as 098's frmAISystemSelection imports it (Imports
''' OSConsensusMatrixSolver.COSConsensusMatrixSolver) beside its sibling libraries' classes. No
''' caller uses a member of it, so it holds none.
''' </summary>
Public NotInheritable Class COSConsensusMatrixSolver

    Private Sub New()
    End Sub

End Class
