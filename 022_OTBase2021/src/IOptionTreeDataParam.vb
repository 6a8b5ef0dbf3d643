' Declares COM-visible enums choosing how an anchor date and a date range are picked.
Imports System.Runtime.InteropServices

<GuidAttribute("2E306C7F-1EBD-4D75-8911-6FA99185FCF4")>
Public Enum enuAnchorDateMethod
    enuDefaultAnchorDate = 0
    enuTimePeriodAgo = 1
End Enum

<GuidAttribute("E61D3AC2-491E-4331-8198-B8DAC5E4C698")>
Public Enum enuDateRangeMethod
    ''' <summary>
    ''' After 0, the implicit values are enuThreeYearDateRange 1, enuFullDateRange 2 and
    ''' enuMarketCycle 3.
    ''' </summary>
    enuInvalid = 0
    enuThreeYearDateRange
    enuFullDateRange
    enuMarketCycle
End Enum
