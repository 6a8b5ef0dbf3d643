Imports System.Runtime.InteropServices

' This interface defines the methods that each Calculations form follows. 
'
<GuidAttribute("97CE3946-BC57-4436-A1AF-ED069E2DC374")> _
Public Interface INSCalculations

    ' Methods to Identify and convey information about the Calculations object.
    '
    ReadOnly Property Name() As String
    ''' <summary>
    ''' The GUID-bound interface binds members by order, so inserting a property here shifts
    ''' every later member for COM callers.
    ''' </summary>
    ReadOnly Property UniqueID() As String
    Property Term() As enuTerm
    ReadOnly Property NumParameters() As Short
    ''' <summary>
    ''' The parameter index is an Integer although NumParameters returns a Short.
    ''' </summary>
    Property ParameterValue(ByVal nIndex As Integer) As Single

    ReadOnly Property NumArrays() As Short
    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String


    ' Routines to manipulate the data within the Calculations object's data arrays.
    '
    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer

    ''' <summary>
    ''' The per-record accessors take the array index first, then the record. ArrayNumRec takes
    ''' the same array index.
    ''' </summary>
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
    ''' <summary>
    ''' TrendLineDataByRecord takes a record, while TrendLineData takes a trend-line index. Both
    ''' take bUpper first.
    ''' </summary>
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine

    ' Methods to Identify the order the Calculations should be calculated in 
    ' relative to other Calculations.
    '
    ReadOnly Property UpdateOrder() As Integer

    'Return & Set Data arrays
    ' 
    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()
    Overloads Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine

    ' Methods to calculate the Calculations object's data.
    '
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)

    ' Method to Clone the Calculations object.
    '
    Function Clone() As INSCalculations

    ''' <summary>
    ''' The arrays are passed ByRef, so the implementation receives the caller's variable and
    ''' may reassign it.
    ''' </summary>
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
    Overloads Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)

End Interface
