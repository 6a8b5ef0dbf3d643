' Defines an oscillator trading system that marks a long signal where the RSI falls to or below a
' low level and a short signal where it reaches or passes a high level. The constructor registers
' the description, display, parameter and optimization settings with the base class. CreateSignals
' and CreatePlot both call RunSignals, the first over the requested records without plotting and
' the second over every record with plotting. RunSignals reads the parameters from mafParamValue,
' computes the RSI from closes, adds signals and, when plotting, draws the RSI between fixed
' bounds of 0 and 100.
Imports System.Drawing
Imports EldeLin

Public Class CSystemRSIX : Inherits CSystemBase

	Public Sub New()
		Dim Description As String = "RSI Extreme system."

		'---- Display Settings
		Dim ColorLines() As Color = {Drawing.Color.DarkOrchid}
		Dim LineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}

		'---- Parameters
		Dim ParamNames() As String = {"Periods", "Low Level", "High Level"}
		' Index order is Periods, Low Level, High Level, and RunSignals reads mafParamValue in the
		' same order.
		Dim ParamTypes() As enuParamType = {enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}
		' Defaults give a 3-period RSI, a long signal at 10 or below and a short signal at 90 or
		' above.
		Dim ParamDefaults() As Single = {3, 10, 90}

		'----- Optimization Settings
		Dim MinVals() As Single = {2, 0, 0}
		Dim MaxVals() As Single = {21, 100, 100}
		Dim StepVals() As Single = {4, 5, 10}
		Dim Opt() As Boolean = {False, False, False}

		'---- Graphical Settings
		Dim MinParamVals() As Single = {2, 0, 0}
		Dim MaxParamVals() As Single = {100, 100, 100}

		'---- Call Initialize Methods ----
		MyBase.InitializeSystem(enuSystemClass.enuSystemClassOscillator)
		MyBase.InitializeDescription("Relative Strength Index Extreme", "RSI-X", Description)
		MyBase.InitializeDisplaySettings(1, Nothing, ColorLines, LineStyle, Nothing)
		' The count of 3 matches the length of each parameter array.
		MyBase.InitializeParameters(3, ParamNames, ParamTypes, ParamDefaults)
		MyBase.InitializeParameterDisplaySettings(MinParamVals, MaxParamVals, Nothing, Nothing, Nothing, Nothing)
		MyBase.InitializeOptimization(MinVals, MaxVals, StepVals, Opt)
	End Sub

#Region "Indicator Definitions"
	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			Return "a RSI-X"
		End Get
	End Property
	Public Overrides Function WarmupPeriod(ByRef afMaxParm As Single()) As Integer
		' CInt rounds to the nearest integer and sends ties to the even value, so 2.5 becomes 2.
		Return CInt(afMaxParm(0))
	End Function
#End Region

#Region "Create Signals & Plot"
	Public Overrides Sub CreateSignals( _
	 ByVal lStartRec As Integer, _
	 ByVal lEndRec As Integer, _
	 ByVal oDP As CNSDPBase, _
	 ByVal oSignals As CSignalsBase, _
	 ByVal oIndicators As CIndicatorLibBase _
	)
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

	Public Overrides Sub CreatePlot( _
	 ByVal oDP As CNSDPBase, _
	 ByVal oSignals As CSignalsBase, _
	 ByVal oIndicators As CIndicatorLibBase, _
	 ByVal oPlot As CSystemPlotBase _
	)
		' Covers the whole data set, from record 0 to NumRec - 1, and passes the plot so
		' RunSignals draws.
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub
#End Region

#Region "Custom Class Members"
	Private Sub RunSignals( _
	 ByVal lStartRec As Integer, _
	 ByVal lEndRec As Integer, _
	 ByVal oDP As CNSDPBase, _
	 ByVal oSignals As CSignalsBase, _
	 ByVal oIndicators As CIndicatorLibBase, _
	 ByVal oPlot As CSystemPlotBase, _
	 ByVal bPlot As Boolean _
	)
		'---- Get system parameters ----
		Dim lRSIPeriods As Integer = CInt(mafParamValue(0))
		Dim fLowLevel As Single = mafParamValue(1)
		Dim fHighLevel As Single = mafParamValue(2)

		'---- Run checks on parameters and records ----
		Dim lNumRec As Integer = lEndRec - lStartRec + 1
		' The range must hold more records than the period: start 0 and period 3 pass with end 3
		' (4 records) and return with end 2.
		If (lNumRec <= 0) Or (lNumRec <= lRSIPeriods) Then Return
		If (lNumRec <= 0) Or (lRSIPeriods < 1) Then Return
		If (lEndRec < 0) Then Return
		If (lStartRec < 0) Then Return
		If (lStartRec > lEndRec) Then Return

		Dim afRSI() As Single
		Dim afClose() As Single = oDP.ArrClose()
		' lStartRec + lNumRec equals lEndRec + 1. If the call returns False, no signals are added.
		If (oIndicators.indRelStrengthIndex(0, (lStartRec + lNumRec), afClose, lRSIPeriods, afRSI) = False) Then Return

		'---- Create the bounds and trading signals ----
		Dim AfHigherBound(lEndRec) As Single
		Dim AfLowerBound(lEndRec) As Single
		' First record the RSI has a value on (Periods, 3 by default; it is 0 before), or the first
		' requested record after it, as the RSI is computed from record 0.
		For lRec As Integer = Math.Max(lStartRec, lRSIPeriods) To lEndRec
			' The low level is tested first, so when the levels overlap only a long signal is
			' added: with low 50, high 40 and RSI 45, the result is long.
			If (afRSI(lRec) <= fLowLevel) Then
				' The marker sits 10 above the RSI value for a long and 10 below it for a short.
				oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, (afRSI(lRec) + 10), enuPCDChartZone.enuChartZonePlot1)
			ElseIf (afRSI(lRec) >= fHighLevel) Then
				oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, (afRSI(lRec) - 10), enuPCDChartZone.enuChartZonePlot1)
			End If

			AfLowerBound(lRec) = 0
			AfHigherBound(lRec) = 100
		Next lRec

		'---- Plot the output ----
		If (bPlot) Then
			' oPlot is Nothing when the call comes from CreateSignals, so every plot call must
			' stay inside this bPlot check.
			oPlot.PlotFullIndicator(lStartRec, lEndRec, afRSI, ArrLineColor(0), Me.LineStyle(0), Me.LineWidth(0), AfLowerBound, AfHigherBound)

			'---- Adjust the plot scale ----
			oPlot.PlotFullScaleAuto(AfLowerBound, AfHigherBound)

			'---- Plot the signals ----
			oPlot.PlotFullSignals(oSignals, afRSI, afRSI)
		End If
	End Sub
#End Region
End Class
