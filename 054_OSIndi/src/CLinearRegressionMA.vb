''' <summary>
''' Smooths a linear regression of closing prices with a moving average and draws the result on the
''' price chart, or returns it as entry-filter data. Two integer parameters drive it: regression
''' periods (2 to 200) and moving-average periods (1 to 200). Plot and GetEntryFilterData share the
''' private PlotIndicator, which calls the library with both parameter values and draws only when
''' asked.
''' </summary>
Public NotInheritable Class CLinearRegressionMA
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
		Call InitializeDescription("Linear Regression Moving Average", "LRMA", "Moving average of a linear regression of closing prices")
		Call InitializeDisplaySettings(1, New String() {"LRMA"}, New Color() {Color.Blue})
		Call InitializeParameters(2, New String() {"Linear Regression Periods", "Moving Average Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {14, 5})
		Call InitializeParameterDisplaySettings(New Single() {2, 1}, New Single() {200, 200})
		Call InitializeOptimization(New Single() {2, 1}, New Single() {200, 200}, New Single() {1, 1}, New Boolean() {True, True})
	End Sub
	''' <summary>
	''' These are index constants for the two parameters; the code reads mafParamValue(0) and
	''' mafParamValue(1) directly.
	''' </summary>
	Private Const mnPARAM_LR_PERIODS As Integer = 0
	Private Const mnPARAM_MOVING_AVERAGE_PERIODS As Integer = 1

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim strStackInfo As String = String.Empty
		Try
	        ' The checks run in order, so when both values are invalid only the regression message
	        ' is reported; for example, (1, 0) fails on this first check.
	        If mafParamValue(0) < 2 Then
				sErrorDescription = "Linear Regression Periods must be greater than 1."
				Exit Function
			End If		
			' A moving-average period of 0 fails, and 1 is the smallest accepted value.
			If mafParamValue(1) < 1 Then
				sErrorDescription = "Moving Average Periods must be greater than 0."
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
			PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
	End Sub

	Public Overrides Function GetEntryFilterData(oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim strStackInfo As String = String.Empty
		Try
			bSeperateArrays = False
			' No plot object is passed and drawing is off, so only the array is computed.
			If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then Return False
			' Both outputs refer to the same array, so a change made through one is visible
			' through the other.
			afShortIndicator = afLongIndicator
			Return True
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
    End Function

    ''' <summary>
    ''' No record-count or period check happens here; the library result alone decides success and
    ''' becomes the function's return value.
    ''' </summary>
    Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
      PlotIndicator = oIndicators.indLinearRegressionMovingAverage(0, oDP.NumRec, oDP.ArrClose, mafParamValue(0), mafParamValue(1), afIndicator)
      ' oPlot is used only when drawing is requested, so the entry-filter path may pass Nothing.
      If PlotIndicator And bShouldPlot Then
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1,afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
      End If
    End Function
End Class
