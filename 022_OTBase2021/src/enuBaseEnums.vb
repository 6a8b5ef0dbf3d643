Imports System.Runtime.InteropServices

<GuidAttribute("24C73B71-E458-425B-8F04-5B48642E6D0B")>
Public Enum enuBaseEnums
    ''' <summary>
    ''' Both members are numeric limits rather than choices.
    ''' </summary>
    enuMaxNumOpenTrades = 10000 ' System will open at most 10000 positions
    ''' <summary>
    ''' 1,000,000,000 fits the enum's Integer type (max 2,147,483,647) despite CLng; a constant
    ''' above that would not compile.
    ''' </summary>
    enuMaxDateRange = CLng(1000000000) ' it will not retrieve any data past 1 Bln sec (32 years), so it presumes to get less than that from the portfolios
End Enum
