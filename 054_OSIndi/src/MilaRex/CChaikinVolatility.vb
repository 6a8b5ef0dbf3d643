' Computes Chaikin volatility from the high and low arrays alone with indChaikinVolatility over a
' Periods window (default 10). It then either plots the result from record 0 on an automatic scale
' or returns it for entry filtering. ValidParameters accepts any Periods of 1 or more, one lower
' than the minimum of 2 set by CCCI and CChaikinMoneyFlow. Plot and GetEntryFilterData read the
' period from mafParamValue and convert it with CInt before the library call.
Imports OSIndi
Namespace Global.MilaRex
Public NotInheritable Class CChaikinVolatility
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
		Call InitializeDescription("Chaikin Volatility", "CHVTY", "Chaikin volatility of high and low")
		Call InitializeDisplaySettings(1, New String() {"CHVTY"}, New Color() {Color.Blue})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {10})
		' The minimum of 1 here and in the optimization call below agrees with the check in
		' ValidParameters.
		Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
		Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
	End Sub

	Public Overloads Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
		Const sFUNCTION_NAME As String = "Plot"
		Dim sNativeStack As String = String.Empty
		Dim afIndicator() As Single

		Try
			With oDP
				' CInt rounds half to even, so a stored 1.5 becomes 2. Validation compares the
				' unrounded value, so 0.6 is rejected even though CInt would give 1.
				If oIndicators.indChaikinVolatility(0, .NumRec, afHigh:=.ArrHigh, afLow:=.ArrLow, lPeriod:=CInt(Me.mafParamValue(0)), afChaikinVolatility:=afIndicator) Then
					oPlot.PlotFullIndicator( _
					  nStartRecord:=0, nEndRecord:=.NumRec - 1, afValues:=afIndicator, _
					  lLineColor:=manLineColor(0), nLineStyle:=manLineStyle(0), nLineWidth:=manLineWidth(0), _
					  afScaleMinValue:=afIndicator, afScaleMaxValue:=afIndicator)
					oPlot.PlotFullScaleAuto(afMinScaleValue:=afIndicator, afMaxScaleValue:=afIndicator)
				End If
			End With
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Sub
	Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Const sFUNCTION_NAME As String = "ValidParameters"
		Dim sNativeStack As String = String.Empty

		Try
			' Exit Function returns the default False with the message set; only values of 1 or
			' more reach the True assignment.
			If Me.mafParamValue(0) < 1 Then
				sErrorDescription = "Periods cannot be less than one (1)."
				Exit Function
			End If
			ValidParameters = True
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Const sFUNCTION_NAME As String = "GetEntryFilterData"
		Dim sNativeStack As String = String.Empty

		Try
			With oDP
				' The result goes straight into the caller's long array, and the short array is
				' assigned only when the call succeeds.
				GetEntryFilterData = oIndicators.indChaikinVolatility(0, .NumRec, afHigh:=.ArrHigh, afLow:=.ArrLow, lPeriod:=CInt(Me.mafParamValue(0)), afChaikinVolatility:=afLongIndicator)
				If GetEntryFilterData Then
					' Same reference, not a copy, so both sides read one series.
					afShortIndicator = afLongIndicator
				End If
				bSeperateArrays = False
			End With
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			' When the filter accepts, the error is logged and the function returns its last
			' assigned value, or False if none was assigned.
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function

End Class
End Namespace
