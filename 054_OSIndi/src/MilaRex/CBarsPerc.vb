Imports OSIndi
Imports EldeLin

Namespace Global.MilaRex
Public Class CBarsPerc
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
		Call InitializeDescription("Bars Percentage", "BARSPERC", "Percentage of bars without movement over the periods")
		Call InitializeDisplaySettings(1, New String() {"BarsPerc"}, New Color() {Color.Blue})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
		Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
		Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
	End Sub


	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, oSignals As CVoteLineBase)
		Dim sErrorDescription As String = ""
		Dim afPercLine() As Single
		Try
			If Me.GetEntryFilterData(oDP, oIndicators, afPercLine, afPercLine, Nothing) Then
				'Plot the indicator
				oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afPercLine, manLineColor(0), manLineStyle(0), manLineWidth(0), afPercLine, afPercLine)
				oPlot.PlotFullScaleAuto(afPercLine, afPercLine)
			End If
		Catch ex As Exception When EldeLin.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription) = True
			EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
		End Try
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim sErrorDescription As String = ""

		Dim nPeriods As Integer, dtCurrentDate As Date, dtStartDate As Date
		Dim nStartRec As Integer
		Dim afOpens() As Single, afHighs() As Single, afLows() As Single, afCloses() As Single
		Dim aDates() As Date	'by using OTDP we don't need to convert to GMT time.
		Dim nPercentage As Single = 0
		Dim nBarsWithNoMove As Integer = 0
		Try
			nPeriods = CInt(Me.mafParamValue(0))

			'Get the trade period's current date.  Round it to the appropriate spot depending on the periodicity
			With DirectCast(oDP, EldeLin.COTDPBase)
				' A market date in year 1900 or earlier counts as unset, and the current time is
				' used instead.
				dtCurrentDate = .TradePeriodPC.MakeTradeDate(If(oDP.MarketDate.Year > 1900, oDP.MarketDate, Now))
				'Go back the appropriate time frame to get the periodicity
				dtStartDate = .TradePeriodPC.DateBarsAfter(dtCurrentDate, -1 * nPeriods + 1)

				With oDP
					Dim nCountBarsTraded As Integer = (oDP.NumRec)
					If nCountBarsTraded = 0 Then
						' ReDim to -1 yields an empty array, so callers get a zero-length result
						' rather than Nothing.
						ReDim afLongIndicator(nCountBarsTraded - 1)
						afShortIndicator = afLongIndicator
						Return False
					Else
						aDates = oDP.ArrDate()
						nStartRec = Array.BinarySearch(Of Date)(aDates, 0, nCountBarsTraded, dtStartDate)
						' A negative result means no bar falls exactly on dtStartDate. Not r
						' equals -r - 1, the insertion point, so r = -4 gives 3.
						If nStartRec < 0 Then nStartRec = Not nStartRec

						ReDim afLongIndicator(nCountBarsTraded - 1)
						If nStartRec > 0 Then
							afOpens = oDP.ArrOpen()
							afHighs = oDP.ArrHigh()
							afLows = oDP.ArrLow()
							afCloses = oDP.ArrClose()
							Dim n As Integer
							For n = nStartRec To nCountBarsTraded - 1
								If afOpens(n) = afHighs(n) AndAlso afHighs(n) = afLows(n) AndAlso afLows(n) = afCloses(n) Then
									'When the open, high, low, and close are the same, the bar is a non-move and is not counted.
								Else
									nBarsWithNoMove += 1
								End If
							Next
							' VB / works in Double, so 12 moved bars over 20 periods give 60. Zero
							' periods give Infinity or NaN instead of an exception.
							nPercentage = CSng(nBarsWithNoMove / nPeriods) * 100
						End If
						' Only the last bar carries the percentage, and earlier elements keep the
						' zero from ReDim.
						afLongIndicator(nCountBarsTraded - 1) = nPercentage
						afShortIndicator = afLongIndicator

						'Always returning False as we are not seperating the long and short signals
						bSeperateArrays = False
						Return True
					End If
				End With
			End With
		Catch ex As Exception When EldeLin.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription) = True
			EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
		End Try
	End Function

End Class
End Namespace
