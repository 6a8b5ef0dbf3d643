' Produces gap-fade signals early in each session. CreateSignals uses AfterSessionOpen to find
' bars before the session open plus CutTimeMinutes. On those bars it goes short when the day
' opened above the previous close and the bar closes below its own open. It goes long in the
' mirror case. CreatePlot draws nothing.
Imports EldeLin

Public Class CSystemOpenGap
	Inherits CSystemBase

	Public Sub New()
		Dim sDescription As String = "Gap Open."
		Dim asParamNames() As String = {"CutTimeMinutes"}
		Dim aiOptimizationParameter() As Boolean = {False}
		Dim aiMultiTestParameter() As Boolean = {False}
		Dim alParamMax() As Single = {300}
		Dim alParamMin() As Single = {0}
		Dim alParamValue() As Single = {25}
		Dim alParamOptStepSize() As Single = {1}
		Dim alParamOptMin() As Single = {0}
		Dim alParamOptMax() As Single = {300}
		Dim acColor() As System.Drawing.Color = {System.Drawing.Color.Blue}
		Dim aeLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
		Dim alLineWidth() As Short = {1}
		Dim asSignalName() As String = {"Gap Open"}
		Dim alSignalType() As enuParamType = {enuParamType.enuParamTypeInteger}
		Call Me.InitializeSystem(enuSystemClass.enuSystemClassPattern)
		Call Me.InitializeDescription("Gap Open", "GAP-OPEN", sDescription)

		Call Me.InitializeDisplaySettings(asSignalName.Length, asSignalName, acColor, aeLineStyle, Nothing)
		Call Me.InitializeParameters(asParamNames.Length, asParamNames, alSignalType, alParamValue)
		Call Me.InitializeParameterDisplaySettings(alParamMin, alParamMax, aiMultiTestParameter)
		Call Me.InitializeOptimization(alParamOptMin, alParamOptMax, alParamOptStepSize, aiOptimizationParameter)
	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		Return 1
	End Function

	'----------------------------------------------------------------------------------------------------

	Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		Dim nRec As Integer
		Dim nMinutes As Integer
		Dim afSessionOpen() As Single
		Dim afClose() As Single = oDP.ArrClose
		Dim afOpen() As Single = oDP.ArrOpen

		nMinutes = CInt(mafParamValue(0))
		' The hour argument is 0, so the cut-off is the parameter in minutes alone. With the
		' default of 25 and a session opening at 9:30, only bars stamped before 9:55 read 0. Bars
		' after the session close also read 0 and so can signal.
		afSessionOpen = AfterSessionOpen(oDP, 0, nMinutes)

		' The loop starts one record after nStartRec, so the first requested record never signals.
		For nRec = nStartRec + 1 To nEndRec
			If afClose(nRec) < afOpen(nRec) And DailyOpen(oDP, nRec) > PrevClose(oDP, nRec) And afSessionOpen(nRec) = 0 Then
				Call oSignals.AddSignal(enuSignals.enuSignalsShort, nRec)

			ElseIf afClose(nRec) > afOpen(nRec) And DailyOpen(oDP, nRec) < PrevClose(oDP, nRec) And afSessionOpen(nRec) = 0 Then
				Call oSignals.AddSignal(enuSignals.enuSignalsLong, nRec)

			End If
		Next nRec
	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
	End Sub

End Class
