' Declares five members with exactly the same signatures as members of INSVotingSignals (voted
' signals, orders and statistics per periodicity and compression). It does not inherit from that
' interface, so one type can implement both.
Imports System.Runtime.InteropServices

<Guid("34D8B8F0-C2A6-4288-8570-E8AA7E96C4C7")> Public Interface INSVoteLine

    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
End Interface
