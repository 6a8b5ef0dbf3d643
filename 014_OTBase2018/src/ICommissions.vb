''' <summary>
''' Interface defining the repository of commission and slippage related information
''' </summary>
Public Interface ICommissions

    ''' <summary>
    ''' Stocks and futures pair an amount with a calculation method and a reference; funds have a
    ''' method only; options instead split into per-trade and per-contract amounts.
    ''' </summary>
    Property CommissionStocks() As Double
    Property CommissionTypeStocks() As enuCalculationMethod
    Property CommissionReferenceStocks() As enuCommissionReference
    ''' <summary>
    ''' The maximum, minimum and incremental settings each carry their own Enabled switch next to
    ''' the value.
    ''' </summary>
    Property MaxCommissionEnabled() As Boolean
    Property MaxCommission() As Double
    Property MaxCommissionType() As enuCalculationMethod
    Property MinCommissionEnabled() As Boolean
    Property MinCommission() As Double
    Property IncrementalCommissionEnabled() As Boolean
    Property IncrementalCommission() As Double
    Property IncrementalCommissionType() As enuCalculationMethod
    Property IncrementalCommissionLimit() As Integer
    Property CommissionFunds() As Double
    Property CommissionTypeFunds() As enuCalculationMethod
    Property CommissionOptionsPerTrade() As Double
    Property CommissionOptionsPerContract() As Double
    Property CommissionFutures() As Double
    Property CommissionTypeFutures() As enuCalculationMethod
    Property CommissionReferenceFutures() As enuCommissionReference
    ''' <summary>
    ''' Slippage mirrors commissions per asset class, with an amount and a calculation method for
    ''' each of stocks, funds, options and futures.
    ''' </summary>
    Property SlippageStocks() As Double
    Property SlippageTypeStocks() As enuCalculationMethod
    Property SlippageFunds() As Double
    Property SlippageTypeFunds() As enuCalculationMethod
    Property SlippageOptions() As Double
    Property SlippageTypeOptions() As enuCalculationMethod
    Property SlippageFutures() As Double
    Property SlippageTypeFutures() As enuCalculationMethod

    ''' <summary>
    ''' ToBinary and FromBinary must write and read the same values in the same order and types.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader)
    ''' <summary>
    ''' Takes another ICommissions as the source of the settings.
    ''' </summary>
    Sub SetCommissions(ByVal oCommissions As ICommissions)

    ''' <summary>
    ''' Returns the charge for dQuantity at dPrice for the given symbol type, with bEntry separating
    ''' entry from exit.
    ''' </summary>
    Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double

End Interface
