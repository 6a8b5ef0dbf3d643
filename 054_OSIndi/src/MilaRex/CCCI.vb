' Computes the Commodity Channel Index from high, low and close prices with indCCI, then either
' draws it or returns it for entry filtering. The constructor registers one integer parameter,
' Periods (default 14). Plot and GetEntryFilterData both read it before calling the library, and
' ValidParameters rejects values below 2. Plot puts a fixed three-mark scale at 100, 0 and -100 in
' place of an automatic one. Plot, ValidParameters and GetEntryFilterData each wrap their work in
' a Try. Its When clause catches and logs an exception only when FilterNativeException returns
' True; otherwise the exception propagates.
Imports OSIndi
Namespace Global.MilaRex
Public NotInheritable Class CCCI
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
		Call InitializeDescription("Commodity Channel Index", "CCI", "Commodity channel index")
		Call InitializeDisplaySettings(1, New String() {"CCI"}, New Color() {Color.Blue})
		' Each array holds one entry, matching the parameter count of 1. The 2 given on the next
		' two lines agrees with the minimum that ValidParameters enforces.
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
		Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
		Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
	End Sub

	Public Overloads Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
		' Must equal the lengths of sNote and afNoteValues, which both hold three entries in the
		' same order, so the label "100" pairs with the value 100.
		Const ELEMENTS As Short = 3
		Dim sNote() As String = New String() {"100", "0", "-100"}
		Dim afNoteValues() As Single = New Single() {100, 0, -100}
		Dim afIndicator() As Single
		Const sFUNCTION_NAME As String = "Plot"
		Dim sNativeStack As String = String.Empty

		Try
			With oDP
				' When indCCI returns False nothing is drawn and Plot ends quietly. CInt rounds
				' the parameter to the nearest integer, so 14.6 becomes 15.
				If oIndicators.indCCI(0, .NumRec, afHigh:=.ArrHigh, afLow:=.ArrLow, afClose:=.ArrClose, _
				  lPeriods:=CInt(Me.ParameterValue(0)), afCCI:=afIndicator) Then
					oPlot.PlotFullIndicator( _
					  nStartRecord:=0, nEndRecord:=.NumRec - 1, afValues:=afIndicator, _
					  lLineColor:=manLineColor(0), nLineStyle:=Me.LineStyle(0), nLineWidth:=Me.LineWidth(0), _
					  afScaleMinValue:=afIndicator, afScaleMaxValue:=afIndicator)
					' bDefaultLabels False makes the scale use the sNote text at the afNoteValues
					' positions. The indicator array is still passed as both the minimum and
					' maximum scale values.
					oPlot.PlotFullScaleCustom(nNumTicks:=ELEMENTS, afValues:=afNoteValues, _
					  asText:=sNote, afMinScaleValue:=afIndicator, afMaxScaleValue:=afIndicator, bDefaultLabels:=False, _
					  lColor:=oPlot.Palette(EldeLin.enuPCDPalette.enuPalScale))
				End If
			End With
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			' After logging, Plot returns normally, so a caught failure does not reach the caller.
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Sub
	Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Const sFUNCTION_NAME As String = "ValidParameters"
		Dim sNativeStack As String = String.Empty

		Try
			' Exit Function leaves the return value at its default False with the message set;
			' only values of 2 or more reach the True assignment.
			If Me.mafParamValue(0) < 2 Then
				sErrorDescription = "Periods cannot be less than two (2)."
				Exit Function
			End If
			ValidParameters = True
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	Public Overrides Function GetEntryFilterData( _
	  ByVal oDP As EldeLin.CNSDPBase, _
	  ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, _
	  ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Const sFUNCTION_NAME As String = "GetEntryFilterData"
		Dim sNativeStack As String = String.Empty

		Try
			With oDP
				' A Periods of zero or less skips the library call. The function then returns
				' False and leaves both arrays and bSeperateArrays as the caller passed them.
				If Me.mafParamValue(0) > 0 Then
					GetEntryFilterData = oIndicators.indCCI(0, .NumRec, afHigh:=.ArrHigh, afLow:=.ArrLow, afClose:=.ArrClose, lPeriods:=CInt(Me.mafParamValue(0)), afCCI:=afLongIndicator)
					If GetEntryFilterData Then
						' Assigns the same array reference, so the long and short sides share one
						' CCI series.
						afShortIndicator = afLongIndicator
					End If
					bSeperateArrays = False
				End If
			End With
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function

End Class
End Namespace
