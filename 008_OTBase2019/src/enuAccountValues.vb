' Numbers the account values that can be requested from the broker, from 1 for cash balance to 19
' for net liquidation.
Imports System.Runtime.InteropServices

''' <summary>
''' Values returned by broker IB when asking for account info (GetAccountValue)
''' </summary>
<Guid("8097FCDA-5888-422B-BC3A-A4AC1EC869BA")> _
Public Enum enuAccountValues
    ''' <summary>
    ''' Values start at 1, so an unset variable of this enum (value 0) matches no member and must be
    ''' assigned before use.
    ''' </summary>
    enuAccountValuesCashBalance = 1
    enuAccountValuesAccountValue = 2
    enuAccountValuesStockValue = 3
    enuAccountValuesAvailableCash = 4
    enuAccountValuesAvailableCashwoOpenOrders = 5
    enuAccountValuesAvailableCashForWithDrawal = 6
    enuAccountValuesAvailableCashForWithDrawalwoOpenOrders = 7
    enuAccountValuesStockBuyingPower = 8
    enuAccountValuesStockBuyingPowerwoOpenOrders = 9
    enuAccountValuesStockDayTradingBuyingPower = 10
    enuAccountValuesOptionBuyingPower = 11
    enuAccountValuesOptionValue = 12
    enuAccountValuesMarginableEquity = 13
    enuAccountValuesEquityWithLoan = 14
    enuAccountValuesInitMarginReq = 15
    enuAccountValuesUnalteredInitMarginReq = 16
    enuAccountValuesMaintMarginReq = 17
    enuAccountValuesUnalteredMaintMarginReq = 18
    enuAccountValuesNetLiquidation = 19
End Enum
