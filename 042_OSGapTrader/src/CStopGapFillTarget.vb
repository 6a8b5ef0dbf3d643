' Computes a profit-target exit placed between the entry day's open and the previous day's close.
' CalculateExit forwards straight to CalculateExitEx. That method gets its target from GetStop,
' which blends PrevClose and DailyOpen from the shared gap helpers. It then scans forward from the
' entry bar until price touches the target. The tExitInfo argument brings in the last bar to scan
' and carries out the exit bar and reason.
Imports EldeLin

Public Class CStopGapFillTarget
	Inherits CStopBase

	Public Sub New()
		Dim sDescription As String = TL("Gap Fill Target.")
		Dim asParamNames() As String = {"Partial Percentage"}
		Dim aiOptimizationParameter() As Boolean = {False}
		Dim aiMultiTestParameter() As Boolean = {False}
		Dim alParamMax() As Single = {200}
		Dim alParamMin() As Single = {1}
		' The default of 100 puts the target exactly at the previous close. The allowed range of 1
		' to 200 lets it stop short of that close or run past it.
		Dim alParamValue() As Single = {100}
		Dim alParamOptStepSize() As Single = {1}
		Dim alParamOptMin() As Single = {1}
		Dim alParamOptMax() As Single = {200}
		Dim aeParamType() As EldeLin.enuParamType = {enuParamType.enuParamTypeFloat}
		Dim acColor() As System.Drawing.Color = {System.Drawing.Color.Red}
		Dim aeLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
		Dim alLineWidth() As Short = {1}
		Dim asSeriesName() As String = {"Gap Fill Target"}

		Call Me.InitializeStop(False, True, enuPriceUnit.enuPriceUnitPoints, False, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
		Call Me.InitializeDescription("Gaps Fill Target", "Gaps Fill Target", sDescription, "GT")
		Call Me.InitializeDisplaySettings(asSeriesName.Length, asSeriesName, acColor, aeLineStyle, alLineWidth)
		Call Me.InitializeParameters(asParamNames.Length, asParamNames, aeParamType, alParamValue)
		Call Me.InitializeParameterDisplaySettings(alParamMin, alParamMax, aiMultiTestParameter)
		Call Me.InitializeOptimization(alParamOptMin, alParamOptMax, alParamOptStepSize, aiOptimizationParameter)
	End Sub

	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
		Call CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)

	End Sub

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
	End Sub

	Public Overrides ReadOnly Property Summary() As String
		Get
			Return "Gap Fill Target"
		End Get
	End Property

	Public Sub CalculateExitEx(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
		Dim afHigh() As Single
		Dim afLow() As Single
		Dim nRec As Integer
		Dim nEnd As Integer

		' With no usable entry bar or a non-positive percentage, the method returns and leaves
		' tExitInfo as it came in.
		If lEntryRec <= 0 Then Exit Sub
		If mafParamValue(0) <= 0 Then Exit Sub

		Select Case mnEntryCalcOption
			' enuEntry, the option set in the constructor, keeps the entry price
			' passed in.
			Case INSStops.enuEntryCalcOptions.enuEntry
			Case INSStops.enuEntryCalcOptions.enuOpen
				fEntryValue = oDP.Open(lEntryRec)

			Case INSStops.enuEntryCalcOptions.enuClose
				fEntryValue = oDP.Close(lEntryRec - 1)

			Case INSStops.enuEntryCalcOptions.enuHighLow
				If bLong Then
					fEntryValue = oDP.High(lEntryRec - 1)
				Else
					fEntryValue = oDP.Low(lEntryRec - 1)
				End If
		End Select

		tExitInfo.bActive = True
		tExitInfo.fCurrentProfitLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue)
		tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel

		' nExitBar must already hold the last bar to search. If no bar reaches the target, it is
		' left unchanged and no exit reason is set.
		nEnd = tExitInfo.nExitBar


		' With bCloseThruStop, both arrays point at closes, so only a close can reach the target,
		' not an intrabar high or low.
		If bCloseThruStop Then
			afHigh = oDP.ArrClose
			afLow = oDP.ArrClose
		Else
			afHigh = oDP.ArrHigh()
			afLow = oDP.ArrLow
		End If
		' The entry bar itself is checked first, and the loop returns at the first hit.
		If bLong Then
			For nRec = lEntryRec To nEnd
				If (afHigh(nRec) >= tExitInfo.fCurrentProfitLevel) Then
					tExitInfo.nExitBar = nRec
					tExitInfo.nSigExit = enuStops.enuStopFixedProfit
					Return
				End If
			Next
		Else
			For nRec = lEntryRec To nEnd
				If (afLow(nRec) <= tExitInfo.fCurrentProfitLevel) Then
					tExitInfo.nExitBar = nRec
					tExitInfo.nSigExit = enuStops.enuStopFixedProfit
					Return
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' This is a weighted average of the previous close (weight p) and the day's open (weight 100 −
	''' p), where p is the percentage. Example: with a previous close of 100 and an open of 110, p =
	''' 50 gives 50 + 55 = 105, and p = 200 gives 200 − 110 = 90. When either helper cannot find its
	''' day, it returns 0, and that 0 enters the blend.
	''' </summary>
	Private Function GetStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single
		Return mafParamValue(0) * PrevClose(oDP, lEntryRec) / 100 + (100 - mafParamValue(0)) * DailyOpen(oDP, lEntryRec) / 100
	End Function
End Class
