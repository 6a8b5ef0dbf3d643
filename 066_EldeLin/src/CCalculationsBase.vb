' Declares the abstract shape of a calculation. A subclass supplies the parameters, the typed
' output arrays, the trend-line, point-and-figure and pivot data, and the Calculate and Clone
' steps. A caller holding only an INSCalculations reaches the same subclass code, either through
' members that implement the interface directly or through the private adapters at the end. The
' base class keeps one piece of state, the option curve settings. It also gives overridable
' defaults for the option curve values and Dispose, and a CompareTo that walks every output array
' value by value.
Imports System.Runtime.InteropServices

''' <summary>
''' A calculation the data provider keeps beside its bars (moving averages, trend lines, zig-zags,
''' point and figure...): parameters in, named arrays out. The indicator library supplies the
''' concrete classes (OSIndi CCalc_*); INSCalculations is satisfied directly where the shapes agree
''' and through Private adapters where the interface takes Short indexes, IOTDP or INSCalculations.
''' </summary>
Public MustInherit Class CCalculationsBase
    Implements INSCalculations

    ''' <summary>
    ''' The kind of values an output array of a calculation holds.
    ''' </summary>
    <Guid(enumCalculationArrayType_GUID)> _
    Public Enum enumCalculationArrayType
        cat_Single = 0
        cat_Integer = 1
        cat_Date = 2
        cat_TrendLineType = 3
    End Enum

    ''' <summary>
    ''' This is the backing store for OptionCurveSettings. Subclasses that do not override the
    ''' property just hold whatever was last assigned.
    ''' </summary>
    Private mtOptionCurveSettings As TypeOptionCurvesInfo

#Region "Methods you must implement in your subclass"
    Public MustOverride ReadOnly Property Name() As String Implements INSCalculations.Name
    Public MustOverride ReadOnly Property UniqueID() As String Implements INSCalculations.UniqueID
    Public MustOverride Property Term() As enuTerm Implements INSCalculations.Term
    Public MustOverride ReadOnly Property NumParameters() As Short Implements INSCalculations.NumParameters
    Public MustOverride Property ParameterValue(ByVal nIndex As Integer) As Single Implements INSCalculations.ParameterValue
    Public MustOverride ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
    Public MustOverride ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
    Public MustOverride Property BooleanValue(ByVal nParam As Integer) As Boolean
    Public MustOverride Property DateValue(ByVal nParam As Integer) As Date
    Public MustOverride Property DoubleValue(ByVal nParam As Integer) As Double
    Public MustOverride Property StringValue(ByVal nParam As Integer) As String
    Public MustOverride ReadOnly Property NumArrays() As Short Implements INSCalculations.NumArrays
    Public MustOverride ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String Implements INSCalculations.ArrayName
    Public MustOverride ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer Implements INSCalculations.ArrayNumRec
    ''' <summary>
    ''' ArrayType takes an Integer index, while the interface members take Short. CompareTo's Short
    ''' loop index widens into it without a cast.
    ''' </summary>
    Public MustOverride Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
    Public MustOverride Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single Implements INSCalculations.SingleData
    Public MustOverride Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer Implements INSCalculations.IntegerData
    Public MustOverride Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date Implements INSCalculations.DateData
    Public MustOverride ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine Implements INSCalculations.TrendLineDataByRecord
    Public MustOverride ReadOnly Property UpdateOrder() As Integer Implements INSCalculations.UpdateOrder
    Public MustOverride Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
    Public MustOverride Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
    Public MustOverride Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
    Public MustOverride Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine Implements INSCalculations.TrendLineData
    Public MustOverride Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single) Implements INSCalculations.PointAndFigureData
    Public MustOverride Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
    ''' <summary>
    ''' Interface callers arrive here through ncCalculate, which casts the data provider first.
    ''' </summary>
    Public MustOverride Sub Calculate(ByVal oDP As COTDPBase, ByVal lStartRec As Integer)
    Public MustOverride Function Clone() As CCalculationsBase
    Public MustOverride Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single) Implements INSCalculations.SetArraySingleData
    Public MustOverride Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer) Implements INSCalculations.SetArrayIntegerData
    Public MustOverride Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date) Implements INSCalculations.SetArrayDateData
    Public MustOverride Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine) Implements INSCalculations.SetTrendLineData
#End Region

    ' Only the option profit/loss curves calculation keeps these; the others leave them as here.
    Public Overridable Property OptionCurveSettings() As TypeOptionCurvesInfo
        Get
            Return mtOptionCurveSettings
        End Get
        Set(ByVal Value As TypeOptionCurvesInfo)
            mtOptionCurveSettings = Value
        End Set
    End Property

    ''' <summary>
    ''' The base returns Nothing, so callers must test for Nothing before reading the values.
    ''' </summary>
    Public Overridable ReadOnly Property OptionCurvesValues() As Single()
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The base Dispose does nothing; a subclass that holds resources overrides it.
    ''' </summary>
    Public Overridable Sub Dispose()
    End Sub

    ''' <summary>
    ''' 0 when oOther holds the same output arrays as this calculation (same count, lengths and
    ''' single, integer and date values), else 1.
    ''' </summary>
    Public Overridable Function CompareTo(ByVal oOther As CCalculationsBase) As Integer
        ' The array counts are checked first, so the loops below only index arrays that exist on
        ' both sides.
        If NumArrays <> oOther.NumArrays Then Return 1
        ' When NumArrays is 0 the loop runs from 0 to -1, never executes, and the method returns
        ' 0.
        For nArray As Short = 0 To CShort(NumArrays - 1)
            ' A length mismatch returns at once, before any values are read, so the record loop
            ' never indexes past the shorter array.
            If ArrayNumRec(nArray) <> oOther.ArrayNumRec(nArray) Then Return 1
            For lRec As Integer = 0 To ArrayNumRec(nArray) - 1
                ' Only the single, integer and date kinds are compared. Arrays of
                ' cat_TrendLineType fall through, so two calculations that differ only there still
                ' return 0.
                Select Case ArrayType(nArray)
                    Case enumCalculationArrayType.cat_Single
                        ' This is an exact Single comparison. NaN is unequal even to itself, so
                        ' NaN in the same slot on both sides returns 1.
                        If SingleData(nArray, lRec) <> oOther.SingleData(nArray, lRec) Then Return 1
                    Case enumCalculationArrayType.cat_Integer
                        If IntegerData(nArray, lRec) <> oOther.IntegerData(nArray, lRec) Then Return 1
                    Case enumCalculationArrayType.cat_Date
                        If DateData(nArray, lRec) <> oOther.DateData(nArray, lRec) Then Return 1
                End Select
            Next
        Next
        ' The result is only ever 0 or 1, so it reports equality and never an order.
        Return 0
    End Function

#Region "INSCalculations adapters"
    ''' <summary>
    ''' The interface passes a Short index, which widens to the Integer overload without loss.
    ''' </summary>
    Private Function ncArraySingleData(ByVal nArrayIndex As Short) As Single() Implements INSCalculations.ArraySingleData
        Return ArraySingleData(nArrayIndex)
    End Function

    Private Function ncArrayIntegerData(ByVal nArrayIndex As Short) As Integer() Implements INSCalculations.ArrayIntegerData
        Return ArrayIntegerData(nArrayIndex)
    End Function

    Private Function ncArrayDateData(ByVal nArrayIndex As Short) As Date() Implements INSCalculations.ArrayDateData
        Return ArrayDateData(nArrayIndex)
    End Function

    ' The IOTDP must be a COTDPBase, as the data provider hands it.
    Private Sub ncCalculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer) Implements INSCalculations.Calculate
        ' CType raises InvalidCastException if the IOTDP is anything other than a COTDPBase.
        Calculate(CType(oDP, COTDPBase), lStartRec)
    End Sub

    ''' <summary>
    ''' The subclass Clone returns a CCalculationsBase, which already implements INSCalculations, so
    ''' it is returned as is.
    ''' </summary>
    Private Function ncClone() As INSCalculations Implements INSCalculations.Clone
        Return Clone()
    End Function
#End Region

End Class
