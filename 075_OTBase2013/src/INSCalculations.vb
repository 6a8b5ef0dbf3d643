' Contract for a calculation object: named parameters and numbered output arrays of Single,
' Integer and Date values, each readable and writable per record or as a whole array. It also
' covers trend-line records, point-and-figure output, and Calculate, which fills the arrays from
' an IOTDP series starting at a record. Clone lets callers copy one calculation without sharing
' it.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("907AB1BA-BB03-4306-A9D8-D435C1D6AF8E")> _
Public Interface INSCalculations

    ReadOnly Property Name() As String

    ReadOnly Property UniqueID() As String

    Property Term() As enuTerm

    ''' <summary>
    ''' NumParameters and NumArrays are Short, but ParameterValue is indexed by Integer and the
    ''' array members by Short.
    ''' </summary>
    ReadOnly Property NumParameters() As Short
    Property ParameterValue(ByVal nIndex As Integer) As Single

    ReadOnly Property NumArrays() As Short

    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String

    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer

    ''' <summary>
    ''' All three typed accessors share one array index space. Which one applies to a given index
    ''' depends on how the implementation stores that array.
    ''' </summary>
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As DateTime

    ''' <summary>
    ''' bUpper picks the upper or the lower trend-line set, here by record, while TrendLineData
    ''' looks up by a trend-line record index.
    ''' </summary>
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine


    ReadOnly Property UpdateOrder() As Integer

    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()

    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine


    'New 2001
    ' replaced Calculate methods with DP based version
    ' limit access to within signals and OP


    'New APO
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)

    ''' <summary>
    ''' lStartRec lets a caller recalculate from one record onward instead of from the start.
    ''' </summary>
    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)

    'New 2009
    Function Clone() As INSCalculations

    'New 2020
    Sub SetArraySingleData(nArrayIndex As Short, ByRef afData() As Single)
    ''' <summary>
    ''' Arrays are passed ByRef, so the implementation may keep or replace the caller's array.
    ''' </summary>
    Sub SetArrayIntegerData(nArrayIndex As Short, ByRef anData() As Integer)
    Sub SetArrayDateData(nArrayIndex As Short, ByRef adData() As Date)

    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)


End Interface
