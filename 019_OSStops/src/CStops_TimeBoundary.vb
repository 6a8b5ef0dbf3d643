'****************************************************************************************
'CStops_TimeBoundary:  Trade Session Boundary Stop
'****************************************************************************************
Public Class CStops_TimeBoundary
	Inherits EldeLin.CStopBase

    Public Sub New()
        MyBase.InitializeStop(False, False, enuPriceUnit.enuPriceUnitNone, False, False, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Trade Session Boundary Stop", "TB", "Exits intraday trades a number of minutes before the session closes.")
        MyBase.InitializeDisplaySettings(1, New String() {"Exit"}, New System.Drawing.Color() {System.Drawing.Color.Red}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, New Short() {1})
        MyBase.InitializeParameters(1, New String() {"Minutes"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {5})
    End Sub

	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim sNativeErrorInfo As String = String.Empty
			Try
				Dim sSummary As String
				sSummary = "Trade Session Boundary Stop, " & CStr(mafParamValue(0)) & " minutes before session close."
				Summary = sSummary
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
				Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' For minute data only. Walks from the entry bar to the current exit bar and moves the exit to
	''' the bar that falls parameter 0 minutes before its session close. It never moves the exit
	''' later.
	''' </summary>
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
		Const PROCNAME = "CalculateExit"
		Dim sNativeErrorInfo As String = String.Empty
		Dim nEntryBar As Integer
		Dim nLastBar As Integer
		Dim nBoundaryRec As Integer
		Dim tpp As EldeLin.INSTradePeriodPC
		Dim adtThruDate() As Date
		Dim nRec As Integer
		Dim dtIntraBarCloseDate As Date
		Dim dtExitDate As Date

		Try
			' Any other base periodicity leaves tExitInfo untouched, and not even marked active.
			If oDP.Period.BasePeriodicity <> EldeLin.enuPeriodicity.enuPeriodMinutes Then Exit Sub
			If oDP.NumRec <= 0 Then Exit Sub

			'Boundaries are only implemented (effective) for intra-day data.
			'If the entry price is not the open of the current bar, the boundary
			'stop is in effect for the current bar, otherwise it comes into play
			'from the next bar.

			tExitInfo.bActive = True

			' The trade period supplies each bar's session close and maps clock times back onto
			' trade dates.
			tpp = CType(oDP, EldeLin.COTDPBase).TradePeriod(oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
			adtThruDate = oDP.ArrDate
			nEntryBar = lEntryRec
			nLastBar = tExitInfo.nExitBar

			For nRec = nEntryBar To nLastBar
				'This is complicated by some end times of day that are AFTER the end of trade period;
				'in other words, the close OCCURS on the next trade date but is recorded with the prior date.
				'Also, a close at 00:00:00 would OCCUR on the following date but is RECORDED with that same date (at the end of the day).
				dtIntraBarCloseDate = tpp.MakeCloseDate(adtThruDate(nRec))
				If mafParamValue(0) <> 0 Then
					' Example: a session closing at 16:00 with parameter 0 at 15 gives an exit
					' time of 15:45. CInt rounds a fractional value to a whole minute.
					dtExitDate = dtIntraBarCloseDate.AddMinutes(-CInt(mafParamValue(0)))
				Else
					dtExitDate = dtIntraBarCloseDate
				End If
				dtExitDate = tpp.MakeTradeDate(dtExitDate)  'map onto the appropriate trade date in case the exit time is for a time to close just after midnight

				nBoundaryRec = oDP.FindRecordByDate(dtExitDate)
				' A boundary past the current exit bar ends the search with the exit unchanged. A
				' boundary at or before the bar being tested lets the loop try the next bar.
				If nBoundaryRec > tExitInfo.nExitBar Then  'boundary occurs after the entire stop zone
					Exit Sub
				ElseIf nBoundaryRec > 0 And nBoundaryRec > nRec Then  'boundary occurs after the current bar, indicating we should stop at the current bar if applicable
					If (oDP.Date(nBoundaryRec) < dtExitDate) Then
						'This is a bad exit date.  This remains a problem where SQL code (in either Dev (DB.OSES) or Lab (MasterSpreadsheets))
						'inserts bad data into the database.  This program chunk should handle it gracefully.
						'If this should occur, increment the record number by one and use that.  This makes the assumption that a bad
						'exit will never occour with two successive dates not matching up to the appropriate trade date increments.
						nBoundaryRec = nBoundaryRec + 1
						If nBoundaryRec >= oDP.NumRec Then Exit For 'exit date is later than any bar data!!  just leave the stop as is, so the entity is not closed
						Debug.Assert(oDP.Date(nBoundaryRec) >= dtExitDate)
					End If

					tExitInfo.nExitBar = nBoundaryRec
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopTimeBoundary
					Exit For
				End If
			Next nRec
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
			Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
		End Try
	End Sub

	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
		Dim sNativeErrorInfo As String = String.Empty
		Dim lTradeEnterRec As Integer
		Dim lTradeExitRec As Integer
		Dim lPrevTradeVersion As Integer
		Dim lTradeVersion As Integer
		Dim nEntryBar As Integer
		Dim nExitBar As Integer
		Dim bLong As Boolean
		Dim bGot As Boolean
		Dim nExitRecNumber As Integer
		Dim tExInfo As EldeLin.INSStops.TypeExitInfo
		Dim anPlotStyle(0) As Short
		Dim arrPlotLines()() As Single
		Dim arrPlotPrices()() As Single
		Dim arrPlotCounts() As Integer
		Dim arrPlotColors() As Short
		Dim lNumPlotLines As Integer

		Try
			anPlotStyle(0) = CShort(manLineStyle(0))

			If (oDP.Periodicity <> EldeLin.enuPeriodicity.enuPeriodMinutes) Then Exit Sub
			If (oDP.NumRec <= 0) Then Exit Sub
			bGot = oSignals.GetNextTrade(0, lTradeEnterRec, lTradeExitRec, lTradeVersion, nEntryBar, 0.0F, bLong)
			While (bGot)
				nExitRecNumber = -1
				tExInfo = New EldeLin.INSStops.TypeExitInfo
				tExInfo.nExitBar = lTradeExitRec
				Call CalculateExit(bLong, oDP, oIndicators, lTradeEnterRec, 0.0F, False, anLongAdvisor, anShortAdvisor, tExInfo)
				If tExInfo.nSigExit = EldeLin.enuStops.enuStopTimeBoundary Then nExitRecNumber = tExInfo.nExitBar
				If nExitRecNumber > 0 Then
					Call PlotLine(nExitRecNumber, oDP.Close(lTradeEnterRec), nExitRecNumber, oDP.Close(nExitRecNumber), 0, arrPlotLines, arrPlotPrices, arrPlotCounts, arrPlotColors, lNumPlotLines)
				End If
				bGot = oSignals.GetNextTrade(lTradeVersion, lTradeEnterRec, lTradeExitRec, lTradeVersion, nEntryBar, 0.0F, bLong)
			End While
			' The collected segments are drawn in one call across the full bar range.
			Call PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, arrPlotLines, arrPlotPrices, arrPlotCounts, arrPlotColors, lNumPlotLines, manLineColor, manLineStyle, manLineWidth)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
			Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Every parameter must be a whole number from 0 to 2147483647: 15 passes, while 15.5 and -1
	''' fail.
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Const PROCNAME = "ValidParameters"
		Dim sNativeErrorInfo As String = String.Empty
		Dim bValid As Boolean
		Dim nParam As Integer

		Try
			bValid = True

			'Validate the parameters.  If a parameter is invalid set the bValid variable
			'to false
			'+ the parameter is passed in as a Single
			'+ the value must be a positive whole number
			'+ (much) less than 2^31
			For nParam = 0 To mafParamValue.Length - 1
				If mafParamValue(nParam) < 0 OrElse _
				 CDbl(mafParamValue(nParam)) > 2147483647 OrElse _
				 (Math.Abs(mafParamValue(nParam) - CInt(mafParamValue(nParam))) > 0) Then
					bValid = False
				End If
			Next nParam

			' The localized message is set only when some parameter fails.
			If (bValid = False) Then
				sErrorDescription = EldeLin.modLocalize.TL("Invalid Parameter")
			End If

			ValidParameters = bValid
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
			Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
		End Try
	End Function

End Class
