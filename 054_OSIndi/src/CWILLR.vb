' Wires a Williams %R oscillator into the indicator framework, with one integer "Periods"
' parameter and one plotted line. Plot and GetEntryFilterData both compute through indWillR on the
' data pack's high, low and close arrays, using mafParamValue(0) as the period. Plot draws the
' line with reference levels at -20 and -80. GetEntryFilterData returns that one array as both the
' long and the short filter. ValidParameters rejects periods below two, and every method logs
' filtered exceptions instead of rethrowing, so functions fall back to False.
Option Strict On
Option Explicit On

Imports EldeLin.modOTDate
Imports EldeLin.modOTError
Imports EldeLin.modOTConst
Imports EldeLin.modOTFile
Imports EldeLin.modOTMath
Imports EldeLin.modOTString

'''<summary>Williams Percent Range</summary>
Public NotInheritable Class CWILLR
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
		Call InitializeDescription("Williams %R", "WILR", "Williams percent R")
		Call InitializeDisplaySettings(1, New String() {"%R"}, New Color() {Color.Blue})
		' One parameter, defaulting to 14 periods, which becomes mafParamValue(0).
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
		' The display range starts at 2, matching the lower bound enforced in ValidParameters.
		Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
		' Optimization sweeps the period from 2 to 200 in steps of 1.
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
			' Index 0 and index 1 each hold one horizontal scale line.
			Dim afScaleValues(1) As Single, asScaleTitles(1) As String

			With oDP
                ' CInt rounds the Single period to even on halves, so 14.5 becomes 14. The line
                ' and scale are drawn only when indWillR reports success.
                If oIndicators.indWillR(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, CInt(mafParamValue(0)), fIndicator) Then
                    oPlot.PlotFullIndicator(0, .NumRec - 1, fIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), fIndicator, fIndicator)

                    ' -80 and -20 are the two reference levels drawn across the oscillator pane.
                    afScaleValues(1) = -80
                    afScaleValues(0) = -20
                    asScaleTitles(1) = "-80"
                    asScaleTitles(0) = "-20"

                    ' The count of 2 must match the length of both scale arrays.
                    oPlot.PlotFullScaleCustom(CShort(2), afScaleValues, asScaleTitles, fIndicator, fIndicator, False, oPlot.Palette(EldeLin.enuPCDPalette.enuPalSysplot2))
                End If
			End With

		Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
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
			' A period of 1, or any fraction below 2, fails here.
			If mafParamValue(0) < 2 Then
				sErrorDescription = "Periods cannot be less than two (2)."
				' Leaving here keeps the function result at its default of False.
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
                If oIndicators.indWillR(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, CInt(mafParamValue(0)), afLongIndicator) Then
                    ' Arrays are reference types, so both outputs point to the same array, and
                    ' writing into one changes the other.
                    afShortIndicator = afLongIndicator
                    GetEntryFilterData = True
                End If
            End With
            ' Set even when the calculation fails, telling the caller that one array serves both
            ' long and short sides.
            bSeperateArrays = False

        Catch ex As System.Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Function

End Class
