' Declares a calculation object that holds parameters and several named, typed data arrays, is run
' by Calculate over a data series from a start record, and can be cloned. Each array can be
' reached record by record through the indexed properties, or whole through the ArrayXxxData
' functions and SetArrayXxxData subs.
Option Strict On
Option Explicit On
Imports System
Imports System.Runtime.InteropServices
<Guid("776CC3B4-0AD4-429D-ACF0-E69155986319")> _
Public Interface INSCalculations
    ReadOnly Property Name() As String
    ReadOnly Property UniqueID() As String
    Property Term() As enuTerm

    ReadOnly Property NumParameters() As Short
    Property ParameterValue(ByVal nIndex As Integer) As Single

    ReadOnly Property NumArrays() As Short
    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine

    ReadOnly Property UpdateOrder() As Integer

    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()
    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine

    ''' <summary>
    ''' Every argument is ByRef, so all outputs, including the jagged afData array and both counts,
    ''' are written into the caller's variables.
    ''' </summary>
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
    Function Clone() As INSCalculations

    ''' <summary>
    ''' The array is passed ByRef, so the implementation receives the caller's variable itself and
    ''' can replace the array it refers to.
    ''' </summary>
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
End Interface
