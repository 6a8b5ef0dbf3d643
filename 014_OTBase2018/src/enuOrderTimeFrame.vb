''' <summary>
''' Time-in-force choices for an order, numbered from one. There are day and until-cancelled orders,
''' each with an after-hours variant, plus immediate-or-cancel.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("A0A2DD07-0983-4D23-9508-0DAC50125597")> _
Public Enum enuOrderTimeFrame

    enuOrderTimeFrameGoodForDay = 1
    enuOrderTimeFrameGoodTillCancelled = 2
    enuOrderTimeFrameGoodForDayAfterHours = 3
    enuOrderTimeFrameGoodTillCancelledAfterHours = 4
    enuOrderTimeFrameImmediateOrCancel = 5

End Enum
