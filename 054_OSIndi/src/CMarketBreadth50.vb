' Ties the breadth base to the above-50-MA breadth series and gives it a fixed percentage chart.
' The base's PlotIndicator calls GetMinMax and then PlotScale: GetMinMax supplies the bounds and
' PlotScale draws ticks at 0, 50 and 100 against them.
Imports EldeLin
Imports EldeLin.modGlobals
Imports EldeLin.CIndicatorLibBase

Public Class CMarketBreadth50
	Inherits CMarketBreadthBase

	Public Sub New()
		' The enum value chooses the series indMarketBreadth returns; the short name becomes the
		' line label.
		MyBase.New(CIndicatorLibBase.enuMarketBreadthIndicator.enuAbove50MA, "Market Breadth Above 50 MA", "MB_50MA")
	End Sub

#Region "Plot"
	Public Overrides Sub PlotScale(ByVal oPlot As CSystemPlotBase, ByVal afMinIndicator() As Single, ByVal afMaxIndicator() As Single)
		Const sPROC As String = "PlotScale"
		Dim sERROR_SOURCE As String = String.Empty

		Try

			'# Added possible plot values: 0, 50, 100.
			oPlot.PlotFullScaleCustom(3, New Single() {0.0F, 50.0F, 100.0F}, New String() {"0", "50", "100"}, afMinIndicator, afMaxIndicator, False, oPlot.Palette(enuPCDPalette.enuPalScale))

		Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
		End Try
	End Sub

	Public Overrides Sub GetMinMax(ByVal afIndicator() As Single, ByRef afMinIndicator() As Single, ByRef afMaxIndicator() As Single)
		Const sPROC As String = "GetMinMax"
		Dim sERROR_SOURCE As String = String.Empty

		Try
			' Both bound arrays match the indicator length; min stays 0 after ReDim and max is set
			' to 100, so 300 bars give 300 pairs of 0 and 100.
			ReDim afMinIndicator(afIndicator.Length - 1)
			ReDim afMaxIndicator(afIndicator.Length - 1)
			For lBar As Integer = 0 To afMaxIndicator.Length - 1
				afMaxIndicator(lBar) = 100.0F
			Next

		Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
		End Try
	End Sub
#End Region

End Class
