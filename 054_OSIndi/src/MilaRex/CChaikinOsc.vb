' Computes the Chaikin oscillator of the accumulation distribution line from high, low, close and
' volume with indChaikinOsc. It either plots the result over all records on an automatic scale or
' returns it for entry filtering. No parameters are registered, so ValidParameters has nothing to
' check and the library call takes no period. Plot and GetEntryFilterData pass the data provider's
' arrays directly rather than through locals.
Imports OSIndi
Namespace Global.MilaRex
Public NotInheritable Class CChaikinOsc
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
		Call InitializeDescription("Chaikin Oscillator", "CHOSC", "Chaikin oscillator of the accumulation distribution line")
		Call InitializeDisplaySettings(1, New String() {"CHOSC"}, New Color() {Color.Blue})
		' A count of 0 with empty arrays matches the parameterless ValidParameters below, and no
		' display-range or optimization settings follow.
		Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
	End Sub

	Public Overloads Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
		Const sFUNCTION_NAME As String = "Plot"
		Dim sNativeStack As String = String.Empty
		Dim afIndicator() As Single

		Try
			With oDP
				' Drawing covers records 0 through NumRec - 1. Style and width come from the
				' manLineStyle and manLineWidth fields rather than the LineStyle and LineWidth
				' members used by CCCI.
				If oIndicators.indChaikinOsc(0, .NumRec, afHigh:=.ArrHigh, afLow:=.ArrLow, afClose:=.ArrClose, afVolume:=.ArrVolume, afChaikinOsc:=afIndicator) Then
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
			'no params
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
				' The library writes directly into the caller's long array. On failure the short
				' array is left untouched, but bSeperateArrays is still set False.
				GetEntryFilterData = oIndicators.indChaikinOsc(0, .NumRec, afHigh:=.ArrHigh, afLow:=.ArrLow, afClose:=.ArrClose, afVolume:=.ArrVolume, afChaikinOsc:=afLongIndicator)
				If GetEntryFilterData Then
					' Shares the reference rather than copying, so both outputs point to one
					' array.
					afShortIndicator = afLongIndicator
				End If
				bSeperateArrays = False
			End With
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			' If the exception is caught, the function returns the last value assigned to its
			' name, which is False when the library call had not returned True.
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function

End Class
End Namespace
