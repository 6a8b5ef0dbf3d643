' Declares a read-only view of a vote line for one timeframe, given as periodicity and
' compression. It exposes signal and order counts, fills ByRef arrays with voted signals, scores
' or COrderStrategy orders, and returns voted statistics as TSTATS.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("A1680601-95D4-412C-BE8A-786B2CD21F28")> _
Public Interface INSVoteLine
    'For OT Voting Method
    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer

    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
End Interface
