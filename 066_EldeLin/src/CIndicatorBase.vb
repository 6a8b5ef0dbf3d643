''' <summary>
''' Base for indicators exposed through INSIndicator. The private interface members take
''' interface-typed arguments, convert them to the base classes and let AdjustDP veto the call. They
''' then forward to the abstract GetEntryFilterData and Plot that subclasses supply. The indicator
''' type starts as unknown until InitializeIndicator sets it. A hash built from the indicator's
''' text, parameter values and symbol identifies its configuration.
''' </summary>
Public MustInherit Class CIndicatorBase
    Inherits CPlottableBase
    Implements INSIndicator

#Region "Constructors"
    Public Sub New()
        MyBase.New()
        mnIndicatorType = enuIndicatorType.enuIndicatorTypeUnknown
    End Sub
#End Region

#Region "Interface Base Methods & Properties"
    Public Overridable Sub InitializeIndicator(ByVal nIndiType As enuIndicatorType, ByVal bSignalsBased As Boolean)
        mnIndicatorType = nIndiType
        mbSignalsBased = bSignalsBased
    End Sub
    ''' <summary>
    ''' Shortcut that marks the indicator as not signals-based.
    ''' </summary>
    Public Overridable Sub InitializeIndicator(ByVal nIndiType As enuIndicatorType)
        InitializeIndicator(nIndiType, False)
    End Sub
#End Region

#Region "Object.GetHashCode"

    ''' <summary>
    ''' Builds a string from ToString, each parameter value in index order and a non-blank symbol,
    ''' then hashes that string; text "MA" with parameters 10 and 20 and symbol "X" hashes
    ''' "MA1020X", so equal settings give equal hashes.
    ''' </summary>
    Public Overridable Overloads Function GetHashCode() As Integer
        Dim sHash As String
        Dim nParam As Integer
        sHash = ToString()
        For nParam = 0 To NumParameters - 1
            sHash += CStr(ParameterValue(nParam))
        Next
        If Not msSymbol Is Nothing AndAlso msSymbol.Trim.Length > 0 Then sHash += msSymbol
        Return sHash.GetHashCode
    End Function

#End Region

#Region "Properties and Methods"
#Region "Methods you don't have to override"
    Public Overridable Property SeparateArrays() As Boolean
        Get
            Return mbSeparate
        End Get
        Set(ByVal Value As Boolean)
            mbSeparate = Value
        End Set
    End Property

    ''' <summary>
    ''' By default reports no custom scale and leaves afMin and afMax as passed.
    ''' </summary>
    Public Overridable Function GetCustomScale(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afMin() As Single, ByRef afMax() As Single) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The assignment to CNSDPBase is an implicit conversion that throws InvalidCastException for a
    ''' provider of another type; when AdjustDP returns False the subclass is not called and False
    ''' is returned.
    ''' </summary>
    Private Function biGetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean Implements INSIndicator.GetEntryFilterData
        ' Variables
        Dim oNSDP As CNSDPBase = oDP

        If Not AdjustDP(oNSDP) Then Return False
        Return GetEntryFilterData(oNSDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

    Private Sub biPlot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine) Implements INSIndicator.Plot
        ' Variables
        Dim oNSDP As CNSDPBase = oDP

        ' A False from AdjustDP skips drawing without any error.
        If Not AdjustDP(oNSDP) Then Exit Sub
        Call Plot(oNSDP, oIndicators, oPlot, oSignals)
    End Sub

#End Region
#End Region

#Region "Variables and Constants"
    Private mnIndicatorType As enuIndicatorType
    Private mbSeparate As Boolean = False
    Private msCustomScale As String = String.Empty
#End Region

#Region "INSPlottable Interface Properties and Methods"
    ''' <summary>
    ''' Fixed for every indicator subclass.
    ''' </summary>
    Public Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Return enuPlotType.enuPlotTypeIndicator
        End Get
    End Property

    Public Property CustomScale() As String Implements INSIndicator.CustomScale
        Get
            Return msCustomScale
        End Get
        Set(ByVal Value As String)
            msCustomScale = Value
        End Set
    End Property
#End Region

#Region "INSIndicator Interfaces' Members"
    Public ReadOnly Property IndicatorType() As enuIndicatorType Implements INSIndicator.IndicatorType
        Get
            Return mnIndicatorType
        End Get
    End Property

#End Region

#Region "Methods you must implement in your subclass"
    Public MustOverride Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
    Public MustOverride Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
#End Region

End Class
