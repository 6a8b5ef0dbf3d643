''' <summary>
''' Computes a linear regression line of closing prices over a Periods window and draws it in its
''' own level-type pane, scaled to the line's own values. Plot goes through the private
''' PlotIndicator, which needs more than two records before it calls the library. No entry-filter
''' data is offered: GetEntryFilterData always returns False, and the timeframe, market-vision and
''' heatmap support properties all report False. ValidParameters requires at least two periods, the
''' same minimum as the display and optimization ranges.
''' </summary>
Public NotInheritable Class CLinearRegressionLine
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
		Call InitializeDescription("Linear Regression Line", "LNREGL", "Linear regression line of closing prices")
		Call InitializeDisplaySettings(1, New String() {"LNREGL"}, New Color() {Color.Blue})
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
				' A value of 1 produces this message and a False result.
				sErrorDescription = "Periods cannot be less than two."
				Return False
			End If
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			' A filtered exception is logged, and the function then ends with its default False.
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
	End Function
	Public Overrides Sub Plot(oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, oPlot As EldeLin.CSystemPlotExBase, oSignals As EldeLin.CVoteLineBase)
		Dim strStackInfo As String = String.Empty
		Try
			Dim afIndicator() As Single = Nothing
			' The computed array and the success flag are not used further; Plot only needs the
			' drawing done inside PlotIndicator.
			PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
	End Sub

	Public Overrides Function GetEntryFilterData(oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim strStackInfo As String = String.Empty
		Try
			' Returning False without touching the output arrays tells the caller that no filter
			' data is available.
			Return False
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
    End Function

    Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
      ' With two or fewer records, the function returns its default False before any calculation;
      ' for example, 3 records pass this check whatever the period is.
      If oDP.NumRec <= 2 Then Exit Function
      Dim nPeriods As Integer = Me.ParameterValue(0)
      ' The period is read as an Integer and passed with the full record count and the close
      ' series.
      PlotIndicator = oIndicators.indLinearRegressionLine(0, oDP.NumRec, oDP.ArrClose, nPeriods, afIndicator)
      If PlotIndicator And bShouldPlot Then
        ' The line itself is given as both the minimum and the maximum array, so its own range
        ' defines the pane's scale.
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
        ' Auto-scaling uses the same single array, which keeps the axis fitted to the regression
        ' line.
        oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
      End If
    End Function

	''' <summary>
	''' Fixed at False, because the Try block can only return that value.
	''' </summary>
	Public Overrides ReadOnly Property SupportsTimeframe As Boolean
		Get
			Dim strStackInfo As String = String.Empty
			Try
				Return False
			Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
				EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Fixed at False, like SupportsTimeframe.
	''' </summary>
	Public Overrides ReadOnly Property SupportsMarketVision As Boolean
		Get
			Dim strStackInfo As String = String.Empty
			Try
				Return False
			Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
				EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
			End Try
		End Get
	End Property
		
	''' <summary>
	''' Fixed at False, like the other two support properties above.
	''' </summary>
	Public Overrides ReadOnly Property SupportsHeatmap As Boolean
		Get
			Dim strStackInfo As String = String.Empty
			Try
				Return False
			Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
				EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
			End Try
		End Get
	End Property
End Class
