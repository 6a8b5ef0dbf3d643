' Exposes a calculation's parameters and its result arrays. Each array is addressed by a Short
' index, with NumArrays giving how many there are, and each record by an Integer number, with
' ArrayNumRec giving the count per array. Data can be read or written whole through the Array and
' Set members, or one record at a time through SingleData, IntegerData and DateData. Calculate
' runs over a data provider from a start record.
Imports System.Runtime.InteropServices

<Guid("22C19D68-BBB3-4C23-8385-FFDE530C4A48")> _
Public Interface INSCalculations

    ReadOnly Property Name() As String
    ReadOnly Property UniqueID() As String
    Property Term() As enuTerm
    ReadOnly Property NumParameters() As Short
    ''' <summary>
    ''' Indexed by Integer, although NumParameters is a Short.
    ''' </summary>
    Property ParameterValue(ByVal nIndex As Integer) As Single
    ReadOnly Property NumArrays() As Short
    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer

    'Single data array
    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single

    'Integer data array
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer

    'Date data array
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date

    'TrendLine data array
    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
    ''' <summary>
    ''' TrendLineData takes a trend line's own index, while this takes a data record number; bUpper
    ''' picks the upper or lower set in both.
    ''' </summary>
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine

    'Internal ordering field! For Aggregate use only!
    ReadOnly Property UpdateOrder() As Integer

    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)

    Function Clone() As INSCalculations

    ''' <summary>
    ''' The arrays are passed ByRef, so the callee may keep or replace the caller's array reference.
    ''' </summary>
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)

    'Special treatment of Point and Figure charts
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
End Interface
