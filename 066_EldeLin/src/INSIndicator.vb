' Declares a COM-visible indicator contract. Plot receives an INSDP, an indicator library, a plot
' target and a vote line. GetEntryFilterData fills long and short Single arrays through ByRef and
' sets a flag for whether they are separate.
Imports System.Runtime.InteropServices
<Guid("A4106101-7BDD-40C0-85EE-A76C5088C127")> _
Public Interface INSIndicator

    ' Indicator type property
    ReadOnly Property IndicatorType() As enuIndicatorType

    ' Custom scale property
    Property CustomScale() As String

    ' Plotting method
    Sub Plot(ByVal oDP As INSDP, _
             ByVal oIndicators As INSIndicatorLib, _
             ByVal oPlot As IOTSystemPlot, _
             ByVal oSignals As INSVoteLine)

    ' Entry filters data access method
    Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, _
                          ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
End Interface
