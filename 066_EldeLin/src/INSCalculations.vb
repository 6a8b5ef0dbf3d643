' Declares a COM-visible calculation contract built on numbered result arrays of Single, Integer
' and Date values, plus upper and lower trend lines and point-and-figure output. Values can be
' read or written one record at a time through indexed properties, or as whole arrays through the
' block functions and Set methods. Calculate takes an IOTDP and a starting record.
Imports System.Runtime.InteropServices

<Guid("455D6A59-94C1-4ABF-B635-6C816263F326")> _
Public Interface INSCalculations

    ReadOnly Property Name() As String
    ReadOnly Property UniqueID() As String
    Property Term() As enuTerm

    ReadOnly Property NumParameters() As Short
    ''' <summary>
    ''' The index here is an Integer, while NumParameters is a Short.
    ''' </summary>
    Property ParameterValue(ByVal nIndex As Integer) As Single

    ReadOnly Property NumArrays() As Short
    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
    ''' <summary>
    ''' Array indexes are Short and record indexes are Integer, and the same pair addresses the
    ''' Integer and Date variants below.
    ''' </summary>
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date

    ''' <summary>
    ''' bUpper selects the upper or lower trend line, and lRec picks a record within it.
    ''' </summary>
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
    ReadOnly Property UpdateOrder() As Integer

    ' Retrieve functions (block)
    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()
    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
    ''' <summary>
    ''' Every output is ByRef, including counts and a jagged Single array, so the caller's variables
    ''' are set by the implementer.
    ''' </summary>
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)

    ' Calculation method
    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)

    ' Clone method
    Function Clone() As INSCalculations

    ' Setting data methods
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    ''' <summary>
    ''' The arrays are passed ByRef, so an implementer may keep or replace the caller's array
    ''' reference.
    ''' </summary>
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
    ''' <summary>
    ''' The trend line itself is passed ByRef here, unlike the value-returning getters.
    ''' </summary>
    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
End Interface
