' Computes a market facilitation index from each bar's high, low and volume through
' indMarketFacilitationIndex and draws it with an automatic scale. The indicator has no
' parameters, so ValidParameters has nothing to check. Plot and GetEntryFilterData both go through
' the private PlotIndicator, the first drawing and the second only computing, and the entry filter
' gives the long and short sides the same array.
Imports System
Imports System.Diagnostics
Imports System.Windows.Forms
Imports EldeLin
Imports EldeLin.modConst
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.CSeriesLibBase
Imports EldeLin.modGlobals

Public NotInheritable Class CMarketFacilitationIndex
	Inherits CIndicatorBase

	Public Sub New()
		MyBase.New()
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
		Call InitializeDescription("Market Facilitation Index", "MAFI", "Range per unit of volume")
		Call InitializeDisplaySettings(1, New String() {"MAFI"}, New Color() {Color.Blue})
		' Zero parameters with empty arrays, so there is no slot for validation or plotting to
		' read.
		Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
	End Sub

#Region "Options"
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Const sPROC As String = "ValidParameters"
		Dim sERROR_SOURCE As String = String.Empty
		Try

			'# No validation required
			Return True

		Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
		End Try
	End Function
#End Region

#Region "Plot"
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Const sPROC As String = "Plot"
		Dim sERROR_SOURCE As String = String.Empty

		Try

			Dim afIndicator() As Single
			PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)

		Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
		End Try
	End Sub
#End Region

#Region "EntryExit"
	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Const sPROC As String = "GetEntryFilterData"
		Dim sERROR_SOURCE As String = String.Empty

		Try

			bSeperateArrays = False
			' PlotIndicator is given Nothing for the plot object, which it accepts because drawing
			' is off.
			If PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) = False Then Return False
			afShortIndicator = afLongIndicator

			Return True

		Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
		End Try
	End Function
#End Region

#Region "PlotIndicator"
	''' <summary>
	''' Calculates over every bar from index 0, returning False before any library call when NumRec
	''' is zero or negative; oPlot is used only when the calculation succeeded and bShouldPlot is
	''' True.
	''' </summary>
	Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
		If oDP.NumRec <= 0 Then Return False

		Dim bSuccess As Boolean
		bSuccess = oIndicators.indMarketFacilitationIndex(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrVolume, afIndicator)
		If bSuccess = True And bShouldPlot = True Then
			' The array itself serves as both min and max bounds, and the line spans bars 0 to
			' NumRec - 1, e.g. 250 records draw bars 0 to 249.
			oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
			oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
		End If

		Return bSuccess
	End Function
#End Region

End Class
