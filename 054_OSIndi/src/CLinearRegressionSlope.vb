''' <summary>
''' Computes the slope of a rolling linear regression of closing prices and shows it in a zero-based
''' pane, or returns it as entry-filter data. The library call fills two arrays, but only the first
''' is drawn or returned and the second is discarded. The single Periods parameter runs from 2 to
''' 200, and ValidParameters enforces the lower bound.
''' </summary>
Public Class CLinearRegressionSlope
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
		Call InitializeDescription("Linear Regression Slope", "LNREGS", "Slope of the linear regression of closing prices")
		Call InitializeDisplaySettings(1, New String() {"Slope"}, New Color() {Color.Blue})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
		Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
		Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
	End Sub
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim strStackInfo As String = String.Empty
		Try
			If Me.ParameterValue(0) >= 2 Then
				Return True
			Else
				' A period of 1 yields this message and False.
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
			Dim nPeriod As Integer = Me.ParameterValue(0)
			With oDP
				Dim afo() As Single = Nothing, afsig() As Single = Nothing, afc() As Single = .ArrClose
				' In this library call the period comes before the close series; a failed
				' calculation exits without drawing.
				If Not oIndicators.indLinearRegressionSlope(0, .NumRec, nPeriod, afc, afo, afsig) Then Exit Sub
				' The slope array serves as its own minimum and maximum, so the pane scales to the
				' slope's range.
				oPlot.PlotFullIndicator(0, .NumRec - 1, afo, Me.manLineColor(0), Me.LineStyle(0), Me.LineWidth(0), afo, afo)
				oPlot.PlotFullScaleAuto(afo, afo)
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
				Dim afc() As Single = .ArrClose, afo() As Single = Nothing, afsig() As Single = Nothing
				' The success flag is kept and returned after the outputs are assigned.
				bWasCalculated = oIndicators.indLinearRegressionSlope(0, .NumRec, nPeriod, afc, afo, afsig)
				' Long and short each get a separate copy of the slope, and bSeperateArrays False
				' tells the caller they carry the same values.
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
