' Computes the choppiness index from high, low and close with indChoppiness, routing both drawing
' and entry filtering through the private PlotIndicator helper. PlotIndicator checks the period
' and record count, calls the library, and draws only when asked. Plot calls it with a plot object
' and drawing on. GetEntryFilterData calls it with Nothing and drawing off, so the same
' calculation fills the caller's long array. One integer parameter, Periods (default 14), must be
' at least 1.
Imports OSIndi
Namespace Global.MilaRex
Public NotInheritable Class CChoppiness
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
		Call InitializeDescription("Choppiness Index", "CHP", "Choppiness index")
		Call InitializeDisplaySettings(1, New String() {"CHP"}, New Color() {Color.Blue})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
		Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
		Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
	End Sub
	''' <summary>
	''' Returns False when any guard or the library call fails, and returns True once the series is
	''' computed and, if requested, drawn. It has no Try of its own, so exceptions reach the calling
	''' method's handler.
	''' </summary>
	Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase, ByRef afIndicator() As Single, _
	  ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
		Const sFUNCTION_NAME As String = "PlotIndicator"

		Dim nPeriod As Integer = CInt(Me.mafParamValue(0))
		If nPeriod < 1 Then
			Return False
		End If

		If oDP.NumRec < 1 Then
			Return False
		End If

		' At least one record more than the period is needed. Periods 14 requires 15 records, so
		' exactly 14 records returns False.
		If nPeriod + 1 > oDP.NumRec Then
			Return False
		End If

		If Not oIndicators.indChoppiness(nStartRec:=0, nNumRec:=oDP.NumRec, _
		  afHigh:=oDP.ArrHigh, afLow:=oDP.ArrLow, afClose:=oDP.ArrClose, _
		  nPeriods:=nPeriod, afChoppiness:=afIndicator) Then

			Return False
		End If

		' oPlot is used only inside this branch, which is what lets GetEntryFilterData pass
		' Nothing with bShouldPlot False.
		If bShouldPlot Then
			oPlot.PlotFullIndicator(nStartRecord:=0, nEndRecord:=oDP.NumRec - 1, _
			  afValues:=afIndicator, lLineColor:=manLineColor(0), nLineStyle:=manLineStyle(0), nLineWidth:=manLineWidth(0), _
			  afScaleMinValue:=afIndicator, afScaleMaxValue:=afIndicator)

			oPlot.PlotFullScaleAuto(afMinScaleValue:=afIndicator, afMaxScaleValue:=afIndicator)
		End If

		Return True
	End Function
	Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Const sFUNCTION_NAME As String = "ValidParameters"
		Dim sNativeStack As String = String.Empty

		Try
			' Exit Function returns the default False. Because this compares the value before CInt
			' rounding, 0.6 is rejected here even though PlotIndicator would round it to 1.
			If Me.mafParamValue(0) < 1 Then
				sErrorDescription = "Period must be greater than zero."
				Exit Function
			End If

			Return True
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function

	Public Overloads Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
	  ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, _
	  ByVal oSignals As EldeLin.CVoteLineBase)
		Const sFUNCTION_NAME As String = "Plot"
		Dim sNativeStack As String = String.Empty

		Dim afIndicator() As Single

		Try
			' The Boolean result is discarded; when a guard fails nothing is drawn and Plot ends
			' without logging anything.
			PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, _
	  ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, _
	  ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Const sFUNCTION_NAME As String = "GetEntryFilterData"
		Dim sNativeStack As String = String.Empty

		Try
			' Set first, so it is False even when PlotIndicator fails.
			bSeperateArrays = False
			If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then
				Return False
			End If
			' The short side shares the long array's reference instead of getting a copy.
			afShortIndicator = afLongIndicator

			Return True
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function

End Class
End Namespace
