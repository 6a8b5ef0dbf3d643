Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices


 ' An Indicator ActiveX must implement this interface. OneTick will make calls into the
 ' PlotX method to request the indicator to plot itself.
 '
<GuidAttribute("40A1207C-DF86-4AC9-AD55-EFC35E6D784F")> _
 Public Interface INSIndicator

' Return the type of the indicator (Overlhaul (1) or LongShortOscillator (2))
' Every custom indicator will return an type of Overlay in order to maintain backward
' compatibility with previous VB6 indicators
     ReadOnly Property IndicatorType() As enuIndicatorType

     ' Property used to set and get a custom scale that will be used to define the
     ' position of zones for this custom indicator. This will override the UserGrid 
     ' expansion values when the indicator is drawn on a scale with the main chart.
     ' 0.1          - 1 for logarithmic scales
     ' -0.1 to -100 - % of main chart for linear scales (Overlay)
     Property CustomScale() As String


     ' Method used to display the Indicator's insight on the Chart.
     ' oSignals will be null for plotting on any indicator chart other than the
     ' [Buy Min/Max, Short Min/Max] indicator chart
     Sub Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine)

' This is a partial implementation calling for a more complete implementation at a later date
' as bugs indicate themselves and testing allows
Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean


 End Interface
