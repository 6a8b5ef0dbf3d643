' Wraps the Rhino HMA as a trading system with the same Period parameter and limits as the
' indicator. Both signal creation and plotting call RunSignals from record 0 to NumRec, differing
' only in the plot object and the final flag that turns drawing on.
Imports EldeLin

Partial Public Class CSystemRhinoHMA
    Inherits CSystemBase

    Public Sub New()
     Dim sSummary As String = "Rhino Hull Moving Average"
     Dim asPlotTitles() As String = {"Rhino HMA Up", "Rhino HMA Down"}
     Dim asPlotColors() As Color = {Color.Blue, Color.Red}
     Dim anPlotStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
     Dim anPlotWidths() As Int16 = {1, 1}
     Dim asParamNames() As String = {"Period"}
     Dim anParamTypes() As enuParamType = {enuParamType.enuParamTypeInteger}
     Dim afParamDefaultValues() As Single = {20}
     Dim afParamMin() As Single = {3}
     Dim afParamMax() As Single = {100}
     Dim afParamIncrement() As Single = {3}
     Dim afOptMin() As Single = {100}
     Dim afOptInc() As Single = {5}
     Dim abOptimize() As Boolean = {False}
     Dim abPrecision() As Boolean = {False}


    InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)
    InitializeDescription("Rhino HMA", "RhinoHMA", sSummary)
    InitializeDisplaySettings(asPlotTitles.Length, asPlotTitles, asPlotColors, anPlotStyles, Nothing)
    InitializeParameters(asParamNames.Length, asParamNames, anParamTypes, afParamDefaultValues)
    InitializeParameterDisplaySettings(afParamMin, afParamMax, abPrecision, Nothing, Nothing, Nothing)
    InitializeOptimization(afParamIncrement, afOptMin, afOptInc, abOptimize)
	End Sub

	
	''' <summary>
	''' Assigning to the function name sets its return value, so the warm-up is a fixed 3 bars
	''' whatever afMaxParm holds.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() as Single) as Integer
		Warmupperiod = 3
	End Function
	
	Public Overrides Sub CreateSignals(Byval nStartRec as Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		Dim oPlot As CSystemPlotBase = Nothing
	
		' No plot object is passed and the final flag is False, so this run only produces signals.
		RunSignals(0, oDP.NumRec, oDP, oSignals, oIndicators, oPlot, False)
	End Sub
	
	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
	
		RunSignals(0, oDP.NumRec, oDP, oSignals, oIndicators, oPlot, True)
	End Sub
	
End Class
