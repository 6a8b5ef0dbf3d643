' Holds commission and slippage settings for stocks, funds, options and futures, along with
' optional maximum, minimum and incremental limits. CalculateCommissions works out the charge for
' one trade from these settings. Settings can be copied from another object with SetCommissions,
' or moved through a stream with ToBinary and FromBinary.
Imports System.IO

Public Interface ICommissions

    'Stocks
    Property CommissionStocks() As Double
    ''' <summary>
    ''' Most amounts pair with an enuCalculationMethod giving how the number is applied. Options
    ''' instead carry separate per-trade and per-contract amounts with no method.
    ''' </summary>
    Property CommissionTypeStocks() As enuCalculationMethod
    Property CommissionReferenceStocks() As enuCommissionReference

    'Limits
    Property MaxCommissionEnabled() As Boolean
    Property MaxCommission() As Double
    Property MaxCommissionType() As enuCalculationMethod
    Property MinCommissionEnabled() As Boolean
    Property MinCommission() As Double
    Property IncrementalCommissionEnabled() As Boolean
    Property IncrementalCommission() As Double
    Property IncrementalCommissionType() As enuCalculationMethod
    Property IncrementalCommissionLimit() As Integer

    'Funds
    Property CommissionFunds() As Double
    Property CommissionTypeFunds() As enuCalculationMethod

    'Options
    Property CommissionOptionsPerTrade() As Double
    Property CommissionOptionsPerContract() As Double

    'Futures
    Property CommissionFutures() As Double
    Property CommissionTypeFutures() As enuCalculationMethod
    Property CommissionReferenceFutures() As enuCommissionReference

    'Slippage
    Property SlippageStocks() As Double
    Property SlippageTypeStocks() As enuCalculationMethod
    Property SlippageFunds() As Double
    Property SlippageTypeFunds() As enuCalculationMethod
    Property SlippageOptions() As Double
    Property SlippageTypeOptions() As enuCalculationMethod
    Property SlippageFutures() As Double
    Property SlippageTypeFutures() As enuCalculationMethod

    'Serialization
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' FromBinary must read values in the order and types ToBinary wrote them, since the stream has
    ''' no field markers.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader)

    'Copy settings from another commissions object
    Sub SetCommissions(ByVal oCommissions As ICommissions)

    'Calculate commissions for a trade
    Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType,
        ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double

End Interface
