
''' <summary>
''' Next pivot point stop system.
''' </summary>
Public Class CStops_NextPivotPoint
	Inherits EldeLin.CStopBase

    Public Sub New()
        ' Points and medium term are the defaults. With no parameters, the term alone decides
        ' which pivots end the trade.
        MyBase.InitializeStop(False, False, enuPriceUnit.enuPriceUnitPoints, enuTerm.enuTermMedium, True, False, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Next Pivot Point exit", "NPP", "Exits at the first pivot point after entry.")
        MyBase.InitializeDisplaySettings(1, New String() {"Zig Zag"}, New System.Drawing.Color() {System.Drawing.Color.Blue}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, New Short() {1})
        MyBase.InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

	' ----------------------------------------------------------------------
	' Summary
	' ----------------------------------------------------------------------
	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim sMsg As String = String.Empty

			Try
				Dim sSubType As String
				' The term only changes the wording. Every listed price unit returns the same
				' sentence, and an unknown unit asserts in debug builds.
				Select Case mnTerm
					Case EldeLin.enuTerm.enuTermShort : sSubType = "short Term"
					Case EldeLin.enuTerm.enuTermMedium : sSubType = "medium Term"
					Case EldeLin.enuTerm.enuTermLong : sSubType = "long Term"
					Case Else : sSubType = "? Term"
				End Select

				Select Case mnUnit
					Case EldeLin.enuPriceUnit.enuPriceUnitPoints : Return "Next Pivot Point exit (" & sSubType & ")."
					Case EldeLin.enuPriceUnit.enuPriceUnitPercent : Return "Next Pivot Point exit (" & sSubType & ")."
					Case EldeLin.enuPriceUnit.enuPriceUnitATR : Return "Next Pivot Point exit (" & sSubType & ")."
					Case Else : Debug.Assert(False) : Return "Next Pivot Point exit (" & sSubType & ")."
				End Select
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			End Try
		End Get
	End Property

	' ----------------------------------------------------------------------
	' ExecuteExit() Calculate Exit during Analyze() or Backtest() (REQUIRED)
	' ----------------------------------------------------------------------
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
		' Exits on the first pivot that appears after entry, provided it comes before the exit
		' already recorded in tExitInfo.
		Dim sMsg As String = String.Empty
		Try
			Dim anHighPivot(), _
				 anLowPivot() As Integer

			' The pivot calculation is requested with the single parameter 1 and the stop's term.
			' The first integer array is read as high pivots and the second as low pivots; each
			' entry is a bar index that is compared against the entry and exit bars.
			Dim fParam(0) As Single

			fParam(0) = 1

			With CType(oDP, EldeLin.COTDPBase)
				Dim oX As EldeLin.CCalculationsBase = .GetDPCalculation(EldeLin.enuDPCalculationType.enuDPCalculationTypePivotPoints, CType(mnTerm, EldeLin.enuTerm), fParam)

				anHighPivot = oX.ArrayIntegerData(0)
				anLowPivot = oX.ArrayIntegerData(1)
			End With

			' Without either array the exit is left unchanged, and bActive is not set.
			If anHighPivot Is Nothing Or anLowPivot Is Nothing Then Exit Sub

			tExitInfo.bActive = True

			Dim nEnd As Integer = oDP.NumRec - 1
			Dim nTemp As Integer
			Dim nPH As Integer
			Dim nPL As Integer
			' Scanning starts at the entry bar. The first bar where either pivot index lies after
			' entry decides the result and ends the scan.
			For nTemp = lEntryRec To nEnd
				nPH = anHighPivot(nTemp)
				nPL = anLowPivot(nTemp)

				' Make sure we don't get any subsequent signals
				If nPH >= tExitInfo.nExitBar And nPL >= tExitInfo.nExitBar Then
					Exit Sub
				End If

				' The low pivot is checked after the high one against the exit bar as it may just
				' have been updated, so when both qualify the earlier one wins. Example: entry 50,
				' exit 80, nPH 60 and nPL 58 move the exit to 60, then to 58.
				If nPH > lEntryRec OrElse nPL > lEntryRec Then
					If nPH > lEntryRec And nPH < tExitInfo.nExitBar Then
						tExitInfo.nExitBar = nPH
						tExitInfo.nSigExit = EldeLin.enuStops.enuStopNextPivot
					End If

					If nPL > lEntryRec And nPL < tExitInfo.nExitBar Then
						tExitInfo.nExitBar = nPL
						tExitInfo.nSigExit = EldeLin.enuStops.enuStopNextPivot
					End If

					' Returns after the first qualifying bar, even when neither pivot moved the
					' exit.
					Exit Sub
				End If
			Next nTemp
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub

	' ----------------------------------------------------------------------
	' Plot Stop An Exit in the Chart (REQUIRED)
	' ----------------------------------------------------------------------
	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
		Dim sMsg As String = String.Empty
		Try
			If oDP.NumRec <= 0 Then Exit Sub

			' Draws the zig zag for the stop's term over all bars with parameter 1, the same value
			' CalculateExit passes to the pivot calculation, using display setting 0.
			PlotPriceZigZag(oDP, oIndicators, oPlot, mnTerm, 1, 0, oDP.NumRec - 1, manLineColor(0), manLineStyle(0), manLineWidth(0))
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
End Class
