Imports System.Runtime.InteropServices

''' <summary>
''' An unset field reads as 0, which is enuChartTypeBar, not enuChartTypeAuto.
''' </summary>
<Guid("8E38DC2A-90BE-410B-941C-34493B60C688")> _
Public Enum enuChartType As Integer 'Has to match the ChartType in indicators and OT2008
    enuChartTypeBar = 0
    enuChartTypeCandle = 1
    enuChartTypeLine = 2
    enuChartTypeAuto = 3
End Enum
