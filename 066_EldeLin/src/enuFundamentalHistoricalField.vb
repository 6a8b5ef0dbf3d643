' Fundamental fields, with enuFirst and enuLast bracketing the 24 real fields so that code can
' loop over them.
Option Explicit On
Option Strict On

<System.Runtime.InteropServices.Guid("605DAD98-4FC6-4579-BA5D-7D50CFCF31EA")> Public Enum enuFundamentalHistoricalField

    enuNotSet
    enuFirst
    ''' <summary>
    ''' Shares value 1 with enuFirst, so both names denote the same field.
    ''' </summary>
    enuBasicEPS = enuFirst
    enuNetIncome
    enuOperatingIncome
    enuCashAndEquivalents
    enuFreeCashFlow
    enuNetCashFromOperatingActivities
    enuTotalDebtEquityRatio
    enuOperatingProfit
    enuOperatingIncomeBeforeDepreciation
    enuGrossMargin
    enuLTMProfitMarginFromTotalOperations
    enuEarningsDate
    enuEarningsEstimate
    enuDaysToEarnings
    enuZacksRank
    enuZacksIndustryRank
    enuEBITDAMargin
    enuWeightedSharesOutstandingDiluted
    enuSharesOutstandingQuarterlyReport
    enuTotalRevenues
    enuNetEarningsPerShareDiluted
    enuFreeCashFlowPerShare
    enuCurrentRatioQuarterlyReport
    enuDaysFromQReport
    ''' <summary>
    ''' Equals 24; a field added after enuDaysFromQReport needs this alias moved to it.
    ''' </summary>
    enuLast = enuDaysFromQReport

End Enum
