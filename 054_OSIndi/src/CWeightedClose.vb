Option Strict On
Option Explicit On

Imports EldeLin.modOTDate
Imports EldeLin.modOTError
Imports EldeLin.modOTConst
Imports EldeLin.modOTFile
Imports EldeLin.modOTMath
Imports EldeLin.modOTString

'''<summary>Weighted Close</summary>
Public NotInheritable Class CWeightedClose
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
		Call InitializeDescription("Weighted Close", "WCLOSE", "Weighted close of high, low and close")
		Call InitializeDisplaySettings(1, New String() {"WClose"}, New Color() {Color.Blue})
		Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
	End Sub

	'********************************************************************************************
	'Description: See if the given parameters are legeal
	'
	'Parameters: sErrorDescription - will contain the reason why invalid
	'Returns:    True if success
	'********************************************************************************************
	Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' FilterNativeException fills sNative inside the Catch filter, before the handler runs, so
		' the handler can log the native details.
		Dim sNative As String = String.Empty

		Try
			' There are no parameters to check. The result is True unless an exception is caught,
			' and then the function returns its default False.
			ValidParameters = True

		Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			' A When filter runs before the stack unwinds, so the exception pointers are still
			' valid when they are read. If the filter returns False, the exception is not caught
			' here.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
		End Try
	End Function

	'********************************************************************************************
	'Description: Plot the indicator
	'
	'Parameters: oDP - value data pack
	'			 oIndicators - the indicator library
	'			 oPlot - canvas to plot it on
	'			 oSignals - not used here
	'Returns:
	'********************************************************************************************
	Overrides Sub Plot(oDP As EldeLin.CNSDPBase, _
						oIndicators As EldeLin.CIndicatorLibBase, _
						oPlot As EldeLin.CSystemPlotExBase, _
						oSignals As EldeLin.CVoteLineBase)
		Dim sNative As String = String.Empty

		Try
			Dim fIndicator() As Single

			PlotIndicator(oDP, fIndicator, oIndicators, oPlot, True)

		Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
		End Try
	End Sub
	'********************************************************************************************
	'Description: Plot the indicator values
	'Parameters: oDP - value data pack
	'returns: false on failure
	'********************************************************************************************
	Overrides Function GetEntryFilterData(oDP As EldeLin.CNSDPBase, _
												oIndicators As EldeLin.CIndicatorLibBase, _
												ByRef afLongIndicator() As Single, _
												ByRef afShortIndicator() As Single, _
												ByRef bSeperateArrays As Boolean) As Boolean
		Dim sNative As String = String.Empty

		Try
			'PURPOSE: This function plots the indicator data
			'PARAMETERS: oDP - DataPack on which to perform the calculations
			'RETURNS: TRUE on success, FALSE on failure
			bSeperateArrays = False

			' Passing Nothing for the plot works only because bShouldPlot is False. On failure the
			' function returns its default False and skips the assignments below.
			If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then Exit Function

			' Arrays are reference types, so both outputs refer to one array. bSeperateArrays =
			' False tells the caller that the same data serves long and short.
			afShortIndicator = afLongIndicator

			GetEntryFilterData = True

		Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
		End Try
	End Function

	'********************************************************************************************
	'Returns: true on success
	'********************************************************************************************
	Private Function PlotIndicator(oDP As EldeLin.CNSDPBase, _
											ByRef afIndicator() As Single, _
											oIndicators As EldeLin.CIndicatorLibBase, _
											oPlot As EldeLin.CSystemPlotBase, _
											ByVal bShouldPlot As Boolean) As Boolean
		'Definition:  Refers to the average of the high, low, close, and
		'             again close divided by four.  Using a blend of the high,
		'             low, and close tends to smooth the data.	Most technical
		'             analysis software only plot closing prices for charts.
		'             The reasons are: Tradition, Closing price is the most
		'             important value in a day (leaving the week-end open),
		'             and Charting weighted close require extra storage.
		'Calculation: Step 1. Give the close twice as much weight as the other prices.
		'             Step 2. Add the prices and divide by four.
		'					Weighted Close = (High + Low + (Close * 2)) / 4
		'Parameters: oDP - DataPak to be used in the construction of the indicator
		'            afIndicator - indicator to be calculated

		If oDP.NumRec < 1 Then Exit Function

		' With fewer than one record, the function returns False before the library is called. The
		' prices go in the order Close, Low, High, unlike the High, Low, Close order the other
		' indicators use. Example: High 12, Low 8, Close 10 gives (12 + 8 + 20) / 4 = 10.
		With oIndicators
			PlotIndicator = .indWeightedClose(0, oDP.NumRec, oDP.ArrClose, oDP.ArrLow, oDP.ArrHigh, afIndicator)
		End With

		If PlotIndicator And bShouldPlot Then
			' The last index drawn is NumRec - 1. oPlot is used only here, so it may be Nothing
			' whenever bShouldPlot is False.
			oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
		End If
	End Function

End Class
