' Defines nineteen account figures as explicitly numbered enum values, with a fixed GUID from
' System.Runtime.InteropServices so the type keeps one identity when exposed through COM.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

''' <summary>
''' Numbering starts at 1, so a zero value matches no member; values run without gaps to 19.
''' </summary>
<Guid("BEA65FD1-94C5-458F-843C-0A9BC3F2F7AF")> _
Public Enum enuAccountValues
    ''' <summary>
    ''' Each value is set explicitly, so members can be regrouped without changing any number, but
    ''' renumbering one changes what stored or passed integers mean.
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
    ''' <summary>
    ''' A new member takes 20 to keep the run unbroken.
    ''' </summary>
    enuAccountValuesNetLiquidation = 19
End Enum
