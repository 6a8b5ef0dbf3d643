' Declares broker-related enums: which broker service to reach, the kinds of history entries,
' account value identifiers numbered 1 to 19, and an allocation mode.
Option Explicit On

Imports System.Runtime.InteropServices

#Region "enuBrokerService"
<Guid("D74815F0-D601-4C11-94BA-2A7F102D6BDF")> Public Enum enuBrokerService
    enuBrokerServiceOrder = 0
    enuBrokerServicePrices = 1
    ''' <summary>
    ''' enuBrokerServiceAll is its own value, 2. Order Or Prices gives 1, so All cannot be built by
    ''' combining the other two members.
    ''' </summary>
    enuBrokerServiceAll = 2
End Enum
#End Region

#Region "enuBrokerHistory"
<Guid("18DE6E99-0FD4-4A09-BEAC-0A48C628E940")> Public Enum enuBrokerHistory
    ''' <summary>
    ''' Numbering starts at 1, so a zero-initialized field of this type matches no named member.
    ''' </summary>
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold = 2
    enuBrokerHistoryCashDividend = 3
    enuBrokerHistoryCredit = 4
    enuBrokerHistoryMargin = 5
    enuBrokerHistoryOrderFlowRebate = 6
    enuBrokerHistoryOther = 7
End Enum
#End Region

#Region "enuAccountValues"
<Guid("6E2FCE1B-47C5-4D18-A8EE-6A70BFC240A8")> Public Enum enuAccountValues
    ''' <summary>
    ''' The values run from 1 to 19 with no gaps, and 0 has no name.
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
#End Region

#Region "enuAllocationMode"
<Guid("613FC3F8-5CBA-4F33-96FA-A7B30CD3079B")> Public Enum enuAllocationMode
    ''' <summary>
    ''' Zero is enuDefineSingleSymbolAllocation, so an unset field of this type defaults to it.
    ''' </summary>
    enuDefineSingleSymbolAllocation = 0
    enuDefineBuyingPower = 1
End Enum
#End Region
