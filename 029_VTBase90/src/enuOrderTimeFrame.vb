''' <summary>
''' Order durations 1 to 5, where the day and cancel choices each have a separate after-hours value;
''' zero matches none.
''' </summary>
<System.Runtime.InteropServices.Guid("F8E7BED8-0F0D-4096-B9BE-616E3C8AF077")> _
Public Enum enuOrderTimeFrame
    enuOrderTimeFrameGoodForDay = 1
    enuOrderTimeFrameGoodTillCancelled = 2
    enuOrderTimeFrameGoodForDayAfterHours = 3
    enuOrderTimeFrameGoodTillCancelledAfterHours = 4
    enuOrderTimeFrameImmediateOrCancel = 5
End Enum
