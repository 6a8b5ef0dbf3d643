''' <summary>
''' Holds one broker history line for a symbol: buy and sell dates, prices and share counts, a stop
''' loss, and amounts for dividends, credit, margin, order-flow rebate, other items and commission.
''' </summary>
Public Structure TypeBrokerHistoryRecord
    Public sSymbol As String
    Public daBought As Date
    Public fBuyPrice As Single
    Public lNumBought As Integer
    Public fStopLoss As Single
    Public fSellPrice As Single
    Public daSold As Date
    Public lNumSold As Integer
    Public fCashDividend As Single
    Public fCredit As Single
    Public fMargin As Single
    Public fOrderFlowRebate As Single
    Public fOther As Single
    Public fCommission As Single
End Structure
