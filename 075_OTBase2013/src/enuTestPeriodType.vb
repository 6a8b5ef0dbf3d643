' Two test period kinds with implicit values: Floating is 0, Fixed is 1.
Option Explicit On

<System.Runtime.InteropServices.Guid("90D23C1A-D687-4D53-9C61-444E8C05594E")> _
Public Enum enuTestPeriodType
    enuTestPeriodTypeFloating
    enuTestPeriodTypeFixed
End Enum
