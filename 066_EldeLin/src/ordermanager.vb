' Order durations 1 to 5, and results of modifying an order.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("0949B886-D014-4AF2-A532-011F9BAEB61F")> Public Enum enuOrderTimeFrame

  enuOrderTimeFrameGoodForDay = 1
  enuOrderTimeFrameGoodTillCancelled
  enuOrderTimeFrameGoodForDayAfterHours
  enuOrderTimeFrameGoodTillCancelledAfterHours
  enuOrderTimeFrameImmediateOrCancel

End Enum

<Guid("A0D1C894-2B9D-4383-8D73-559F742B3EA2")> Public Enum enuOrderModification

  ''' <summary>
  ''' Success is 0 and every failure member is nonzero, so a nonzero test picks out each failure.
  ''' </summary>
  enuOrderModificationSuccess = 0
  enuOrderModificationUnknownError
  enuOrderModificationAlreadyExecuted
  enuOrderModificationUnknownOrder

End Enum
