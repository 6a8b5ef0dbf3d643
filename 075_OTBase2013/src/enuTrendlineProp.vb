' Numbers trendline properties as consecutive Short codes from 100 to 111, with a fixed GUID
' attached for COM interop.
Option Explicit On



<System.Runtime.InteropServices.Guid("6198FB29-08A8-40E8-A1AE-D1A1BDA6953B")> _
Public Enum enuTrendlineProp As Short
    ''' <summary>
    ''' Each value is set explicitly, so reordering members leaves their codes unchanged.
    ''' </summary>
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
    enuInRange = 111
End Enum
