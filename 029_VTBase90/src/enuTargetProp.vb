''' <summary>
''' Property ids for a target drawing, numbered implicitly 0 to 19 in declaration order.
''' </summary>
Public Enum enuTargetProp
    enuLinePropTextColor
    enuLinePropTextColorPositive
    enuLinePropTextColorNegative
    enuLinePropStrip1Border
    enuLinePropStrip2Border
    enuLinePropStrip3Border
    enuLinePropStrip1Color
    enuLinePropStrip2Color
    enuLinePropStrip3Color
    ''' <summary>
    ''' The date and price members here are 9 to 12, while the same names in enuOutRangeProp are 3
    ''' to 6, so ids are not shared across drawing types.
    ''' </summary>
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropTag
    enuLinePropTextToDisplay
    enuLinePropStrip1Ticks
    enuLinePropStrip2Ticks
    enuLinePropStrip3Ticks
    enuLinePropAtrValue
    enuLinePropRiskRewardRatio
End Enum
