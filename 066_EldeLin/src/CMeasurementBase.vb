' Base class for measurements. Derived classes supply the per-record Transform, the display name,
' indexed parameters and the thresholds, and this class plots the transformed series and maps
' those members onto INSMeasure. Plot calls Transform once for each record in order and draws the
' results on a fixed scale from -1 to 1. The INSMeasure members are private forwarders, so a
' caller holding the interface reaches the same overridden code as a caller holding the class.
Option Compare Text

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices

Public MustInherit Class CMeasurementBase
	Inherits CPlottableBase
	Implements INSMeasure


	Public MustOverride Function Transform(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, nRec As Int32, bCalculateMaxValue As Boolean, dLastTradeDate As Date, ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean
	Public MustOverride Function TransformAll(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afValue As Single()) As Boolean
	Public MustOverride ReadOnly Property DisplayName() As String
	Default Public MustOverride Overloads Property Parameter(nParameter As Int16) As Single
	Public MustOverride ReadOnly Property PositiveThreshold() As Single
	Public MustOverride ReadOnly Property NegativeThreshold() As Single


	Public Overridable Overloads Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase)

		Dim sError As String = String.Empty

		Try
			' Nothing is plotted when there is no data provider or when it has one record or none.
			If oDP Is Nothing OrElse oDP.NumRec() <= 1 Then Return

			Dim afValue(oDP.NumRec() - 1) As Single
			Dim afLowerLimit(oDP.NumRec() - 1) As Single
			Dim afUpperLimit(oDP.NumRec() - 1) As Single
			Dim fValue As Single
			Dim nRec As Int32
			Dim fMaxValue As Single
			For nRec = 0 To oDP.NumRec() - 1
				' Transform is called with max-value calculation off and the current time as the
				' last trade date. Its Boolean result is ignored, and whatever it left in fValue
				' is stored for this record.
				Transform(oDP, oIndicators, nRec, False, Now, fValue, fMaxValue)
				afValue(nRec) = fValue
				' Every record gets the same band from -1 to 1, which matches the fixed axis drawn
				' below.
				afLowerLimit(nRec) = -1
				afUpperLimit(nRec) = 1
			Next

			' The axis has five ticks at -1, -0.5, 0, 0.5 and 1, each with a matching label. The
			' first line colour is converted to a Win32 colour value for the plot object.
			oPlot.PlotFullScaleCustom(5, New Single() {-1, -0.5, 0, 0.5, 1}, New String() {"-1", "-0.5", "0", "0.5", "1"}, afLowerLimit, afUpperLimit, False, System.Drawing.ColorTranslator.ToWin32(Me.LineColor(0)))
			oPlot.PlotFullIndicator(0, oDP.NumRec() - 1, afValue, System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Black), Me.LineStyle(0), Me.LineWidth(0), afLowerLimit, afUpperLimit)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Sub

	Public Overridable ReadOnly Property ProgID() As String
		Get
			Dim sError As String = String.Empty

			Try
				Dim sProgID As String = Me.GetType().ToString()
				' InStr counts from 1 and Substring counts from 0, so passing the dot's position
				' drops everything up to and including the first dot. For "Lib.CFoo", InStr gives
				' 4 and Substring(4) gives "CFoo"; for "A.B.C" the result is "B.C".
				If InStr(sProgID, ".") > 0 Then sProgID = sProgID.Substring(InStr(sProgID, "."))

				Return sProgID
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
			End Try
		End Get

	End Property

	#Region "INSMeasure"
	Private ReadOnly Property INSMeasure_Name() As String Implements INSMeasure.Name
		Get
			Return Me.Name
		End Get
	End Property
	Private ReadOnly Property INSMeasure_DisplayName() As String Implements INSMeasure.DisplayName
		Get
			Return Me.DisplayName
		End Get
	End Property
	Private Sub INSMeasure_Dispose() Implements INSMeasure.Dispose
		Me.Dispose()
	End Sub

	Private ReadOnly Property INSMeasure_NegativeThreshold() As Single Implements INSMeasure.NegativeThreshold
		Get
			Return NegativeThreshold
		End Get
	End Property

	Private ReadOnly Property INSMeasure_PositiveThreshold() As Single Implements INSMeasure.PositiveThreshold
		Get
			Return PositiveThreshold
		End Get
	End Property

	Private Property INSMeasure_Parameter(ByVal nParameter As Short) As Single Implements INSMeasure.Parameter
		Get
			Return Parameter(nParameter)
		End Get
		Set(ByVal value As Single)
			Parameter(nParameter) = value
		End Set
	End Property

	Private Function INSMeasure_Transform(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal nRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTradeDate As Date, ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean Implements INSMeasure.Transform
		Return Transform(oDP, oIndicators, nRec, bCalculateMaxValue, dLastTradeDate, fValue, fMaxValue)
	End Function

	#End Region

	#Region "ICPlottable"

	''' <summary>
	''' NotOverridable, so every derived measurement reports the measurement plot type.
	''' </summary>
	Public NotOverridable Overrides ReadOnly Property PlotType() As enuPlotType
		Get
			Dim sError As String = String.Empty

			Try
				Return enuPlotType.enuPlotTypeMeasurement
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
			End Try

		End Get
	End Property

	#End Region

End Class
