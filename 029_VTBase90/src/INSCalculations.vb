' Defines a calculation that exposes indexed parameters and numbered arrays of Single, Integer or
' Date data, plus trend lines and point-and-figure output. Calculate computes from an IOTDP
' starting at lStartRec; data can be read per record or as whole arrays and written back the same
' two ways, and Clone returns an INSCalculations.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("FDED1B76-E70A-4138-B373-820892FD48F1")> _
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
	Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As DateTime
	ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
	ReadOnly Property UpdateOrder() As Integer
	Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
	Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
	Function ArrayDateData(ByVal nArrayIndex As Short) As DateTime()
	Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
	''' <summary>
	''' All five parameters are ByRef outputs: the column and box arrays each come with their own
	''' count, and afData is a jagged array of Single.
	''' </summary>
	Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
	Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
	Function Clone() As INSCalculations
	Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
	Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
	Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As DateTime)
	Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)

End Interface
