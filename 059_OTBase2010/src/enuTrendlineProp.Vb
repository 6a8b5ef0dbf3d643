Option Strict Off
Option Explicit On
<Runtime.InteropServices.Guid("CCE4EF9C-AE2F-45E3-B10D-9DA043D0D692")> _
Public Enum enuTrendlineProp As Short
    enuLinePropStyle = 100
    enuLinePropWidth = 101
    enuLinePropColor = 102
    enuLinePropDate1 = 103
    enuLinePropDate2 = 104
    enuLinePropPrice1 = 105
    enuLinePropPrice2 = 106
    enuLinePropTag = 107
    enuLinePropAlert = 108
    enuLinePropAlertEnabled = 109
    enuGraphPoints = 110
End Enum
