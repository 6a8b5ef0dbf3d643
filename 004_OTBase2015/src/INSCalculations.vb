' Declares a calculation object that exposes its output as numbered arrays. Calculate takes an
' IOTDP and a start record. Array values are read per record through SingleData, IntegerData or
' DateData, or whole through the Array*Data methods, each addressed by a Short array index and an
' Integer record. Parameters are read and written by index, trend lines are chosen by an upper or
' lower flag, and point-and-figure output is filled through ByRef arrays.
Imports OpenTick
#Region " Interfaces "

<System.Runtime.InteropServices.Guid("A73FAAF3-9017-47EF-A6D3-DB39FAE4CE3D")> _
Public Interface INSCalculations
    Readonly Property Name() As String
    Readonly Property UniqueID() As String

    Property Term() As enuTerm

    Readonly Property NumParameters() As Short
    Property ParameterValue(ByVal nIndex As Integer) As Single
    Readonly Property NumArrays() As Short
    Readonly Property ArrayName(ByVal nArrayIndex As Short) As String
    Readonly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
    ''' <summary>
    ''' This property and TrendLineData share the bUpper flag but take different Integer keys: lRec
    ''' here, and lTrendLineRec there and in SetTrendLineData.
    ''' </summary>
    Readonly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
    ReadOnly Property UpdateOrder() As Integer

    ' Methods To Retrieve Various Kinds Of Data 
    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()
    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine


    'Point And Figure
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)

    ' Methods
    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
    Function Clone() As INSCalculations

    ' Methods To Set Various Kinds Of Data 
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    ''' <summary>
    ''' Arrays are passed ByRef, so an implementation can swap the caller's array variable as well
    ''' as read it.
    ''' </summary>
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
End Interface
#End Region
