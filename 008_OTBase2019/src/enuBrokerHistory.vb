' History entry kinds. Bought is 1 and Sold is 2, and the unvalued members continue from 3 to 7.
Imports System.Runtime.InteropServices

<Guid("CB614E31-44A1-4D3F-B164-921AF104ECC4")> _
Public Enum enuBrokerHistory
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold = 2
    enuBrokerHistoryCashDividend
    enuBrokerHistoryCredit
    enuBrokerHistoryMargin
    enuBrokerHistoryOrderFlowRebate
    enuBrokerHistoryOther
End Enum
