' Lists measures a calculation can use. Value 1 is skipped, so casting 1 to this type gives no
' named member.
Option Explicit On

Imports System.Runtime.InteropServices

'=================================================================================
' enuCalculationType
'
<Guid("9327F177-91DD-43F8-B1CC-CFF01D2C2E0A")> Public Enum enuCalculationType
    enuCalculationTypeHitRate = 0
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit = 3
    enuCalculationTypeAvgPerTrade = 4
End Enum
