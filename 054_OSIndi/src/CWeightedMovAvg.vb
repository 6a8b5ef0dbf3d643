Option Strict On
Option Explicit On

Imports EldeLin.modOTDate
Imports EldeLin.modOTError
Imports EldeLin.modOTConst
Imports EldeLin.modOTFile
Imports EldeLin.modOTMath
Imports EldeLin.modOTString

'''<summary>Weighted Moving Average</summary>
Public NotInheritable Class CWeightedMovAvg
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
		Call InitializeDescription("Weighted Moving Average", "WMA", "Linearly weighted moving average of closing prices")
		Call InitializeDisplaySettings(1, New String() {"WMA"}, New Color() {Color.Blue})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
		Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
		Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
	End Sub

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

			With oDP
				' CInt rounds to the nearest whole number with ties to even, so 2.5 becomes 2.
				' ValidParameters checks the unrounded value, and any value of 1 or more still
				' rounds to at least 1. Nothing is drawn when the library returns False.
				If oIndicators.indWeightedMovAvg(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), fIndicator) Then
                    oPlot.PlotPriceIndicator(0, .NumRec - 1, fIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
				End If
			End With

		Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			' The When filter reads the native exception details before the stack unwinds. The
			' function result keeps its default.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
		End Try
	End Sub


	'********************************************************************************************
	'Description: See if the given parameters are legeal
	'
	'Parameters: sErrorDescription - will contain the reason why invalid
	'Returns:    True if success
	'********************************************************************************************
	Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim sNative As String = String.Empty

		Try
			' On a period below 1, the reason goes back in sErrorDescription and the function
			' returns its default False.
			If mafParamValue(0) < 1 Then
				sErrorDescription = "Periods cannot be less than one (1)."
				Exit Function
			End If

			ValidParameters = True

		Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
		End Try
	End Function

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
			With oDP
				' The result is the library's success flag. It is also False when an exception is
				' caught, because the assignment never completes.
				GetEntryFilterData = oIndicators.indWeightedMovAvg(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afLongIndicator)

				' Both outputs refer to the same array, and this assignment runs whether or not
				' the library call succeeded.
				afShortIndicator = afLongIndicator
			End With

			bSeperateArrays = False

		Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
		End Try
	End Function

End Class
