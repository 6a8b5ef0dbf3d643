' Reads a vote line for one periodicity and compression pair. Signals come back through the ByRef
' arrays anSig, anRec, anLongScore and anShortScore, orders through atOrders, and statistics into
' a ByRef TSTATS. The Num functions return the matching counts.
Imports System.Runtime.InteropServices

<Guid("148DBFBD-4D03-4B78-B079-B486B12158A5")> _
Public Interface INSVoteLine

    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

End Interface
