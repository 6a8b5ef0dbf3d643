' HitRate is 0 and APR is set to 2, so NetProfit is 3, AvgPerTrade is 4, and 1 is unused.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("A2DE580E-3140-47EB-9533-F1427D2F342E")> _
Public Enum enuCalculationType
    enuCalculationTypeHitRate
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit
    enuCalculationTypeAvgPerTrade
End Enum
