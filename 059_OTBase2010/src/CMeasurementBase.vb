''' <summary>
''' Base for measurements that turn each record of a data set into one value and plot it. Subclasses
''' supply the name, parameters, thresholds and the transform. The private INSMeasure members only
''' forward to these public members; the interface Transform first casts its arguments to the
''' concrete base types. Plot runs Transform once per record and draws the results against a fixed
''' scale from -1 to 1, and the plot type is always reported as a measurement.
''' </summary>
Public MustInherit Class CMeasurementBase
 Inherits CPlottableBase
 Implements INSMeasure

 Public MustOverride ReadOnly Property DisplayName() As String
 Default Public MustOverride Property Parameter(ByVal nParameter As Short) As Single
 Public MustOverride ReadOnly Property PositiveThreshold() As Single
 Public MustOverride ReadOnly Property NegativeThreshold() As Single
 Public MustOverride Function Transform(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTradeDate As Date, ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean
 Public MustOverride Function TransformAll(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afValue() As Single) As Boolean


 Public Overridable Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
  ' A plot needs at least two records, so with no data set, or with zero or one record, nothing is
  ' drawn.
  If oDP Is Nothing OrElse oDP.NumRec <= 1 Then
   Exit Sub
  End If
  Dim fValue, fMaxValue As Single
  Dim nRec As Integer

  Dim afIndValues(oDP.NumRec - 1) As Single
  Dim afYMarker(oDP.NumRec - 1) As Single
  Dim afExtra(oDP.NumRec - 1) As Single

  For nRec = 0 To oDP.NumRec - 1
   ' Each record is transformed on its own with max-value calculation off and the current time as
   ' the last trade date.
   Transform(oDP, oIndicators, nRec, False, Now, fValue, fMaxValue)
   afIndValues(nRec) = fValue
   ' Every record gets the same marker value of -1 and extra value of 1, and both plot calls below
   ' take these two arrays.
   afYMarker(nRec) = -1
   afExtra(nRec) = 1
  Next

  ' Five scale ticks at -1, -0.5, 0, 0.5 and 1 with matching labels, drawn in the first line
  ' colour converted to a Win32 colour value.
  oPlot.PlotFullScaleCustom(5, New Single() {-1.0!, -0.5!, 0.0!, 0.5!, 1.0!}, New String() {"-1", "-0.5", "0", "0.5", "1"}, afYMarker, afExtra, False, ColorTranslator.ToWin32(LineColor(0)))

  oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndValues, ColorTranslator.ToWin32(Color.Black), LineStyle(0), LineWidth(0), afYMarker, afExtra)
 End Sub

 Public Overridable ReadOnly Property ProgID() As String
  Get
   Dim sClassName As String
   sClassName = Me.GetType.ToString
   ' InStr is 1-based and Substring is 0-based, so everything up to and including the first dot is
   ' dropped: for "Lib.Meas" InStr gives 4 and Substring(4) gives "Meas", and for "A.B.C" the
   ' result is "B.C".
   If InStr(sClassName, ".", CompareMethod.Text) > 0 Then
    ProgID = sClassName.Substring(InStr(sClassName, ".", CompareMethod.Text))
   Else
    ProgID = sClassName
   End If
  End Get
 End Property

 Private ReadOnly Property INSMeasure_Name() As String Implements INSMeasure.Name
  Get
   INSMeasure_Name = Name
  End Get
 End Property

 Private ReadOnly Property INSMeasure_DisplayName() As String Implements INSMeasure.DisplayName
  Get
   INSMeasure_DisplayName = DisplayName
  End Get
 End Property

 Private Sub INSMeasure_Dispose() Implements INSMeasure.Dispose
  Dispose()
 End Sub

 Private ReadOnly Property INSMeasure_NegativeThreshold() As Single Implements INSMeasure.NegativeThreshold
  Get
   INSMeasure_NegativeThreshold = NegativeThreshold
  End Get
 End Property

 Private ReadOnly Property INSMeasure_PositiveThreshold() As Single Implements INSMeasure.PositiveThreshold
  Get
   INSMeasure_PositiveThreshold = PositiveThreshold
  End Get
 End Property

 Private ReadOnly Property INSMeasure_Parameter(ByVal nParameter As Short) As Single Implements INSMeasure.Parameter
  Get
   INSMeasure_Parameter = Parameter(nParameter)
  End Get
 End Property

 Private Function INSMeasure_Transform(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal nRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTradeDate As Date, ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean Implements INSMeasure.Transform
  ' CType throws InvalidCastException if the objects passed do not derive from the concrete base
  ' types.
  INSMeasure_Transform = Transform(CType(oDP, CNSDPBase), CType(oIndicators, CIndicatorLibBase), nRec, bCalculateMaxValue, dLastTradeDate, fValue, fMaxValue)
 End Function

 ''' <summary>
 ''' Sealed here, so no subclass can report a plot type other than a measurement.
 ''' </summary>
 Public NotOverridable Overrides ReadOnly Property PlotType() As enuPlotType
  Get
   Return enuPlotType.enuPlotTypeMeasurement
  End Get
 End Property

End Class
