''' <summary>
''' Fits a linear regression over a rolling window of closing prices and draws the resulting curve
''' on the price chart, or returns it as entry-filter data. Plot and GetEntryFilterData both go
''' through the private PlotIndicator, which checks the inputs, calls the library and draws only
''' when asked. The entry-filter path passes no plot object and turns drawing off. The single
''' Periods parameter ranges from 2 to 200.
''' </summary>
Public NotInheritable Class CLinearRegressionCurve
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
		Call InitializeDescription("Linear Regression Curve", "LNREG", "Linear regression curve of closing prices")
		Call InitializeDisplaySettings(1, New String() {"LNREG"}, New Color() {Color.Blue})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
		Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
		Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
	End Sub
	''' <summary>
	''' Names index 0 of the parameter array for the Periods value; the methods below index
	''' mafParamValue(0) directly.
	''' </summary>
	Private Const mnPARAM_PERIODS As Integer = 0

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim strStackInfo As String = String.Empty
		Try
	        ' A period of 1 fails here, and the function returns its default False with the
	        ' message set.
	        If mafParamValue(0) < 2 Then
				sErrorDescription = "Periods must be greater than 1."
				Exit Function
			End If		
			ValidParameters = True
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
		Dim strStackInfo As String = String.Empty
		Try
			Dim afIndicator() As Single = Nothing
			' The result is discarded, so a failed calculation simply leaves the chart without
			' this line.
			PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
	End Sub

	Public Overrides Function GetEntryFilterData(oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim strStackInfo As String = String.Empty
		Try
			bSeperateArrays = False
			' Drawing is off and no plot object is passed, so PlotIndicator only computes the
			' array into afLongIndicator.
			If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then Return False
			' The short array is a separate copy of the same values, which matches bSeperateArrays
			' False.
			afShortIndicator = afLongIndicator.Clone
			Return True
	  Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
    End Function

    ''' <summary>
    ''' Returns True only when the library computed the curve; the check below makes it return the
    ''' default False early.
    ''' </summary>
    Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
      With oDP
        ' Skips empty data, data shorter than one window and periods under 2; for example, 15
        ' records with Periods 20 return False without calling the library. Or evaluates every
        ' condition, which is harmless because none has side effects.
        If .NumRec <= 0 Or .NumRec < mafParamValue(0) Or mafParamValue(0) < 2 Then Exit Function
        PlotIndicator = oIndicators.indLinearRegressionCurve(0, .NumRec, .ArrClose, mafParamValue(0), afIndicator)
		' oPlot is used only when bShouldPlot is True, which is why the entry-filter path can pass
		' Nothing.
		If PlotIndicator And bShouldPlot Then
		  oPlot.PlotPriceIndicator(0, .NumRec - 1,afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
        End If
      End With
    End Function
End Class
