' Ties the breadth base to the ARMS index series. It keeps the base GetMinMax, so the bounds
' handed to PlotScale are the indicator array itself and the chart range follows the data rather
' than a fixed band; PlotScale only adds a labelled level at 1. It also overrides the three
' capability properties with False.
Imports EldeLin
Imports EldeLin.modGlobals
Imports EldeLin.CIndicatorLibBase

Public Class CMarketBreadthARMS
	Inherits CMarketBreadthBase

	Public Sub New()
		' The enum selects the TRIN series from indMarketBreadth; the exchange and period
		' parameters come from the base constructor.
		MyBase.New(CIndicatorLibBase.enuMarketBreadthIndicator.enuTRIN, "Market Breadth ARMS Index", "MB_TRIN")
	End Sub

#Region "Plot"
	''' <summary>
	''' Unlike the 0 to 100 indicators, this passes True as the sixth argument and draws a single
	''' tick at 1 within bounds taken from the data.
	''' </summary>
	Public Overrides Sub PlotScale(ByVal oPlot As CSystemPlotBase, ByVal afMinIndicator() As Single, ByVal afMaxIndicator() As Single)
		Const sPROC As String = "PlotScale"
		Dim sERROR_SOURCE As String = String.Empty

		Try

			'# Added possible plot value: 1.
			oPlot.PlotFullScaleCustom(1, New Single() {1.0F}, New String() {"1"}, afMinIndicator, afMaxIndicator, True, oPlot.Palette(enuPCDPalette.enuPalScale))

		Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
		End Try
	End Sub
#End Region

#Region "Properties"

	''' <summary>
	''' These three properties return the same False as CMarketBreadthBase, so changing the base
	''' values alone would not alter this indicator.
	''' </summary>
	Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
		Get
			Const sPROC As String = "SupportsTimeframe:Get"
			Dim sERROR_SOURCE As String = String.Empty

			Try
				Return False

			Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
				LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
		Get
			Const sPROC As String = "SupportsMarketVision:Get"
			Dim sERROR_SOURCE As String = String.Empty

			Try
				Return False

			Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
				LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
		Get
			Const sPROC As String = "SupportsHeatmap:Get"
			Dim sERROR_SOURCE As String = String.Empty

			Try
				Return False

			Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
				LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
			End Try
		End Get
	End Property

#End Region
End Class
