Imports System.Runtime.InteropServices

''' <summary>
''' Used when optimizing our NN
''' </summary>
<Guid("80F5B018-092F-4298-839C-0C5D0149B55E")> _
Public Enum enuCalculationType
    enuCalculationTypeHitRate = 0
    ''' <summary>
    ''' Value 1 is skipped; the numbers are fixed, so stored or passed values keep their meaning
    ''' only while these stay unchanged.
    ''' </summary>
    enuCalculationTypeAPR = 2
    ''' <summary>
    ''' SysStat optimizes on time in market. Uptrend show up more a bit higher.
    ''' </summary>
    enuCalculationTypeNetProfit = 3
    enuCalculationTypeAvgPerTrade = 4
End Enum
