' Kinds of broker history entries, numbered 1 to 7; a default value of 0 matches none of them.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("0B2E6F68-DCDF-490B-B30A-A709A4AB3D75")> _
Public Enum enuBrokerHistory
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold = 2
    enuBrokerHistoryCashDividend = 3
    enuBrokerHistoryCredit = 4
    enuBrokerHistoryMargin = 5
    enuBrokerHistoryOrderFlowRebate = 6
    enuBrokerHistoryOther = 7
End Enum
