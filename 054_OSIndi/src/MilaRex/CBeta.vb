Imports OSIndi
Imports EldeLin

Namespace Global.MilaRex
Public NotInheritable Class CBeta
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
		Call InitializeDescription("Beta", "BETA", "Beta of the closes against a reference symbol")
		Call InitializeDisplaySettings(1, New String() {"Beta"}, New Color() {Color.Blue})
		Call InitializeParameters(2, New String() {"Periods", "Reference Symbol"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeString}, New Single() {20, 0})
		Call InitializeParametersString(1, New Integer() {1}, New String() {"SPY"})
		Call InitializeParameterDisplaySettings(New Single() {3, 0}, New Single() {99, 0})
		Call InitializeOptimization(New Single() {3, 0}, New Single() {99, 0}, New Single() {1, 0}, New Boolean() {True, False})
	End Sub

	Const FLT_FLOOR As Single = -3.402823466E+38F 'Single.MinValue
	Const mnPARAM_PERIOD As Integer = 0
	Const mnPARAM_SYMBOL As Integer = 1

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim sNativeError As String = ""
		Dim sValPrevClose As String
		Try
			' Only periods from 2 through 100 inclusive pass. Exit Function leaves the result
			' False.
			If ParameterValue(mnPARAM_PERIOD) < 2 Then
				sErrorDescription = "Period must be greater than two (2)."
				Exit Function
			End If

			If ParameterValue(mnPARAM_PERIOD) > 100 Then
				sErrorDescription = "Period must be less than one hundred (100)."
				Exit Function
			End If

			'Does the parameter value and parameter ed data symbol data have a value?
			sValPrevClose = ParameterValueString(mnPARAM_SYMBOL)
			If sValPrevClose = "" Then
				sErrorDescription = "Please enter a valid reference symbol from the focus list to compare."
				Return False
			End If
			Return True
		Catch ex As Exception When EldeLin.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError) = True
			EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try
	End Function

	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, oSignals As CVoteLineBase)
		Dim sErrorDescription As String = ""

		Dim afPrevClose() As Single
		Try
			PlotIndicator(oDP, afPrevClose, oIndicators, oPlot, True)
		Catch ex As Exception When EldeLin.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription) = True
			EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
		End Try
	End Sub


	Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim sErrorDescription As String = ""
		Dim bOK As Boolean
		Try
			' No plot object is passed, so this call only computes values.
			bOK = PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False)
			If bOK Then
				afShortIndicator = afLongIndicator
			End If

			'Always returning False as we are not seperating the long and short signals
			bSeperateArrays = False
			Return bOK
		Catch ex As Exception When EldeLin.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription) = True
			EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
		End Try
	End Function


	Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal bShouldPlot As Boolean) As Boolean
		'** This function calculates the indicator and, when requested, plots it.
		'** The GetEntryFilterData() function should return the data for the AutoTrader Series Filter system for Indicators.

		Const nConFLT_FLOOR As Single = FLT_FLOOR   '-3.402823466E+38F 'Single.MinValue
		Dim nBetaPeriod As Integer
		Dim afReferenceClose() As Single
		Dim oOTDPMarketData As EldeLin.CNSDPBase
		Dim nOffset As Integer, nNumRec As Integer

		'Verify we have a valid data to work with.
		If oDP.NumRec <= 0 Then 'number of points in the data is checked.
			Return False
		End If

		'Store the period to measure daily changes.
		nBetaPeriod = CInt(Me.ParameterValue(0))

		'Will a beta value be calculated?  Verify the user has entered a beta period other than 0.
		If nBetaPeriod <= 0 Then 'not zero.
			Return False
		End If

		'is beta period greater than data count? do not calculate if lookback is longer than data
		If nBetaPeriod >= oDP.NumRec Then 'Retrieve the length of the beta period
			Return False
		End If

		'Find the data to reference for the beta.
		oOTDPMarketData = oDP.GetDPEx(ParameterValueString(1), "US", "", enuSymbolType.enuSymbolTypeNotSet, oDP.Periodicity, oDP.Compression)
		If IsNothing(oOTDPMarketData) OrElse oOTDPMarketData.NumRec <= 0 Then
			Return False
		End If

		''Get the closing data for the data object
		nNumRec = oDP.NumRec
		' nNumRec goes in as the bar count and comes back as the overlap length. When
		' GetCloseArrays fails, the result stays at its default False.
		If GetCloseArrays(oDP, oOTDPMarketData, afReferenceClose, nOffset, nNumRec) = True Then
			PlotIndicator = oIndicators.indBeta(nOffset, nNumRec, nBetaPeriod, oDP.ArrClose, afReferenceClose, afIndicator)

#Region " Pad Beta Values to Right Side Of Chart "

			'Since the reference data may cover a shorter range, the result can be shorter than the data.
			'Therefore it must be padded here.
			If afIndicator.Length < oDP.NumRec Then
				ReDim Preserve afIndicator(oDP.NumRec - 1)
				' Bars after the overlap get FLT_FLOOR, and the last bar then copies its
				' neighbour. With 10 bars and the overlap ending at index 9, bar 9 takes bar 8's
				' beta.
				For nCounter As Integer = (nOffset + nNumRec) To oDP.NumRec - 1
					afIndicator(nCounter) = nConFLT_FLOOR
					If nCounter > 0 AndAlso nCounter + 1 = oDP.NumRec Then
						afIndicator(nCounter) = afIndicator(nCounter - 1)
					End If
				Next
			End If
#End Region

			If PlotIndicator = True And bShouldPlot = True And IsNothing(oPlot) = False Then
				'Plot the Indicator
				oPlot.PlotFullIndicator(nOffset + nBetaPeriod, nOffset + nNumRec - 1, afIndicator, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), afIndicator, afIndicator)
				oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
			End If
		End If
	End Function


	''' <summary>
	''' Both arrays must be non-empty and in ascending date order. The overlap runs from the later
	''' start to the earlier end, and the result is False when the ranges do not meet.
	''' </summary>
	Private Shared Function FindOverlappingDateRange(ByVal arrDates1() As Date, ByVal arrDates2() As Date, ByRef dateMin As Date, ByRef dateMax As Date) As Boolean
		Dim dateMin1 As Date = arrDates1(0)
		Dim dateMax1 As Date = arrDates1(arrDates1.Length - 1)
		Dim dateMin2 As Date = arrDates2(0)
		Dim dateMax2 As Date = arrDates2(arrDates2.Length - 1)

		If dateMin2 < dateMin1 Then
			dateMin = dateMin1
		Else
			dateMin = dateMin2
		End If

		If dateMax2 > dateMax1 Then
			dateMax = dateMax1
		Else
			dateMax = dateMax2
		End If

		If dateMax < dateMin Then
			Return False
		Else
			Return True
		End If
	End Function


	Private Shared Function GetCloseArrays(ByVal oDP As EldeLin.COTDPBase, ByVal oReferenceSymbol As EldeLin.COTDPBase, ByRef afReferenceClose() As Single, ByRef nOffset As Integer, ByRef nNumRec As Integer) As Boolean
		Dim dtMin As Date, dtMax As Date
		Dim nCounter As Integer

		ReDim afReferenceClose(oDP.NumRec - 1)
		'Get the closing data for the data object
		If FindOverlappingDateRange(oDP.ArrDate, oReferenceSymbol.ArrDate, dtMin, dtMax) = False Then Return False

		nOffset = oDP.FindRecordByDate(dtMin)
		For nCounter = 0 To nNumRec - 1
			If oDP.Date(nCounter) >= dtMin And oDP.Date(nCounter) <= dtMax Then
				Dim nReferenceSymbolRec As Integer = oReferenceSymbol.FindRecordByDate(oDP.Date(nCounter))
				' A date inside the range that the reference lacks keeps the zero from ReDim.
				If nReferenceSymbolRec >= 0 Then afReferenceClose(nCounter) = oReferenceSymbol.Close(nReferenceSymbolRec)
			Else
				'Value not asked for, so set to FLT_FLOOR.
				afReferenceClose(nCounter) = FLT_FLOOR
				If oDP.Date(nCounter) > dtMax Then
					' nNumRec becomes the overlap length counted from nOffset. An nOffset of 3
					' with the first bar past dtMax at index 10 gives 7.
					nNumRec = nCounter - nOffset
					Return True
				End If
			End If
		Next
		nNumRec = nCounter - nOffset
		Return True
	End Function

End Class
End Namespace
