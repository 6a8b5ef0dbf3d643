Option Explicit On 
Option Strict On

Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' The interface that every system component (called an INDICATOR) receives and sends data to. Every indicator is responible for part of the screen and has it's own calculations.
''' </summary>
<Guid("F96E193E-EF1B-4424-9A4F-8AB4B55837E8")> Public Interface INSIndicator

    ReadOnly Property IndicatorType() As enuIndicatorType

    ''' <summary>
    ''' Receives data, the indicator library, the plot target and the vote line in one call.
    ''' </summary>
    Sub Plot(ByVal oDP As SyveVan.INSDP, ByVal oIndicators As SyveVan.INSIndicatorLib, _
      ByVal oPlot As SyveVan.IOTSystemPlot, ByVal oSignals As SyveVan.INSVoteLine)

    ''' <summary>
    ''' Both indicator arrays and bSeperateArrays are ByRef outputs, filled alongside the Boolean
    ''' result.
    ''' </summary>
    Function GetEntryFilterData(ByVal oDP As SyveVan.INSDP, ByVal oIndicators As SyveVan.INSIndicatorLib, _
                        ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

End Interface
