' Adds a long signal on every bar in the requested range, with no parameters and no warmup.
' CreateSignals covers lStartRec to lEndRec without drawing, and CreatePlot covers all records and
' then draws them.
Option Strict On
Option Explicit On

Imports EldeLin

Public Class CSystemFRL
    Inherits CSystemBase

    Public Sub New()
        MyBase.New()

        Const sDESCRIPTION As String = "This system fires a long signal at every bar."

        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Fire Longs System", "AllLongs", sDESCRIPTION)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return (0)
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                  ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oSignals, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oSignals, oPlot, True)
    End Sub

    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
      ByVal oSignals As CSignalsBase, _
      ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)

        ' A reversed range adds nothing and skips drawing.
        If nEndRec < nStartRec Then Exit Sub

        ' Signals are added in record order, one per bar.
        For lRec As Integer = nStartRec To nEndRec
            oSignals.AddSignal(enuSignals.enuSignalsLong, lRec)
        Next lRec

        If bPlot Then oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase))
    End Sub

End Class
