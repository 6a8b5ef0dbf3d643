' A chart template fills a per-record colour array for one chart zone and area over a start and
' end record range, accepts a plottable through LoadPlottable, and supplies a voted signals
' multiplier.
Option Strict On
Option Explicit On

Public Interface IChartTemplate

    Function GetColorArray(ByVal oDP As COTDPBase, ByVal nChartZone As enuPCDChartZone, ByVal sArea As String, ByVal nStartRec As Integer,
                           ByVal nEndRec As Integer, ByRef anColor() As Integer) As Boolean

    Sub LoadPlottable(ByVal oPlottable As CPlottableBase)

    Function GetVotedSignalsMultiplier() As Single

End Interface
