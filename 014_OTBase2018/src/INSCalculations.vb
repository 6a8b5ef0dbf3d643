' Describes a calculation that runs over a data source. Calculate fills a set of named arrays
' starting at a given record. Results are read back per record or as whole arrays of Single,
' Integer or Date. Parameters are addressed by index. Trend-line and point-and-figure results have
' their own accessors.
Imports System.Runtime.InteropServices

<Guid("5BF89E69-5E7E-44D2-8DDA-31ED11C22C2B")> _
Public Interface INSCalculations

    ReadOnly Property Name() As String
    ReadOnly Property UniqueID() As String
    Property Term() As enuTerm
    ReadOnly Property NumParameters() As Short

    Property ParameterValue(ByVal nIndex As Integer) As Single
    ReadOnly Property NumArrays() As Short
    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
    ''' <summary>
    ''' The per-record read-write properties match the whole-array getters and the Set...Data
    ''' methods below.
    ''' </summary>
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
    ReadOnly Property UpdateOrder() As Integer

    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()
    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As OTBase2018.tTrendLine
    ''' <summary>
    ''' Every result here is returned by reference: columns and boxes, each with a count, plus a
    ''' jagged Single array.
    ''' </summary>
    Sub PointAndFigureData(ByRef atColumns() As OTBase2018.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As OTBase2018.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)

    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
    Function Clone() As INSCalculations
    ''' <summary>
    ''' Arrays are passed ByRef, so the callee may replace the caller's array reference.
    ''' </summary>
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)

End Interface
