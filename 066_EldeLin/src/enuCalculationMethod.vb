' Marks commission values in TypeTradeCommissions as net amounts or percent.
Imports System.Runtime.InteropServices

<Guid("2700B418-7895-4EE8-B54E-7884A82C280C")> _
Public Enum enuCalculationMethod As Integer
    enuCalculationMethodNet = 0
    enuCalculationMethodPercent = 1
End Enum
