''' <summary>
''' Property identifiers for an outside-range drawing, as Short codes from zero. They cover line
''' style, width and color, two anchor dates and prices, the R1 and R2 prices, tag, alert settings
''' and points.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("36F96610-6584-4FDE-AC4F-2BF2D386E9DE")> _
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
