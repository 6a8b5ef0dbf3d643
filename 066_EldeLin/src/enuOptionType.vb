' Option expiry kinds, explicitly 0 to 4, with enuUnknown as the default.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("904E01F9-D2E4-451B-9665-54ABF5D02925")> Public Enum enuOptionType

  enuUnknown = 0
  enuWeekly = 1
  enuRegular = 2
  enuQuarterly = 3
  enuIntraWeek = 4
End Enum
