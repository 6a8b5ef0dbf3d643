''' <summary>
''' Historical fundamental fields numbered 1 to 14, with zero meaning not set. enuFirst and enuLast
''' share values with the first and last fields, so they bound range loops.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("EE92FA26-905F-4705-A28C-5D26EB2A84B6")> _
Public Enum enuFundamentalHistoricalField

    enuNotSet = 0

    enuFirst = 1

    ' Valid enumerations are:
    enuBasicEPS = 1
    enuNetIncome = 2
    enuOperatingIncome = 3
    enuCashAndEquivalents = 4
    enuFreeCashFlow = 5
    enuNetCashFromOperatingActivities = 6
    enuTotalDebtEquityRatio = 7
    enuOperatingProfit = 8
    enuOperatingIncomeBeforeDepreciation = 9
    enuGrossMargin = 10
    enuLTMProfitMarginFromTotalOperations = 11
    enuEarningsDate = 12
    enuEarningsEstimate = 13
    enuDaysToEarnings = 14

    ''' <summary>
    ''' Raise this when a field is added past 14, or loops bounded by enuLast will skip it.
    ''' </summary>
    enuLast = 14
End Enum
