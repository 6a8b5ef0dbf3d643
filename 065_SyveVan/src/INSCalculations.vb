' Declares an indicator calculation: numbered parameters go in, and numbered output arrays of
' Single, Integer or Date values come out, plus upper and lower trend lines and point-and-figure
' columns and boxes. Calculate runs against an IOTDP from a start record. After that, outputs can
' be read one element at a time or as whole arrays.
Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' Provides the main calculation structure of OTBase. Read the doc of CNSCalculations for more info.
''' </summary>
<Guid("DAF343B7-2AC0-4C35-806C-F8984C99C61E")> Public Interface INSCalculations

    ReadOnly Property Name() As String
    ''' <summary>
    ''' Identifies the indicator in the Screening database. It is only needed if one wants to get Screening readings.
    ''' </summary>
    ReadOnly Property UniqueID() As String

    Property Term() As enuTerm

    ReadOnly Property NumParameters() As Short
    ''' <summary>
    ''' Parameters are indexed by Integer although NumParameters is a Short count.
    ''' </summary>
    Property ParameterValue(ByVal nIndex As Integer) As Single
    ReadOnly Property NumArrays() As Short
    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As SyveVan.tTrendLine
    ReadOnly Property UpdateOrder() As Integer

    ''' <summary>
    ''' The whole-array getters pair with the per-element SingleData, IntegerData and DateData
    ''' properties and with the Set methods below, all keyed by the same array index.
    ''' </summary>
    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()
    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As SyveVan.tTrendLine
    ''' <summary>
    ''' Columns and boxes come back ByRef together with separate counts, and afData is a jagged
    ''' array.
    ''' </summary>
    Sub PointAndFigureData(ByRef atColumns() As SyveVan.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As SyveVan.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
    'data(nColumnIndex)(nRecordIndex) for normal indicator arrays

    Sub Calculate(ByVal oDP As SyveVan.IOTDP, ByVal lStartRec As Integer)
    Function Clone() As SyveVan.INSCalculations
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As SyveVan.tTrendLine)

End Interface
