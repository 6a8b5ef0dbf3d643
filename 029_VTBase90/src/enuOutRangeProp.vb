''' <summary>
''' Property ids for an out-of-range drawing, stored As Short and numbered 0 to 12 in order.
''' enuGraphPoints here is 12, unlike the member of the same name in enuGraphProp at -9994.
''' </summary>
<System.Runtime.InteropServices.Guid("12939A1E-528F-41ED-891B-1A044B0F9A38")> _
Public Enum enuOutRangeProp As Short
    enuLinePropStyle
    enuLinePropWidth
    enuLinePropColor
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropPriceR1
    enuLinePropPriceR2
    enuLinePropTag
    enuLinePropAlert
    enuLinePropAlertEnabled

    enuGraphPoints

End Enum
