' Net (0) or percent (1) calculation, as used by TypeTradeCommissions.
Imports System.Runtime.InteropServices

<Guid("1BFAC3A1-4707-4E1A-83D8-922DD17451E1")> _
Public Enum enuCalculationMethod
    enuCalculationMethodNet
    enuCalculationMethodPercent
End Enum
