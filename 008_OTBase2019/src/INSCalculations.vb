' Contract for an indicator calculation whose parameters and output arrays are addressed by index.
' Calculate works from an IOTDP starting at a given record. Results are read element by element or
' as whole Single, Integer or Date arrays, with trend lines and point and figure data exposed
' separately. Clone yields another INSCalculations.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("47F4052B-FE06-476B-96C0-4C2B7B133388")> _
Public Interface INSCalculations

    'The methods and properties that must be implemented by
    'the Visual Basic classes that implement this interface

    'Public Properties
    ReadOnly Property Name() As String
    ReadOnly Property UniqueID() As String
    Property Term() As enuTerm
    ReadOnly Property NumParameters() As Short
    ''' <summary>
    ''' ParameterValue takes an Integer index while NumParameters is a Short; the Short widens
    ''' implicitly, so a loop bounded by NumParameters compiles under Option Strict On.
    ''' </summary>
    Property ParameterValue(ByVal nIndex As Integer) As Single
    ReadOnly Property NumArrays() As Short
    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
    ''' <summary>
    ''' The per-element accessors take an array index and a record number; the Array...Data
    ''' functions below return a whole series for one array index.
    ''' </summary>
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
    ReadOnly Property UpdateOrder() As Integer

    'Public Methods
    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()
    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
    ''' <summary>
    ''' All five arguments are ByRef: column and box arrays with separate counts in nNumColumns and
    ''' nNumBoxes, plus afData as a jagged array of Single rows, any of which the implementation can
    ''' reassign.
    ''' </summary>
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
    ''' <summary>
    ''' lStartRec lets a caller restart calculation part way through the data rather than from the
    ''' first record.
    ''' </summary>
    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
    Function Clone() As INSCalculations

    'Set procedures of the properties that enable IntegerData and SingleData
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
End Interface
