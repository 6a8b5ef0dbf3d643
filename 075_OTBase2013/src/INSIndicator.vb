' Indicator contract: report the indicator type, plot onto an IOTSystemPlot, and produce long and
' short entry-filter arrays.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("55254C70-3A85-4190-947C-1677F2BF49DB")> _
Public Interface INSIndicator

    ReadOnly Property IndicatorType() As enuIndicatorType

    Sub Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine)

    ''' <summary>
    ''' Both arrays and bSeperateArrays are ByRef outputs, and the Boolean result reports whether
    ''' data was produced.
    ''' </summary>
    Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

End Interface
