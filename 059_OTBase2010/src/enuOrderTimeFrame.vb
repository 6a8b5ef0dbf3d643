' Lists how long an order stays working, numbered 1 to 5, so a zero value matches no time frame.
Imports System.Runtime.InteropServices

<Guid("144180B0-CC9A-4B5D-BCCE-A9BC65961131")> Public Enum enuOrderTimeFrame
  enuOrderTimeFrameGoodForDay = 1
  enuOrderTimeFrameGoodTillCancelled = 2
  enuOrderTimeFrameGoodForDayAfterHours = 3
  enuOrderTimeFrameGoodTillCancelledAfterHours = 4
  enuOrderTimeFrameImmediateOrCancel = 5
End Enum
