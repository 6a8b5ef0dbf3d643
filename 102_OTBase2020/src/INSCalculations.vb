Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices


<Guid("847E2BD8-7725-4CFA-BE41-07C735617E4D")>
Public Interface INSCalculations

#Region "Properties"

    ReadOnly Property Name() As String

    ReadOnly Property UniqueID() As String

    Property Term() As enuTerm

    ReadOnly Property NumParameters() As Short

    ''' <summary>
    ''' Indexed by Integer while NumParameters is Short. Keep indexes within that count.
    ''' </summary>
    Property ParameterValue(ByVal nIndex As Integer) As Single

    ReadOnly Property NumArrays() As Short

    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String

    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer

    ''' <summary>
    ''' Indexed by array index and record. The record count per array comes from ArrayNumRec.
    ''' </summary>
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single

    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer

    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date

    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine

    ReadOnly Property UpdateOrder() As Integer

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns the whole array for the index, as opposed to one record through SingleData.
    ''' </summary>
    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()

    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()

    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()

    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine

    ''' <summary>
    ''' Every argument is ByRef. Counts come back separately from the arrays, and afData is a jagged
    ''' array.
    ''' </summary>
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)

    ''' <summary>
    ''' lStartRec is the first record calculated.
    ''' </summary>
    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)

    Function Clone() As INSCalculations

    ''' <summary>
    ''' Assigns data to be stored for the specified Short index
    ''' </summary>
    ''' <param name="nArrayIndex"></param>
    ''' <param name="afData"></param>
    ''' <remarks></remarks>
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)

    ''' <summary>
    ''' Assigns data to be stored for the specified Short index
    ''' </summary>
    ''' <param name="nArrayIndex"></param>
    ''' <param name="anData"></param>
    ''' <remarks></remarks>
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)

    ''' <summary>
    ''' Assigns data to be stored for the specified Short index
    ''' </summary>
    ''' <param name="nArrayIndex"></param>
    ''' <param name="adData"></param>
    ''' <remarks></remarks>
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)

    ''' <summary>
    ''' Assigns a tTrendLine data to be stored at a record lRec
    ''' </summary>
    ''' <param name="bUpper"></param>
    ''' <param name="lTrendLineRec"></param>
    ''' <param name="nData"></param>
    ''' <remarks></remarks>
    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)

#End Region
End Interface
