' Declares a read-only view of voted results for a periodicity and compression pair: signal arrays
' with scores, orders in COrderStrategy and IOrderStrategy form, and statistics. Each member's
' signature matches the same-named member of INSVotingSignals, so one object could implement both.
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
<Guid("8F389843-BC9E-406C-89FA-A94C27975C4C")> _
Public Interface INSVoteLine

    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoOrders() As IOrderStrategy) As Integer
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

End Interface
