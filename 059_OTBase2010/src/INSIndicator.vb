' Contract for an indicator that reports its type and plots itself from a data provider and
' indicator library onto a system plot and vote line. It also fills long and short entry-filter
' arrays through ByRef parameters, along with a ByRef separate-arrays flag.
Imports System.Runtime.InteropServices

<Guid("F1C322CD-5288-488F-976E-CE8C77170CDB")> _
Public Interface INSIndicator

    ReadOnly Property IndicatorType() As enuIndicatorType  
    Sub Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine)

    '************************************
    'EntryFilters start
    '************************************
    Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
    '************************************
    'EntryFilters end
    '************************************

End Interface
