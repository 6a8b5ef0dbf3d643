' Computes the Chande momentum oscillator of closing prices with indChandeMomentumOscillator. It
' then either plots the result from record Periods onward on an automatic scale or returns
' independent copies for entry filtering. One integer parameter, Periods (default 14), must be at
' least 2. Plot and GetEntryFilterData build the same local arrays and make the same library call,
' and only the close array is passed to it.
Imports OSIndi
Namespace Global.MilaRex
Public Class CChandeMomentum
	Inherits EldeLin.CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
		Call InitializeDescription("Chande Momentum Oscillator", "CMO", "Chande momentum oscillator of closing prices")
		Call InitializeDisplaySettings(1, New String() {"CMO"}, New Color() {Color.Blue})
		Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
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
			' Validation sees the value before the CInt rounding that Plot and GetEntryFilterData
			' apply.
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
			Dim nPeriod As Integer = CInt(Me.ParameterValue(0))
			Dim afHigh() As Single = oDP.ArrHigh
			Dim afLow() As Single = oDP.ArrLow
			Dim afClose() As Single = oDP.ArrClose
			Dim afOpen() As Single = oDP.ArrOpen
			Dim afIndicator() As Single

			With oDP
				' Plot and GetEntryFilterData pass the same record-count argument here, so the
				' drawn series and the filter data come from identical calls.
				If oIndicators.indChandeMomentumOscillator(0, .NumRec - 1, nPeriod, afClose:=afClose, afChandeMomentumOscillator:=afIndicator) Then
					' Drawing starts at record nPeriod. With the default 14, records 0 to 13 are
					' left off and 14 through NumRec - 1 are drawn.
					oPlot.PlotFullIndicator(nStartRecord:=nPeriod, nEndRecord:=.NumRec - 1, _
					  afValues:=afIndicator, lLineColor:=manLineColor(0), nLineStyle:=Me.LineStyle(0), nLineWidth:=Me.LineWidth(0), afScaleMinValue:=afIndicator, afScaleMaxValue:=afIndicator)
					oPlot.PlotFullScaleAuto(afMinScaleValue:=afIndicator, afMaxScaleValue:=afIndicator)
				End If
			End With
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Const sFUNCTION_NAME As String = "GetEntryFilterData"
		Dim sNativeStack As String = String.Empty

		Dim afIndicator() As Single
		Try
			With oDP
				Dim nPeriod As Integer = CInt(Me.ParameterValue(0))
				Dim afHigh() As Single = oDP.ArrHigh
				Dim afLow() As Single = oDP.ArrLow
				Dim afClose() As Single = oDP.ArrClose
				Dim afOpen() As Single = oDP.ArrOpen

				' The success flag is stored before cloning, so it reflects only the library call.
				GetEntryFilterData = oIndicators.indChandeMomentumOscillator(0, .NumRec - 1, nPeriod, afClose:=afClose, afChandeMomentumOscillator:=afIndicator)
				' Clone makes separate long and short copies, so changes to one leave the other
				' intact. Clone's Object result is converted implicitly to a Single array.
				afLongIndicator = afIndicator.Clone
				afShortIndicator = afIndicator.Clone
				' Set False because both outputs hold the same values.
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
