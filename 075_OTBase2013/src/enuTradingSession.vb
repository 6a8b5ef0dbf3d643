' Trading sessions 1 to 3, with 0 kept as Invalid for unset values.
Option Explicit On

<System.Runtime.InteropServices.Guid("06AD0AF1-EE22-48B6-9024-DB0BDB5B203B")> _
Public Enum enuTradingSession
    enuInvalid = 0
    enuRTH
    enuPreMarket
    enuPostMarket
End Enum
