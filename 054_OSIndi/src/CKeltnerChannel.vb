''' <summary>
''' Computes a Keltner channel from the high, low and close series and one period parameter. It then
''' either draws the upper and lower bands on the price chart or hands them out as entry-filter
''' data. The constructor registers the band names, the colours and a period range of 1 to 200, and
''' ValidParameters rejects periods below one. Plot and GetEntryFilterData call the same library
''' routine with the first parameter. Line-setting slot 0 styles the upper band and slot 1 styles
''' the lower band.
''' </summary>
Public NotInheritable Class CKeltnerChannel
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
		Call InitializeDescription("Keltner Channel", "KLT", "Keltner channel upper and lower bands")
		Call InitializeDisplaySettings(2, New String() {"Upper", "Lower"}, New Color() {Color.Red, Color.Green})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
		Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
		Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
	End Sub

	Public Overrides Sub Plot(oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, oPlot As EldeLin.CSystemPlotExBase, oSignals As EldeLin.CVoteLineBase)
		Dim strStackInfo As String = String.Empty
		Try
			With oDP
				Dim afTop() As Single = Nothing
				Dim afBottom() As Single = Nothing
				' Bands are drawn only when the library reports success; on failure nothing is
				' plotted and the method returns quietly.
				If oIndicators.indKeltnerChannel(0, .NumRec, .ArrHigh(), .ArrLow(), .ArrClose(), mafParamValue(0), afTop, afBottom) Then
					' Drawing covers indices 0 through NumRec - 1, the last record, using the
					' Upper band's colour, style and width.
					oPlot.PlotPriceIndicator(0, .NumRec - 1,afTop, manLineColor(0), manLineStyle(0), manLineWidth(0))
					oPlot.PlotPriceIndicator(0, .NumRec - 1,afBottom, manLineColor(1), manLineStyle(1), manLineWidth(1))
				End If
			End With
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim strStackInfo As String = String.Empty
		Try
			If mafParamValue(0) < 1 Then
				sErrorDescription = "Periods cannot be less than one (1)."
				' Leaving here returns the default False with the message set; for example, a
				' period of 0 fails and 1 passes.
				Exit Function
			End If

			ValidParameters=True
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
	End Function

	Public Overrides Function GetEntryFilterData(oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim strStackInfo As String = String.Empty
		Try
			With oDP
				' The upper band goes out as the long indicator and the lower band as the short
				' one.
				GetEntryFilterData = oIndicators.indKeltnerChannel(0, .NumRec, .ArrHigh(), .ArrLow(), .ArrClose(), mafParamValue(0), afLongIndicator, afShortIndicator)
				' True tells the caller the two arrays hold different values and must be read
				' separately.
				bSeperateArrays = True
			End With
		Catch exception As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strStackInfo)
			EldeLin.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strStackInfo, False)
		End Try
	End Function
End Class
