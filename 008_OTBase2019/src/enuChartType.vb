' Bar, candle, line or automatic chart type, valued 0 to 3.
Imports System.Runtime.InteropServices

<Guid("BE167A94-86F3-4B97-801F-CB08F6958CD5")> _
Public Enum enuChartType
    enuChartTypeBar
    enuChartTypeCandle
    enuChartTypeLine
    enuChartTypeAuto

End Enum
