' Statistic to calculate: hit rate, APR, net profit or average per trade. The value 1 is unused.
Imports System.Runtime.InteropServices

<Guid("A89725A6-1E65-4C59-A92B-25115B5B7378")> _
Public Enum enuCalculationType As Integer
    enuCalculationTypeHitRate = 0
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit = 3
    enuCalculationTypeAvgPerTrade = 4
End Enum
