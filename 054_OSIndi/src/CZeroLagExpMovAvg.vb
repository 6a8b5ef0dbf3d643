Option Strict On
Option Explicit On

Imports EldeLin.modOTDate
Imports EldeLin.modOTError
Imports EldeLin.modOTConst
Imports EldeLin.modOTFile
Imports EldeLin.modOTMath
Imports EldeLin.modOTString

'''<summary>Zero Lag Exponential Moving Average</summary>
Public NotInheritable Class CZeroLagExpMovAvg
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
		Call InitializeDescription("Zero Lag Exponential Moving Average", "ZMA", "Zero lag exponential moving average of closing prices")
		Call InitializeDisplaySettings(1, New String() {"ZMA"}, New Color() {Color.Blue})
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
                ' CInt rounds half to even, so 1.5 gives 2 and 2.5 gives 2. Validation on the raw
                ' value keeps the period at 1 or more. The line is drawn over records 0 to NumRec
                ' - 1 only when the library returns True.
                If oIndicators.indZeroLagExponentialMovingAverage(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), fIndicator) Then
                    oPlot.PlotPriceIndicator(0, .NumRec - 1, fIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
                End If
            End With

        Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            ' The When filter runs before unwinding, so the native exception pointers it reads are
            ' still valid. Afterwards the error is logged and not rethrown.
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
			' A period below 1 is rejected with the reason in sErrorDescription. The function then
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
                ' Outputs are set and True is returned only when the library succeeds. A failed
                ' call or a caught exception leaves the result False.
                If oIndicators.indZeroLagExponentialMovingAverage(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afLongIndicator) Then
                    afShortIndicator = afLongIndicator
                    GetEntryFilterData = True
                End If
            End With
            ' This is set regardless of the outcome, because the long and short data are always
            ' one shared array.
            bSeperateArrays = False
        Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Function


End Class
