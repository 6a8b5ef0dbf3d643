'****************************************************************************************
'CStops_ReversingSignals:  Reversing Signals
'****************************************************************************************
Public Class CStops_ReversingSignals
	Inherits EldeLin.CStopBase

    ''' <summary>
    ''' No parameters and no display lines are set up, so this stop has nothing to configure or
    ''' draw.
    ''' </summary>
    Public Sub New()
        MyBase.InitializeStop(False, False, enuPriceUnit.enuPriceUnitNone, False, False, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Reversing Signals Exit", "RS", "Exits when the system gives a signal the other way.")
        MyBase.InitializeDisplaySettings(0)
        MyBase.InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

	''' <summary>
	''' Always returns the same fixed text, since there are no parameters to describe.
	''' </summary>
	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim sNativeErrorInfo As String = String.Empty
			Try
				Dim sSummary As String
				sSummary = "Reversing Signals Exit."

				Summary = sSummary
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
				Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' tExitInfo is left as the caller passed it. bActive is not set, and nExitBar and nSigExit
	''' keep their incoming values, so this stop never moves an exit by itself.
	''' </summary>
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
		Dim sNativeErrorInfo As String = String.Empty

		'This has been superceded by the bEnableReversingSignalsExit option.
	End Sub

	''' <summary>
	''' Nothing is added to oPlot, so the stop shows no lines on the chart.
	''' </summary>
	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
		Dim sNativeErrorInfo As String = String.Empty

		'This has been superceded by the bEnableReversingSignalsExit option.
	End Sub

End Class
