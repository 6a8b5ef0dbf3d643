Imports System.Runtime.InteropServices

<GuidAttribute("D2C2C68B-5B6F-440A-9EF1-041CAD28A14E")> _
Public Interface INSCalculations

#Region "Properties"

    ReadOnly Property Name() As String
    ReadOnly Property UniqueID() As String
    Property Term() As enuTerm

    ' Represents number of parameters this calculation accepts
    ReadOnly Property NumParameters() As Short
    ''' <summary>
    ''' nIndex addresses one of NumParameters parameters.
    ''' </summary>
    Property ParameterValue(ByVal nIndex As Integer) As Single

    ' Represents number of arrays this calculation produces
    ReadOnly Property NumArrays() As Short

    ' Represents names of arrays we maitain.
    ' All of the arrays have the same lenght.
    ' Every array of this calculeation corresponds to a column in MDI
    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String

    ' -- Use the following properties to see size of arrays and access to single, integer or date data
    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
    ''' <summary>
    ''' All three accessors take the array index and a record. lRec is bounded by ArrayNumRec for
    ''' that array.
    ''' </summary>
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
    ''' <summary>
    ''' Indexed by data record, while TrendLineData is indexed by trend-line record. Do not mix the
    ''' two numbers.
    ''' </summary>
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine

    ' -- Use the following properties to determine what needs to be reloaded
    ReadOnly Property UpdateOrder() As Integer

#End Region

#Region "Methods"

    ' Use thses procedures to access single or integer arrays
    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    ''' <summary>
    ''' Returns the whole array for one index. SingleData and its siblings give single records.
    ''' </summary>
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()

    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine

    ' Use this function to access data for point and figure calculations
    ' afData contains array of entries for each data input array, nNumColumns of P&F columnms created and nNumBoxes of P&F boxes
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)

    ''' <summary>
    ''' lStartRec sets the record where calculation starts.
    ''' </summary>
    Sub Calculate(ByVal oDP As PridaLio.IOTDP, ByVal lStartRec As Integer)

    ''' <summary>
    ''' Returns an INSCalculations, so callers keep working through the interface.
    ''' </summary>
    Function Clone() As PridaLio.INSCalculations

    ''' <summary>
    ''' The data arrays are ByRef, so the call can resize or replace the caller's array.
    ''' </summary>
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)

    ''' <summary>
    ''' nData is ByRef, so the caller's tTrendLine can be changed by the call.
    ''' </summary>
    Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)

#End Region


End Interface
