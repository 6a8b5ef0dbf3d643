' Holds the logic shared by the breadth indicators: a subclass passes an enum naming a breadth
' series, and this base registers exchange and period parameters, validates them, computes the
' series and optionally draws it. PlotIndicator is the single computation path; Plot calls it with
' drawing on and GetEntryFilterData with drawing off. Inside it the raw series comes from
' indMarketBreadth, is optionally smoothed, and, when drawing, the overridable GetMinMax and then
' PlotScale supply bounds and scale. The two flags decide which parameter slot holds the period.
Imports EldeLin
Imports EldeLin.modGlobals
Imports EldeLin.CIndicatorLibBase

Public MustInherit Class CMarketBreadthBase
	Inherits CIndicatorBase

#Region "ProtectedDataMembers"
	''' <summary>
	''' Chooses which series indMarketBreadth returns; set from the subclass constructor.
	''' </summary>
	Protected mnMarketBreadthIndicator As CIndicatorLibBase.enuMarketBreadthIndicator
	''' <summary>
	''' True: slot 0 is the exchange and slot 1 the period. False: the exchange is forced to Global
	''' and the period moves to slot 0.
	''' </summary>
	Protected mbAllExchanges As Boolean
	''' <summary>
	''' True: the raw series is averaged over the period, which must be at least 1. False: the raw
	''' series is used and the period is neither checked nor read.
	''' </summary>
	Protected mbSmoothIt As Boolean

#End Region

	''' <summary>
	''' Every breadth indicator takes the exchange (slot 0) and the smoothing periods (slot 1).
	''' </summary>
	Protected Sub New(ByVal nIndicator As CIndicatorLibBase.enuMarketBreadthIndicator, ByVal sName As String, ByVal sShortName As String)
		MyBase.New()
		mnMarketBreadthIndicator = nIndicator
		mbAllExchanges = True
		mbSmoothIt = True
		Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
		Call InitializeDescription(sName, sShortName, sName)
		Call InitializeDisplaySettings(1, New String() {sShortName}, New Color() {Color.Blue})
		' Defaults are exchange 0 and period 1, the smallest period ValidParameters accepts.
		Call InitializeParameters(2, New String() {"Exchange", "Periods"}, New enuParamType() {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger}, New Single() {0, 1})
		' Exchange ranges 0 to 3, listed as Global, NYSE, NASDAQ and AMEX; period ranges 1 to 200
		' with no list.
		Call InitializeParameterDisplaySettings(New Single() {0, 1}, New Single() {3, 200}, Nothing, New Integer() {4, 0}, New Integer()() {New Integer() {0, 1, 2, 3}, Nothing}, New String()() {New String() {"Global", "NYSE", "NASDAQ", "AMEX"}, Nothing})
		' Optimization uses the same ranges with step 1, flagged False for the exchange and True
		' for the period.
		Call InitializeOptimization(New Single() {0, 1}, New Single() {3, 200}, New Single() {1, 1}, New Boolean() {False, True})
	End Sub

#Region "Options"
	''' <summary>
	''' Finds the period slot with the same flag logic as PlotIndicator, so the two must change
	''' together. If an exception is logged, the function ends without a Return and so yields False.
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Const sPROC As String = "ValidParameters"
		Dim sERROR_SOURCE As String = String.Empty

		Try

			If mbSmoothIt = True Then
				Dim nPeriods As Single
				If mbAllExchanges = True Then
					nPeriods = mafParamValue(1)
				Else
					nPeriods = mafParamValue(0)
				End If
				' The check runs on the Single value; PlotIndicator later converts it to Integer
				' rounding half to even, so 2.5 passes here and becomes 2.
				If nPeriods < 1 Then
					sErrorDescription = "Periods need to be a positive number!"
					Return False
				End If
			End If

			Return True

		Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
		End Try
	End Function
#End Region

#Region "EntryExit"
	''' <summary>
	''' Computes with no plot object and drawing off, then gives the short side the same array
	''' reference as the long side, matching bSeperateArrays = False.
	''' </summary>
	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Const sPROC As String = "GetEntryFilterData"
		Dim sERROR_SOURCE As String = String.Empty

		Try

			bSeperateArrays = False
			If PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) = False Then Return False
			afShortIndicator = afLongIndicator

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

	''' <summary>
	''' Returns False before computing when there are no records, or when smoothing is on and the
	''' period is below 1. Smoothing and drawing both use the first index and count the library
	''' reports, e.g. first index 10 and count 240 draw bars 10 to 249. oPlot is touched only when
	''' bPlot is True and the computation succeeded.
	''' </summary>
	Protected Overridable Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean) As Boolean
		If oDP.NumRec <= 0 Then Return False
		Dim afDiffusionIndex() As Single
		Dim nFirstIndex As Integer
		Dim nNumRecsCalculated As Integer

		Dim enuExchange As enuMarketBreadthExchange
		Dim nPeriods As Integer
		If mbAllExchanges = True Then
			enuExchange = mafParamValue(0)
			If mbSmoothIt = True Then nPeriods = mafParamValue(1)
		Else
			enuExchange = enuMarketBreadthExchange.enuGlobal
			If mbSmoothIt = True Then nPeriods = mafParamValue(0)
		End If

		If mbSmoothIt = True AndAlso nPeriods < 1 Then Return False

		Dim bSuccess As Boolean = oIndicators.indMarketBreadth(mnMarketBreadthIndicator, enuExchange, oDP, afDiffusionIndex, nFirstIndex, nNumRecsCalculated)
		' With smoothing, bSuccess becomes the moving average's result; without it, afIndicator is
		' the very array the library filled.
		If mbSmoothIt = True Then
			bSuccess = oIndicators.indSimpleMovAvg(nFirstIndex, nNumRecsCalculated, afDiffusionIndex, nPeriods, afIndicator)
		Else
			afIndicator = afDiffusionIndex
		End If
		If bSuccess And bPlot Then
			Dim aflMinIndicator() As Single
			Dim aflMaxIndicator() As Single
			' The 0 to 100 subclasses return fixed bounds here, while ARMS and the default return
			' the data array itself.
			GetMinMax(afIndicator, aflMinIndicator, aflMaxIndicator)
			oPlot.PlotFullIndicator(nFirstIndex, nFirstIndex + nNumRecsCalculated - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), aflMinIndicator, aflMaxIndicator)
			PlotScale(oPlot, aflMinIndicator, aflMaxIndicator)
		End If

		Return bSuccess
	End Function

	Public Overridable Sub PlotScale(ByVal oPlot As CSystemPlotBase, ByVal afMinIndicator() As Single, ByVal afMaxIndicator() As Single)
		Const sPROC As String = "PlotScale"
		Dim sERROR_SOURCE As String = String.Empty

		Try

			oPlot.PlotFullScaleAuto(afMinIndicator, afMaxIndicator)

		Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
		End Try
	End Sub

	Public Overridable Sub GetMinMax(ByVal afIndicator() As Single, ByRef afMinIndicator() As Single, ByRef afMaxIndicator() As Single)
		Const sPROC As String = "GetMinMax"
		Dim sERROR_SOURCE As String = String.Empty

		Try
			' Both bounds reference the indicator array itself, so the automatic scale spans the
			' data's own values.
			afMinIndicator = afIndicator
			afMaxIndicator = afIndicator
		Catch oEx As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sERROR_SOURCE)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERROR_SOURCE, False)
		End Try
	End Sub
#End Region

#Region "Properties"
	''' <summary>
	''' These capability properties default to False for every breadth subclass that does not
	''' override them.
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
