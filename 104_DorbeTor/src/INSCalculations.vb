Imports System.Runtime.InteropServices

''--------------------------------------------------------------------------------------------------
'' CALCULATION CLASS
''--------------------------------------------------------------------------------------------------
<Guid("9A475D8C-BEEA-4826-A68E-AAE84C9CDD23")> _
Public Interface INSCalculations
  #Region "Properties & Methods"

  ReadOnly Property Name() As String     ' Calculation long name

  ReadOnly Property UniqueID() As String     ' Calculation identifier

  Property Term() As enuTerm      ' Calculation Term

  ''' <summary>
  ''' NumParameters gives how many values ParameterValue can address.
  ''' </summary>
  ReadOnly Property NumParameters() As Short   ' Number of parameters in calculation

  Property ParameterValue(ByVal nIndex As Integer) As Single ' Parameter to set or get


  ''' <summary>
  ''' Array indices are Short here, while record indices are Integer.
  ''' </summary>
  ReadOnly Property NumArrays() As Short     ' Number of data series in calculation

  ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String   ' Name of data series, reading property


  ''' <summary>
  ''' The count is per series, so two series of one calculation may hold different numbers of valid
  ''' records.
  ''' </summary>
  ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer          ' Number of valid records in data series: Reading property.
  ' No Metastock or SpringStreet(C) indicator has to be adapted.


  Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single     ' Get/Set data value by record

  Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer          ' Get data value by record

  Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date          ' Get data value by record

  ''' <summary>
  ''' This is indexed by chart record, while TrendLineData below is indexed by trend line record.
  ''' bUpper selects the upper or lower line in both.
  ''' </summary>
  ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
  ReadOnly Property UpdateOrder() As Integer                    ' record where to start updating

  Function ArraySingleData(ByVal nArrayIndex As Short) As Single()         ' Get data series

  Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()          ' Get data series

  Function ArrayDateData(ByVal nArrayIndex As Short) As Date()          ' Get data series

  Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine

  ''' <summary>
  ''' Every argument is ByRef. The column and box arrays come back with their counts in nNumColumns
  ''' and nNumBoxes, and afData is a jagged array of Single series.
  ''' </summary>
  Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
  ''' <summary>
  ''' Calculate takes IOTDP, not INSDP.
  ''' </summary>
  Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)                   ' Calculate indicator values

  ''' <summary>
  ''' Clone returns the interface type, so callers get a separate INSCalculations and need no cast.
  ''' </summary>
  Function Clone() As INSCalculations                       ' Make duplicate

  ''' <summary>
  ''' The SetArray methods take their arrays ByRef, so an implementation may replace the caller's
  ''' array variable.
  ''' </summary>
  Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)

  Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)

  Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)

  Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)

#End Region
End Interface
