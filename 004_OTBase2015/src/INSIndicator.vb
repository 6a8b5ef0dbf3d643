''' <summary>
''' Declares an indicator with a read-only type and a Plot call that takes an INSDP, an indicator
''' library, an IOTSystemPlot and an INSVoteLine. Entry-filter arrays come back ByRef.
''' </summary>
<System.Runtime.InteropServices.Guid("0B0F82FE-4F96-4405-B43E-7CB7143C5B87")> Public Interface INSIndicator
    ReadOnly Property IndicatorType() As enuIndicatorType

    Sub Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine)

    Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator As Single(), ByRef afShortIndicator As Single(), ByRef bSeperateArrays As Boolean) As Boolean
End Interface
