' Kinds of broker history entries, numbered 1 to 7: buys, sells, cash dividends, credits, margin,
' order flow rebates and anything else.
Imports System.Runtime.InteropServices

<Guid("99262603-C96A-44F0-8411-32DF9C8B7940")> _
Public Enum enuBrokerHistory As Integer
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold = 2
    enuBrokerHistoryCashDividend = 3
    enuBrokerHistoryCredit = 4
    enuBrokerHistoryMargin = 5
    enuBrokerHistoryOrderFlowRebate = 6
    enuBrokerHistoryOther = 7
End Enum
