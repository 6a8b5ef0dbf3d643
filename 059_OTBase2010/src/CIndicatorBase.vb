''' <summary>
''' Base for indicators: keeps the indicator type, which stays unknown until a derived class calls
''' InitializeIndicator, and implements INSIndicator by casting interface arguments to base classes,
''' passing the data object through AdjustDP and delegating to the abstract GetEntryFilterData or
''' Plot only when that adjustment returns True. GetHashCode builds a string from ToString, the
''' parameter values and the symbol and hashes it.
''' </summary>
Public MustInherit Class CIndicatorBase
    Inherits CPlottableBase
    Implements INSIndicator

    Private mnIndicatorType As enuIndicatorType
    Private mbSeparate As Boolean = False

    Public Sub New()
        mnIndicatorType = enuIndicatorType.enuIndicatorTypeUnknown
    End Sub

#Region " Public functions "
    Public MustOverride Function GetEntryFilterData( _
        ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
        ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    Public MustOverride Sub Plot( _
        ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

#End Region

#Region " Protected functions "
    Protected Sub InitializeIndicator(ByVal nIndiType As enuIndicatorType, ByVal bSignalsBased As Boolean)
        mnIndicatorType = nIndiType
        mbSignalsBased = bSignalsBased
    End Sub
    ''' <summary>
    ''' Shorthand that sets the signals-based flag to False.
    ''' </summary>
    Protected Sub InitializeIndicator(ByVal nIndiType As enuIndicatorType)
        InitializeIndicator(nIndiType, False)
    End Sub
#End Region

#Region " Overriden functions "
    Public Overrides Function GetHashCode() As Integer
        'Parameters and symbol improve granularity(number of hash codes). 
        Dim oHash As String = ToString()
        ' Example: a ToString of "RSI" with parameters 14 and 3 produces "RSI143" before any
        ' symbol is added.
        For nIdx As Integer = 0 To NumParameters - 1
            oHash &= CStr(ParameterValue(nIdx))
        Next
        ' The symbol is appended only when it has non-blank text, and then untrimmed.
        If msSymbol IsNot Nothing AndAlso msSymbol.Trim.Length > 0 Then oHash &= msSymbol
        Return oHash.GetHashCode
    End Function
#End Region

#Region " INSIndicator interface implement "
    Public Property SeparateArrays() As Boolean
        Get
            Return mbSeparate
        End Get
        Set(ByVal value As Boolean)
            mbSeparate = value
        End Set
    End Property

    ' Gets the long and short filter on plot data, return true if data is available, false if not.
    Private Function INSIndicator_GetEntryFilterData( _
        ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, _
        ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean Implements INSIndicator.GetEntryFilterData

        Dim bAdjusted As Boolean
        Dim oAdjDP As CNSDPBase = CType(oDP, CNSDPBase)
        ' When AdjustDP returns False the method returns False without calling GetEntryFilterData,
        ' leaving the ByRef arrays as the caller passed them.
        bAdjusted = AdjustDP(oAdjDP)
        If Not bAdjusted Then Return False
        If GetEntryFilterData(oAdjDP, CType(oIndicators, CIndicatorLibBase), afLongIndicator, afShortIndicator, bSeperateArrays) Then
            Return True
        Else
            Return False
        End If

    End Function

    ' Draws the short and long cominations of the plot, form, pattern for a given DP
    Private Sub INSIndicator_Plot( _
        ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, _
        ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine) Implements INSIndicator.Plot
        Dim bAdjusted As Boolean
        Dim oAdjDP As CNSDPBase = CType(oDP, CNSDPBase)
        bAdjusted = AdjustDP(oAdjDP)
        ' A failed adjustment skips plotting without any signal to the caller.
        If Not bAdjusted Then Exit Sub
        Plot(oAdjDP, CType(oIndicators, CIndicatorLibBase), CType(oPlot, CSystemPlotExBase), _
            CType(oSignals, CVoteLineBase))

    End Sub
    Public ReadOnly Property IndicatorType() As enuIndicatorType Implements INSIndicator.IndicatorType
        Get
            Return mnIndicatorType
        End Get
    End Property
    ''' <summary>
    ''' Sealed here, so every indicator reports the indicator plot type.
    ''' </summary>
    Public NotOverridable Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Return enuPlotType.enuPlotTypeIndicator
        End Get
    End Property


#End Region


End Class
