' Defines an Aroon oscillator with one integer Periods parameter (default 25, range 2 to 200),
' computed by the library's indAroonOscillator from closing prices. Plot and GetEntryFilterData
' each run that calculation separately. Plot draws the result against a fixed 50/0/-50 scale, and
' GetEntryFilterData returns one array as both the long and the short filter data. Exceptions
' accepted by the native filter are logged and swallowed.
Imports OSIndi
Imports EldeLin

Namespace Global.MilaRex
Public NotInheritable Class CAroonOscillator
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
		Call InitializeDescription("Aroon Oscillator", "AROSC", "Aroon up minus Aroon down")
		Call InitializeDisplaySettings(1, New String() {"AROSC"}, New Color() {Color.Blue})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {25})
		Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
		Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
	End Sub

	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, oSignals As CVoteLineBase)
		Dim sErrorDescription As String = ""
		Dim bOK As Boolean
		Dim afUpLine() As Single, afDnLine() As Single
		Dim afAroonOsc() As Single
		Try
			Dim afPrevious(2) As Single
			Dim sPrevious(2) As String

			' mafParamValue holds Single values, so CInt rounds halves to the nearest even number:
			' 25.5 becomes 26 and 26.5 stays 26. The up and down lines are outputs that this
			' method never uses.
			bOK = oIndicators.indAroonOscillator(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), afUpLine, afDnLine, afAroonOsc)
			If bOK Then
				'Plot the Aroon Indicator
				oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afAroonOsc, manLineColor(0), manLineStyle(0), manLineWidth(0), afAroonOsc, afAroonOsc)

				'Setup the custom chart scale
				afPrevious(0) = 50
				afPrevious(1) = 0
				afPrevious(2) = -50
				sPrevious(0) = "50"
				sPrevious(1) = "0"
				sPrevious(2) = "-50"

				' The leading 3 is the count of scale entries and matches the lengths of
				' afPrevious and sPrevious, whose values and labels pair up by index.
				oPlot.PlotFullScaleCustom(3, afPrevious, sPrevious, afAroonOsc, afAroonOsc, False, oPlot.Palette(enuPCDPalette.enuPalScaleText))

			End If
		Catch ex As Exception When EldeLin.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription) = True
			EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
		End Try
	End Sub


	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim sNativeError As String = ""
		Try
			' The raw Single is compared, so 1.6 fails here even though CInt would round it to 2
			' in the calculation.
			If Me.mafParamValue(0) < 2 Then
				sErrorDescription = "Periods cannot be less than two (2)."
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
		Dim afUpLine() As Single = Nothing, afDnLine() As Single = Nothing
		Try
			bOK = oIndicators.indAroonOscillator(0, oDP.NumRec, oDP.ArrClose(), CInt(Me.mafParamValue(0)), afUpLine, afDnLine, afLongIndicator)
			If bOK Then
				' Both ByRef arguments now refer to the same array, so a change made through one
				' is seen through the other.
				afShortIndicator = afLongIndicator
			End If

			'Always returning False as we are not seperating the long and short signals
			bSeperateArrays = False
			' bSeperateArrays is set even when the calculation failed, so the caller always gets a
			' defined value.
			Return bOK

		Catch ex As Exception When EldeLin.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription) = True
			EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
		End Try
	End Function


End Class
End Namespace
