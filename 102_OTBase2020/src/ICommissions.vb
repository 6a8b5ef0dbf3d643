''' <summary>
''' Holds commission and slippage settings for stocks, funds, options and futures, mostly as an
''' amount paired with an enuCalculationMethod. Stocks and futures also carry an
''' enuCommissionReference, while options use a per-trade amount and a per-contract amount instead.
''' Maximum, minimum and incremental commissions each have their own enabled flag, and the
''' incremental one also has an Integer limit. CalculateCommissions takes IProfitData, a symbol
''' type, a quantity, a price and a bEntry flag, and returns a Double. ToBinary and FromBinary must
''' keep the same field order.
''' </summary>
Public Interface ICommissions

    ''Stocks
    Property CommissionStocks() As Double
    Property CommissionTypeStocks() As enuCalculationMethod
    Property CommissionReferenceStocks() As enuCommissionReference

    ''Max Commissions
    Property MaxCommissionEnabled() As Boolean
    Property MaxCommission() As Double
    Property MaxCommissionType() As enuCalculationMethod

    ''Min Commission
    Property MinCommissionEnabled() As Boolean
    Property MinCommission() As Double

    ''Incremental
    Property IncrementalCommissionEnabled() As Boolean
    Property IncrementalCommission() As Double
    Property IncrementalCommissionType() As enuCalculationMethod
    Property IncrementalCommissionLimit() As Integer

    ''Funds
    Property CommissionFunds() As Double
    Property CommissionTypeFunds() As enuCalculationMethod

    ''Options
    Property CommissionOptionsPerTrade() As Double
    Property CommissionOptionsPerContract() As Double

    ''Futures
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

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Sub SetCommissions(ByVal oCommissions As ICommissions)

    Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double

End Interface
