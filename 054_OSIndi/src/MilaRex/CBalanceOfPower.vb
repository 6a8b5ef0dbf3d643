' Defines a zero-based Balance of Power indicator with one integer Periods parameter (default 14,
' range 1 to 200), calculated by the library's indBalanceOfPower from the open, high, low and
' close arrays. Plot and GetEntryFilterData compute the series independently. Plot draws it with
' an automatic scale, and GetEntryFilterData returns the same array for long and short filtering.
' Exceptions accepted by the native filter are logged and swallowed, and the functions then return
' False.
Imports OSIndi
Imports EldeLin

Namespace Global.MilaRex
Public NotInheritable Class CBalanceOfPower
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
		Call InitializeDescription("Balance of Power", "BOP", "Balance of power of buyers and sellers")
		Call InitializeDisplaySettings(1, New String() {"BOP"}, New Color() {Color.Blue})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
		Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
		Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
	End Sub


	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, oSignals As CVoteLineBase)
		Dim sErrorDescription As String = ""
		Dim bOK As Boolean
		Dim afBOP() As Single
		Try
			' The period is stored as a Single and rounded with CInt, so a value such as 14.5 is
			' passed as 14.
			bOK = oIndicators.indBalanceOfPower(0, oDP.NumRec, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(mafParamValue(0)), afBOP)
			If bOK Then
				'Plot the indicator
				oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afBOP, manLineColor(0), manLineStyle(0), manLineWidth(0), afBOP, afBOP)
				' The scale is set from afBOP, given as both arguments, rather than from fixed
				' levels as a custom scale would be.
				oPlot.PlotFullScaleAuto(afBOP, afBOP)
			End If
		Catch ex As Exception When EldeLin.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription) = True
			EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
		End Try
	End Sub


	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim sNativeError As String = ""
		Try
			' Only the lower bound is checked; 0.6 is rejected even though CInt would round it to
			' 1.
			If Me.mafParamValue(0) < 1 Then
				sErrorDescription = "Periods cannot be less than one (1)."
				Exit Function
			End If
			Return True
		Catch ex As Exception When EldeLin.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError) = True
			EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try
	End Function


	Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim sErrorDescription As String = ""
		Dim bOK As Boolean
		Try
			bOK = oIndicators.indBalanceOfPower(0, oDP.NumRec, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(Me.mafParamValue(0)), afLongIndicator)
			If bOK Then
				' The short array is the same object as the long one, not a copy.
				afShortIndicator = afLongIndicator
			End If

			'Always returning False as we are not seperating the long and short signals
			bSeperateArrays = False
			' Returns the library's success flag; bSeperateArrays has already been set whatever
			' that flag is.
			Return bOK

		Catch ex As Exception When EldeLin.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription) = True
			EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
		End Try
	End Function


End Class
End Namespace
