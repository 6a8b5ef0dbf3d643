Option Strict On
Option Explicit On

Imports EldeLin.modOTDate
Imports EldeLin.modOTError
Imports EldeLin.modOTConst
Imports EldeLin.modOTFile
Imports EldeLin.modOTMath
Imports EldeLin.modOTString

'''<summary>Wilder's Volatility</summary>
Public NotInheritable Class CWildersVolatility
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
		Call InitializeDescription("Average True Range", "ATR", "Wilders volatility (average true range)")
		Call InitializeDisplaySettings(1, New String() {"ATR"}, New Color() {Color.Blue})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
		Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
		Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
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
				' The period is at least 2 after validation, and CInt rounding of a value of 2 or
				' more cannot bring it below 2. Nothing is drawn if the library returns False.
				If oIndicators.indWildersVolatility(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, CInt(mafParamValue(0)), fIndicator) Then
                    ' The line is drawn over records 0 to NumRec - 1. The scale is then set from
                    ' the same array.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, fIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), fIndicator, fIndicator)
                    oPlot.PlotFullScaleAuto(fIndicator, fIndicator)

				End If

			End With

		Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			' The When filter reads the native exception pointers before the stack unwinds. Plot
			' draws nothing further after a caught exception.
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
			' Periods below 2 are rejected with the reason in sErrorDescription, and the function
			' keeps its default False.
			If mafParamValue(0) < 2 Then
				sErrorDescription = "Periods cannot be less than two (2)."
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
                ' The output arrays are paired and GetEntryFilterData becomes True only when the
                ' library succeeds. Otherwise the result stays False.
                If oIndicators.indWildersVolatility(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, CInt(mafParamValue(0)), afLongIndicator) Then
                    afShortIndicator = afLongIndicator
                    GetEntryFilterData = True
                End If
			End With

            ' This is set whatever the outcome, because long and short always share one array
            ' here.
            bSeperateArrays = False

		Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
		End Try
	End Function

End Class
