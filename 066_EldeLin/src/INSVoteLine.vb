' Gives a read view of voted signals, orders and statistics for one timeframe, selected by
' periodicity and compression. VotedSignals fills five ByRef arrays, GetOrders and GetOrdersEx
' fill order arrays typed as a class or an interface, and VotedStatistics writes a TSTATS. No
' setter is declared here. Every member has the same parameter types as its namesake in
' INSVotingSignals.
Option Strict On
Imports System.Math

<Runtime.InteropServices.Guid("BE86A501-7801-4FEC-8FAD-9E4624A7EA80")> Public Interface INSVoteLine
  Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, _
                           ByVal nCompression As Short) As Integer
  Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByRef anSig() As Integer, _
                        ByRef anRec() As Integer, _
                        ByRef atPatternInfo() As TypePatternSystemInfo, _
                        ByRef anLongScore() As Short, _
                        ByRef anShortScore() As Short) As Integer
  Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
  Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
  Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoOrders() As IOrderStrategy) As Integer
  Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

End Interface
