' Holds the group-trader settings structure that IWorld loads and saves, plus COM-visible enums
' for allocation, AI training, account values, broker history and service, bad-tick filtering,
' statistics, commissions and a chart symbol pair. The settings structure spells out marshalling
' for every Boolean, Integer and String field, so unmanaged readers see a fixed layout. Several
' enums start at 1 rather than 0, so a zero-initialised field of those types holds no named
' member.
Imports OTBase2021.OTUtilities
Imports System.Runtime.InteropServices

<Guid("26EFAFA1-BDC7-45CD-AB66-43D1AAD7B924")> _
Public Structure TypeGroupTraderSettings
    <MarshalAs(UnmanagedType.BStr)> Dim sSortField As String
    <MarshalAs(UnmanagedType.BStr)> Dim sCalcField As String
    Dim nChartsPlotted As Integer
    Dim nTopCharts As Integer
    Dim nLoopBack As Integer
    Dim nVotingMethod As enuGroupVotingMethod
    Dim fPercentage As Single
    ''' <summary>
    ''' UnmanagedType.Bool marshals as a 4-byte Win32 BOOL, where any nonzero value is true, unlike
    ''' the VariantBool used in TypeOrderRec.
    ''' </summary>
    <MarshalAs(UnmanagedType.Bool)> Dim bWeightedVoting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bAnalyzeAll As Boolean				'   V7.0.13 (8/9/07)
    <MarshalAs(UnmanagedType.Bool)> Dim bUseNewAndReinforced As Boolean		'	V7.0.31 (9/13/07)
    <MarshalAs(UnmanagedType.Bool)> Dim bPlotGroupChart As Boolean           '   OV7.0.54
    <MarshalAs(UnmanagedType.Bool)> Dim bFastPlotting As Boolean             '   OV7.0.54
    <MarshalAs(UnmanagedType.Bool)> Dim bPlotMainSymbolOnly As Boolean       '   V7.0.63 (5/29/08)
    <MarshalAs(UnmanagedType.Bool)> Dim bRunStrategiesOnGroupSymbols As Boolean '   V7.0.157 (3/9/11)
    ''' <summary>
    ''' I4 pins these fields to signed 32-bit integers, the same width as Integer, making the
    ''' unmanaged layout explicit.
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Dim nCorrelationPeriods As Integer                          '   V7.0.175 (10/20/11)
    <MarshalAs(UnmanagedType.I4)> Dim nCorrelationEMAPeriods As Integer     '   V7.0.175 (10/20/11)
    <MarshalAs(UnmanagedType.I4)> Dim nCorrelationSecantPeriods As Integer        '   V7.0.175 (10/20/11)
    <MarshalAs(UnmanagedType.I4)> Dim nBetaCorrelationPeriods As Integer ''  V7.0.194 (02/14/2012)
    <MarshalAs(UnmanagedType.I4)> Dim nRelativeStrengthPeriods As Integer ''  V7.0.205 (03/29/2012)
End Structure

#Region "DB Utils"

<Guid("29D1EC7C-C692-4398-BDA9-864348F04CDC")> _
Public Enum enuAllocationMode
    enuDefineSingleSymbolAllocation
    enuDefineBuyingPower
End Enum

<Guid("8ABBEF02-0033-41C0-BE6F-E712B913248D")> _
Public Enum enuAITrain
    enuAITrainNone
    enuAITrainResumeTraining
    enuAITrainFull
End Enum

<Guid("EEDCF15A-902F-4326-A2B9-F5021D130219")> _
Public Enum enuAccountValues
    ''' <summary>
    ''' Runs from 1 for CashBalance to 19 for NetLiquidation by implicit numbering.
    ''' </summary>
    enuAccountValuesCashBalance = 1
    enuAccountValuesAccountValue
    enuAccountValuesStockValue
    enuAccountValuesAvailableCash
    enuAccountValuesAvailableCashwoOpenOrders
    enuAccountValuesAvailableCashForWithDrawal
    enuAccountValuesAvailableCashForWithDrawalwoOpenOrders
    enuAccountValuesStockBuyingPower
    enuAccountValuesStockBuyingPowerwoOpenOrders
    enuAccountValuesStockDayTradingBuyingPower
    enuAccountValuesOptionBuyingPower
    enuAccountValuesOptionValue
    enuAccountValuesMarginableEquity
    enuAccountValuesEquityWithLoan
    enuAccountValuesInitMarginReq
    enuAccountValuesUnalteredInitMarginReq
    enuAccountValuesMaintMarginReq
    enuAccountValuesUnalteredMaintMarginReq
    enuAccountValuesNetLiquidation
End Enum

<Guid("C72E65D1-6C31-4314-BAC2-88509199696F")> _
Public Enum enuBrokerHistory
    ''' <summary>
    ''' Values run from 1 to 7, so 0 is not a history kind.
    ''' </summary>
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold
    enuBrokerHistoryCashDividend
    enuBrokerHistoryCredit
    enuBrokerHistoryMargin
    enuBrokerHistoryOrderFlowRebate
    enuBrokerHistoryOther
End Enum

<Guid("152321AC-FC4B-49F2-856B-4DFE7A9B0FBD")> _
Public Enum enuBrokerService
    enuBrokerServiceOrder
    enuBrokerServicePrices
    enuBrokerServiceAll '(When sent from IB, add EC changes for 1002 errors)
End Enum

<Guid("B42BD4C8-12C8-464C-81C5-446D1FB71236")> _
Public Enum enuBadTicksFilter As Integer
    enuNone = 1
    enuDefault
    enuVT7
    enuOT2008
End Enum

#End Region

#Region " Statistical Analysis "

<Guid("3D7E3C0D-9080-44CA-8FB1-24432A4996AB")> _
Public Enum enuCalculationType
    enuCalculationTypeHitRate
    ''' <summary>
    ''' HitRate is implicitly 0 and APR is set to 2, so NetProfit and AvgPerTrade become 3 and 4; no
    ''' member has the value 1.
    ''' </summary>
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit
    enuCalculationTypeAvgPerTrade
End Enum

#End Region

#Region " Neural Network "

<Guid("E51D1B00-CB80-4EEE-870E-619E46530425")> _
Public Enum enuCalculationMethod
    ''' <summary>
    ''' Net is 0 and Percent is 1; TypeTradeCommissions stores this in nCalculationMethod.
    ''' </summary>
    enuCalculationMethodNet
    enuCalculationMethodPercent
End Enum

<Guid("FB94E798-FD1F-4E5C-BC1A-F0143A169B57")> _
Public Enum enuCommissionReference
    ''' <summary>
    ''' Starts at 1, so 0 is neither the per-share/contract reference nor the per-trade one.
    ''' </summary>
    enuShareContract = 1
    enuTrade
End Enum

#End Region


#Region " Trend Busters Code "

<Guid("79D108C3-A709-40D8-8303-4B2B55902CD8")> _
Public Structure TypeCCSymbol
    Dim dp As IOTDP
    Dim fnDate As Date
End Structure

#End Region
