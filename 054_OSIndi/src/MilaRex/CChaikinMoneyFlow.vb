' Computes Chaikin Money Flow from high, low, close and volume with indChaikinMoneyFlow, then
' either plots it on an automatic scale or returns it for entry filtering. One integer parameter,
' Periods (default 21), drives both paths, and ValidParameters rejects values below 2. Plot and
' GetEntryFilterData hold the four data arrays in locals and make the same library call. They
' differ in where drawing starts and in GetEntryFilterData handing out cloned arrays.
Imports OSIndi
Namespace Global.MilaRex
Public NotInheritable Class CChaikinMoneyFlow
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
		Call InitializeDescription("Chaikin Money Flow", "CHMF", "Chaikin money flow")
		Call InitializeDisplaySettings(1, New String() {"CHMF"}, New Color() {Color.Blue})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {21})
		Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
		Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
	End Sub
	''' <summary>
	''' The negative of Single.MaxValue, which is the lowest finite Single value.
	''' </summary>
	Public Const FLT_FLOOR As Single = -(3.4028235E+38)

	Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Const sFUNCTION_NAME As String = "ValidParameters"
		Dim sNativeStack As String = String.Empty

		Try
			' Both outcomes are assigned explicitly, so the result does not depend on the
			' function's default return value.
			If Me.ParameterValue(0) < 2 Then
				sErrorDescription = "Periods cannot be less than two."
				ValidParameters = False
			Else
				ValidParameters = True
			End If
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	Public Overloads Overrides Sub Plot( _
	  ByVal oDP As EldeLin.CNSDPBase, _
	  ByVal oIndicators As EldeLin.CIndicatorLibBase, _
	  ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
		Const sFUNCTION_NAME As String = "Plot"
		Dim sNativeStack As String = String.Empty

		Try
			' CInt rounds to the nearest integer, so a stored 2.4 is used as 2.
			Dim nPeriod As Integer = CInt(Me.ParameterValue(0))
			Dim afHigh() As Single = oDP.ArrHigh
			Dim afLow() As Single = oDP.ArrLow
			Dim afClose() As Single = oDP.ArrClose
			Dim afVolume() As Single = oDP.ArrVolume
			Dim afIndicator() As Single

			With oDP
				If oIndicators.indChaikinMoneyFlow(0, .NumRec, nPeriod, afHigh:=afHigh, afLow:=afLow, _
				  afClose:=afClose, afVol:=afVolume, afChaikinMoney:=afIndicator) Then

					' Drawing starts at record nPeriod rather than 0. With the default 21 and 100
					' records, records 21 through 99 are drawn and the first 21 are left off.
					oPlot.PlotFullIndicator(nStartRecord:=nPeriod, nEndRecord:=.NumRec - 1, _
					  afValues:=afIndicator, lLineColor:=manLineColor(0), nLineStyle:=Me.LineStyle(0), nLineWidth:=Me.LineWidth(0), afScaleMinValue:=afIndicator, afScaleMaxValue:=afIndicator)

					' Unlike the fixed-level scale in the CCI indicator, this call takes only the
					' indicator array for its bounds.
					oPlot.PlotFullScaleAuto(afMinScaleValue:=afIndicator, afMaxScaleValue:=afIndicator)
				End If
			End With
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim afIndicator() As Single
		Const sFUNCTION_NAME As String = "GetEntryFilterData"
		Dim sNativeStack As String = String.Empty

		Try
			Dim afHigh() As Single = oDP.ArrHigh
			Dim afLow() As Single = oDP.ArrLow
			Dim afClose() As Single = oDP.ArrClose
			Dim afVolume() As Single = oDP.ArrVolume
			Dim nPeriod As Integer = CInt(Me.ParameterValue(0))
			With oDP
				' The return value comes straight from the library call, before any copying, so it
				' reports whether the calculation succeeded.
				GetEntryFilterData = oIndicators.indChaikinMoneyFlow(0, .NumRec, nPeriod, afHigh:=afHigh, afLow:=afLow, afClose:=afClose, afVol:=afVolume, afChaikinMoney:=afIndicator)
				' Clone gives each side its own array, so a caller changing the long series leaves
				' the short one intact. Clone's Object result is converted implicitly to a Single
				' array.
				afLongIndicator = afIndicator.Clone
				afShortIndicator = afIndicator.Clone
				bSeperateArrays = False
			End With
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			' After logging, the function returns whatever was last assigned to
			' GetEntryFilterData, or False if nothing was.
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function

End Class
End Namespace
