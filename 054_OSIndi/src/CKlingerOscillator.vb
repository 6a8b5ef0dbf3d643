''' <summary>
''' Computes the Klinger volume oscillator and its signal line from high, low, close and volume,
''' with one signal-period parameter limited to 2 through 100. Plot draws both lines in a zero-based
''' pane on a shared scale built from their combined minimum and maximum arrays. GetEntryFilterData
''' returns only the oscillator line. ValidParameters enforces the same lower bound of two that the
''' display and optimization ranges use.
''' </summary>
Public Class CKlingerOscillator
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
		Call InitializeDescription("Klinger Oscillator", "KVO", "Klinger volume oscillator and its signal line")
		Call InitializeDisplaySettings(2, New String() {"KVO", "Signal"}, New Color() {Color.Blue, Color.Red})
		Call InitializeParameters(1, New String() {"Signal Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {13})
		Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {100})
		Call InitializeOptimization(New Single() {2}, New Single() {100}, New Single() {1}, New Boolean() {True})
	End Sub
	Public Const FLT_FLOOR As Single = -3.4028235E+38F

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim strStackInfo As String = String.Empty
		Try
			If Me.ParameterValue(0) >= 2 Then
				Return True
			Else
				' A value of 1 gets this message and a False result, while 2 passes.
				sErrorDescription = "Periods cannot be less than two."
				Return False
			End If
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
	End Function

	Public Overrides Sub Plot(oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, oPlot As EldeLin.CSystemPlotExBase, oSignals As EldeLin.CVoteLineBase)
		Dim strStackInfo As String = String.Empty
		Try
			' The period is read once, so the same value drives both the library call and the
			' signal line's plot offset.
			Dim nPeriod As Integer = Me.ParameterValue(0)
			With oDP
				Dim afh() As Single = .ArrHigh, afl() As Single = .ArrLow, afc() As Single = .ArrClose, afv() As Single = .ArrVolume
				Dim afo() As Single = Nothing, afsig() As Single = Nothing
				' The library call receives NumRec - 1 as its second argument, while the min/max
				' calls below receive NumRec; a failed calculation exits without drawing.
				If Not oIndicators.indKlingerOscillator(0, .NumRec - 1, nPeriod, afh, afl, afc, afv, afo, afsig) Then Exit Sub
				' Minimum and maximum arrays are built from both lines, so the oscillator and its
				' signal share one vertical scale in both plot calls and in the auto-scale call.
				Dim afmin() As Single = oIndicators.indMinArray(0, oDP.NumRec, afo, afsig)
				Dim afmax() As Single = oIndicators.indMaxArray(0, oDP.NumRec, afo, afsig)
				' The oscillator starts drawing at index 55 and the signal starts nPeriod bars
				' later; with the default of 13, the signal starts at index 68.
				oPlot.PlotFullIndicator(0 + 55, .NumRec - 1, afo, Me.manLineColor(0), Me.LineStyle(0), Me.LineWidth(0), afmin, afmax)
				oPlot.PlotFullIndicator(0 + 55 + nPeriod, .NumRec - 1, afsig, Me.manLineColor(1), Me.LineStyle(1), Me.LineWidth(1), afmin, afmax)
				oPlot.PlotFullScaleAuto(afmin, afmax)
			End With
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
	End Sub

	Public Overrides Function GetEntryFilterData(oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim strStackInfo As String = String.Empty
		Try
			Dim nPeriod As Integer = Me.ParameterValue(0)
			Dim bWasCalculated As Boolean
			With oDP
				Dim afh() As Single = .ArrHigh, afl() As Single = .ArrLow, afc() As Single = .ArrClose, afv() As Single = .ArrVolume
				Dim afo() As Single = Nothing, afsig() As Single = Nothing
				' Only the oscillator line is passed on; the signal array is computed but not
				' returned.
				bWasCalculated = oIndicators.indKlingerOscillator(0, .NumRec - 1, nPeriod, afh, afl, afc, afv, afo, afsig)
				' Each output gets its own copy, so a change to one never reaches the other;
				' bSeperateArrays False says they hold the same values.
				afLongIndicator = afo.Clone
				afShortIndicator = afo.Clone
				bSeperateArrays = False
				Return bWasCalculated
			End With
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
	End Function
End Class
