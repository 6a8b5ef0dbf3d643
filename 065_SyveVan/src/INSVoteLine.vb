' Declares the COM-visible read side of a vote line for one timeframe. It gives counts of voted
' signals and orders, returns the signal and order arrays through ByRef parameters, and fills
' voted statistics into a TSTATS value.
Imports System.Runtime.InteropServices

'~~> GUID for the interface ----> INSVoteLine
<Guid("BF20A305-115A-41D4-B007-FAFF1E8701B1")> Public Interface INSVoteLine

    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

End Interface
