Option Strict On
Option Explicit On

''' <summary>
''' The consensus matrices the Consensus block keeps for one symbol when it trains one pair per
''' symbol: the long and the short matrix (either may be Nothing when that side is untrained).
''' </summary>
Public Class CSymbolMatrix
    Public Symbol As String
    Public LongMatrix As OSConsensusMatrixSolver.CMatrix
    Public ShortMatrix As OSConsensusMatrixSolver.CMatrix
End Class
