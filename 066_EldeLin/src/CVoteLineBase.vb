' Abstract base for a voting line: subclasses implement every INSVoteLine member, each queried by
' periodicity and compression. The class itself adds only a shorter VotedSignals overload, which
' forwards to the full one with throwaway arrays for the pattern information and scores.
Option Explicit On 

Public MustInherit Class CVoteLineBase
   Implements INSVoteLine
   Public MustOverride Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer Implements INSVoteLine.GetOrders
   Public MustOverride Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoOrders() As IOrderStrategy) As Integer Implements INSVoteLine.GetOrdersEx
   Public MustOverride Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVoteLine.NumOrders
   Public MustOverride Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVoteLine.NumVotedSignals

   ''' <summary>
   ''' The five arrays are ByRef, so an implementation can replace them with arrays of its own
   ''' size.
   ''' </summary>
   Public Overloads MustOverride Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                          ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer Implements INSVoteLine.VotedSignals

   ''' <summary>
   ''' The signals and their records alone; the pattern information and scores are dropped.
   ''' </summary>
   Public Overloads Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer) As Integer
      ' These start as Nothing, so the full overload receives empty references it may replace;
      ' they go out of scope when this method returns.
      Dim atPatternInfo() As TypePatternSystemInfo = Nothing
      Dim anLongScore() As Short = Nothing
      Dim anShortScore() As Short = Nothing
      ' The integer result of the full overload is returned unchanged; anSig and anRec are passed
      ' on ByRef, so arrays it assigns reach the caller.
      Return VotedSignals(nPeriodicity, nCompression, anSig, anRec, atPatternInfo, anLongScore, anShortScore)
   End Function

   Public MustOverride Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef TSTATS As TSTATS) Implements INSVoteLine.VotedStatistics
End Class
