' Generates long and short signals when a bar breaks through an opening range and closes beyond
' it. The constructor registers two integer parameters, an hour and a minute. RunSignals passes
' these, with the highs, lows and closes, to the upper and lower open-range indicators.
' CreateSignals runs this over the requested records. CreatePlot runs it over every record with
' plotting on, so plotting also passes through the signal loop.
Imports EldeLin

Public Class CSystemGapRange
	Inherits CSystemBase

	Public Sub New()
		Dim sDescription As String = "Gap Range System"
		Dim asParamNames() As String = {"After_Hour", "After_Min"}
		Dim aiOptimizationParameter() As Boolean = {False, False}
		Dim aiMultiTestParameter() As Boolean = {False, False}
		Dim alParamMax() As Single = {12, 59}
		Dim alParamMin() As Single = {1, 0}
		' The defaults give After_Hour 1 and After_Min 0. The allowed ranges are 1 to 12 and 0 to
		' 59.
		Dim alParamValue() As Single = {1, 0}
		Dim alParamOptStepSize() As Single = {1, 1}
		Dim alParamOptMin() As Single = {1, 0}
		Dim alParamOptMax() As Single = {12, 59}
		Dim acColor() As System.Drawing.Color = {System.Drawing.Color.Red, System.Drawing.Color.Green}
		Dim aeLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
		Dim alLineWidth() As Short = {1, 1}
		Dim asSignalName() As String = {"Open Range Lower", "Open Range Upper"}
		Dim alSignalType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}
		Call Me.InitializeSystem(enuSystemClass.enuSystemClassPattern)
		Call Me.InitializeDescription("Gap Range", "GAP-RNG", sDescription)

		Call Me.InitializeDisplaySettings(asSignalName.Length, asSignalName, acColor, aeLineStyle, alLineWidth)
		' The signal-type array doubles as the parameter-type list, so both parameters are
		' integers, and RunSignals reads them back with CInt.
		Call Me.InitializeParameters(asParamNames.Length, asParamNames, alSignalType, alParamValue)
		Call Me.InitializeParameterDisplaySettings(alParamMin, alParamMax, aiMultiTestParameter)
		Call Me.InitializeOptimization(alParamOptMin, alParamOptMax, alParamOptStepSize, aiOptimizationParameter)
	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		Return 1
	End Function

	'----------------------------------------------------------------------------------------------------

	Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		Call RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, False, Nothing)
	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, True, oPlot)
	End Sub

	Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal bPlot As Boolean, ByVal oPlot As CSystemPlotBase)
		Dim nRec As Integer
		Dim afRangeUpper() As Single = Nothing
		Dim afRangeLower() As Single = Nothing
		Dim afHigh() As Single = oDP.ArrHigh
		Dim afLow() As Single = oDP.ArrLow
		Dim afClose() As Single = oDP.ArrClose

		' The upper range is built from highs and uses the second display setting. The lower range
		' is built from lows and uses the first. If either call returns False, no signals are
		' added.
		If Not CIndicatorOpenRangeUpper.indOpenRangeUpper(oDP, nStartRec, nEndRec - nStartRec + 1, afClose, afHigh, CInt(mafParamValue(0)), CInt(mafParamValue(1)), bPlot, oPlot, manLineColor(1), manLineWidth(1), manLineStyle(1), afRangeUpper) Then Exit Sub
		If Not CIndicatorOpenRangeLower.indOpenRangeLower(oDP, nStartRec, nEndRec - nStartRec + 1, afClose, afLow, CInt(mafParamValue(0)), CInt(mafParamValue(1)), bPlot, oPlot, manLineColor(0), manLineWidth(0), manLineStyle(0), afRangeLower) Then Exit Sub

		For nRec = nStartRec To nEndRec
			' A long needs the bar to trade below the upper level yet close above it, for example
			' low 100.5 and close 101.2 against a level of 101. The long test runs first, so a bar
			' meeting both tests gives only a long.
			If afClose(nRec) > afRangeUpper(nRec) And afLow(nRec) < afRangeUpper(nRec) Then
				Call oSignals.AddSignal(enuSignals.enuSignalsLong, nRec)
			ElseIf afClose(nRec) < afRangeLower(nRec) And afHigh(nRec) > afRangeLower(nRec) Then
				Call oSignals.AddSignal(enuSignals.enuSignalsShort, nRec)
			End If
		Next nRec
	End Sub

End Class
