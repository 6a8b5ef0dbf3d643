' Numbers the account figures that can be requested, from 1 to 19. The trailing comments give
' another enumerator name that each member corresponds to.
Imports System.Runtime.InteropServices

<Guid("1ECD1006-76FA-4810-A906-CB869270555D")> _
Public Enum enuAccountValues As Integer
    ''' <summary>
    ''' No member has the value zero, so a default-initialized field of this type matches none of
    ''' them.
    ''' </summary>
    enuAccountValuesCashBalance = 1
    enuAccountValuesAccountValue = 2
    enuAccountValuesStockValue = 3
    enuAccountValuesAvailableCash = 4 ' enuFundsAvailable
    enuAccountValuesAvailableCashwoOpenOrders = 5 ' enuCrBalance
    enuAccountValuesAvailableCashForWithDrawal = 6 ' enuWithdrawal
    enuAccountValuesAvailableCashForWithDrawalwoOpenOrders = 7 ' enuAvailableToWithdraw
    enuAccountValuesStockBuyingPower = 8 ' enuStockBuyingPower
    enuAccountValuesStockBuyingPowerwoOpenOrders = 9 ' enuNetWorth
    enuAccountValuesStockDayTradingBuyingPower = 10 ' enuDayTradingBuyingPower
    enuAccountValuesOptionBuyingPower = 11 ' enuOptionBuyingPower
    enuAccountValuesOptionValue = 12 ' enuOptionValue
    enuAccountValuesMarginableEquity = 13 ' enuMarginableEquity
    enuAccountValuesEquityWithLoan = 14 ' enuEquityWithLoan
    enuAccountValuesInitMarginReq = 15 ' enuInitMarginReq
    enuAccountValuesUnalteredInitMarginReq = 16   ' enuUnalteredInitMarginReq
    enuAccountValuesMaintMarginReq = 17   ' enuMaintMarginReq
    enuAccountValuesUnalteredMaintMarginReq = 18  ' enuUnalteredMaintMarginReq
    ''' <summary>
    ''' NetLiquidation is the only member without a paired name in a trailing comment.
    ''' </summary>
    enuAccountValuesNetLiquidation = 19
End Enum
